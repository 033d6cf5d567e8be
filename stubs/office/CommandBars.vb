' Stand-in written for this project: the host's command bars (the Microsoft.Office.Core types that
' the add-in's Connect uses to put its button on the Standard bar). Only the members that the
' add-in and the stand-in host call are here; a host builds the bars and shows their buttons.
Namespace Microsoft.Office.Core

    Public Enum MsoButtonStyle
        msoButtonAutomatic = 0
        msoButtonIcon = 1
        msoButtonCaption = 2
        msoButtonIconAndCaption = 3
    End Enum

    ''' <summary>
    ''' The host's set of command bars, found by name.
    ''' </summary>
    Public Class _CommandBars

        Private ReadOnly bars As New List(Of CommandBar)

        ''' <summary>
        ''' Index is a bar's name or its 1-based position; an unknown name throws, as the real
        ''' collection does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                If TypeOf Index Is String Then
                    For Each bar As CommandBar In bars
                        If String.Equals(bar.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return bar
                    Next
                    Throw New ArgumentException("No command bar named '" & CStr(Index) & "'.")
                End If
                Return bars(CInt(Index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return bars.Count
            End Get
        End Property

        ''' <summary>
        ''' Used by the host to create its bars.
        ''' </summary>
        Public Function Add(ByVal Name As String) As CommandBar
            Dim bar As New CommandBar(Name)
            bars.Add(bar)
            Return bar
        End Function

    End Class

    ''' <summary>
    ''' One command bar: its buttons, in order.
    ''' </summary>
    Public Class CommandBar

        Private ReadOnly _name As String
        Private ReadOnly _controls As CommandBarControls

        ''' <summary>
        ''' Raised when a button is added, deleted or changed, so the host can show the bar anew.
        ''' </summary>
        Public Event Changed As EventHandler

        Public Sub New(ByVal Name As String)
            _name = Name
            _controls = New CommandBarControls(Me)
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Controls() As CommandBarControls
            Get
                Return _controls
            End Get
        End Property

        ''' <summary>
        ''' Finds the first button whose Tag equals Tag; the other criteria are not used by the
        ''' add-in and are ignored. Returns Nothing when no button matches.
        ''' </summary>
        Public Function FindControl(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Tag As Object = Nothing, Optional ByVal Visible As Object = Nothing, Optional ByVal Recursive As Object = Nothing) As CommandBarButton
            If Tag Is Nothing OrElse TypeOf Tag Is System.Reflection.Missing Then Return Nothing
            For Each ctl As CommandBarButton In _controls
                If ctl.Tag = CStr(Tag) Then Return ctl
            Next
            Return Nothing
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

    End Class

    ''' <summary>
    ''' The buttons of one bar.
    ''' </summary>
    Public Class CommandBarControls
        Implements IEnumerable(Of CommandBarButton)

        Private ReadOnly _bar As CommandBar
        Private ReadOnly items As New List(Of CommandBarButton)

        Friend Sub New(ByVal bar As CommandBar)
            _bar = bar
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return items.Count
            End Get
        End Property

        ''' <summary>
        ''' Index is 1-based.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As CommandBarButton
            Get
                Return items(Index - 1)
            End Get
        End Property

        ''' <summary>
        ''' Used by the host: adds a button before the 1-based position Before (at the end when
        ''' Before is 0 or past the end) and returns it.
        ''' </summary>
        Public Function Add(ByVal Caption As String, Optional ByVal Before As Integer = 0) As CommandBarButton
            Dim btn As New CommandBarButton(_bar, Caption)
            If Before < 1 OrElse Before > items.Count Then
                items.Add(btn)
            Else
                items.Insert(Before - 1, btn)
            End If
            _bar.OnChanged()
            Return btn
        End Function

        Friend Sub Remove(ByVal btn As CommandBarButton)
            If items.Remove(btn) Then _bar.OnChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CommandBarButton) Implements IEnumerable(Of CommandBarButton).GetEnumerator
            Return items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' A button on a bar. The host shows it and calls Execute when it is clicked, which raises
    ''' Click.
    ''' </summary>
    Public Class CommandBarButton

        Private ReadOnly _bar As CommandBar
        Private _caption As String
        Private _tooltip As String = ""
        Private _tag As String = ""
        Private _style As MsoButtonStyle = MsoButtonStyle.msoButtonAutomatic
        Private _picture As stdole.IPictureDisp

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        Friend Sub New(ByVal bar As CommandBar, ByVal Caption As String)
            _bar = bar
            _caption = Caption
        End Sub

        Public ReadOnly Property Parent() As CommandBar
            Get
                Return _bar
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
                _bar.OnChanged()
            End Set
        End Property

        Public Property TooltipText() As String
            Get
                Return _tooltip
            End Get
            Set(ByVal value As String)
                _tooltip = value
                _bar.OnChanged()
            End Set
        End Property

        Public Property Tag() As String
            Get
                Return _tag
            End Get
            Set(ByVal value As String)
                _tag = value
            End Set
        End Property

        Public Property Style() As MsoButtonStyle
            Get
                Return _style
            End Get
            Set(ByVal value As MsoButtonStyle)
                _style = value
                _bar.OnChanged()
            End Set
        End Property

        Public Property Picture() As stdole.IPictureDisp
            Get
                Return _picture
            End Get
            Set(ByVal value As stdole.IPictureDisp)
                _picture = value
                _bar.OnChanged()
            End Set
        End Property

        ''' <summary>
        ''' Removes the button from its bar.
        ''' </summary>
        Public Sub Delete(Optional ByVal Temporary As Object = Nothing)
            _bar.Controls.Remove(Me)
        End Sub

        ''' <summary>
        ''' Called by the host when the button is clicked.
        ''' </summary>
        Public Sub Execute()
            Dim cancel As Boolean = False
            RaiseEvent Click(Me, cancel)
        End Sub

    End Class

End Namespace
