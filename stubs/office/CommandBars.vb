' Stand-in written for this project: the host's command bars (the Microsoft.Office.Core types that
' the add-in's Connect uses to put its button on the Standard bar). Only the members that the
' add-in and the stand-in host call are here; the host makes the bars and shows their buttons.
Namespace Microsoft.Office.Core

    Public Enum MsoButtonStyle
        msoButtonIcon = 1
    End Enum

    ''' <summary>
    ''' The host's command bars, found by name.
    ''' </summary>
    Public Class _CommandBars

        Private ReadOnly _bars() As CommandBar

        Public Sub New(ByVal ParamArray bars() As CommandBar)
            _bars = bars
        End Sub

        ''' <summary>
        ''' Index is a bar's name; an unknown name throws, as the real collection does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                Return _bars.First(Function(bar) bar.Name = CStr(Index))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One command bar: its buttons, in order.
    ''' </summary>
    Public Class CommandBar

        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As New List(Of CommandBarButton)

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        ''' <summary>
        ''' The first button whose Tag is Tag, or Nothing; the add-in leaves the other criteria
        ''' missing.
        ''' </summary>
        Public Function FindControl(ByVal Type As Object, ByVal Id As Object, ByVal Tag As Object, ByVal Visible As Object, ByVal Recursive As Object) As CommandBarButton
            Return Controls.Find(Function(btn) btn.Tag = CStr(Tag))
        End Function

    End Class

    ''' <summary>
    ''' A button on a bar. The host shows it and calls Execute when it is clicked, which raises
    ''' Click.
    ''' </summary>
    Public Class CommandBarButton

        Private ReadOnly _bar As CommandBar

        Public ReadOnly Property Caption As String
        Public ReadOnly Property TooltipText As String
        Public Property Tag As String
        Public Property Style As MsoButtonStyle
        Public Property Picture As stdole.IPictureDisp

        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ''' <summary>
        ''' Used by the host: puts a new button at the end of bar.
        ''' </summary>
        Public Sub New(ByVal bar As CommandBar, ByVal Caption As String, ByVal TooltipText As String)
            _bar = bar
            Me.Caption = Caption
            Me.TooltipText = TooltipText
            bar.Controls.Add(Me)
        End Sub

        ''' <summary>
        ''' Removes the button from its bar.
        ''' </summary>
        Public Sub Delete()
            _bar.Controls.Remove(Me)
        End Sub

        ''' <summary>
        ''' Called by the host when the button is clicked.
        ''' </summary>
        Public Sub Execute()
            RaiseEvent Click(Me, False)
        End Sub

    End Class

End Namespace
