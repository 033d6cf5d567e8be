' Stand-in written for this project: the host's automation objects that the add-in calls (the
' application, its windows, commands, status bar and text document). They are plain classes; the
' add-in sees them as the EnvDTE interfaces through InterfaceProxy, which sends each call to the
' same-named member here. Only the members the add-in calls are written.
Imports EnvDTE
Imports Microsoft.Office.Core

Namespace Host

    ''' <summary>
    ''' The application object (EnvDTE._DTE).
    ''' </summary>
    Public Class HostDte
        Private ReadOnly _host As HostApplication

        Friend Sub New(ByVal host As HostApplication)
            _host = host
        End Sub

        Public ReadOnly Property Windows() As HostWindows
            Get
                Return _host.WindowsObject
            End Get
        End Property

        Public ReadOnly Property Commands() As HostCommands
            Get
                Return _host.CommandsObject
            End Get
        End Property

        ''' <summary>
        ''' Declared As Object by the interface; the add-in casts it to _CommandBars.
        ''' </summary>
        Public ReadOnly Property CommandBars() As Object
            Get
                Return _host.CommandBars
            End Get
        End Property

        Public ReadOnly Property StatusBar() As HostStatusBar
            Get
                Return _host.StatusBarObject
            End Get
        End Property

        Public ReadOnly Property ActiveDocument() As HostDocument
            Get
                Return _host.DocumentObject
            End Get
        End Property

        Public ReadOnly Property MainWindow() As HostWindow
            Get
                Return _host.MainWindowObject
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The add-in as the host knows it (EnvDTE.AddIn).
    ''' </summary>
    Public Class HostAddIn
        Private ReadOnly _progId As String
        Private _object As Object

        Friend Sub New(ByVal progId As String)
            _progId = progId
        End Sub

        Public ReadOnly Property ProgID() As String
            Get
                Return _progId
            End Get
        End Property

        ''' <summary>
        ''' The add-in's Connect instance.
        ''' </summary>
        Public Property [Object]() As Object
            Get
                Return _object
            End Get
            Set(ByVal value As Object)
                _object = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A window (EnvDTE.Window): the main window, a tool window in a form of its own, or a
    ''' document's window (no form of its own).
    ''' </summary>
    Public Class HostWindow
        Private ReadOnly _form As Form
        Private ReadOnly _linked As HostLinkedWindows
        Private _caption As String
        Private _visible As Boolean

        Friend Sub New(ByVal form As Form, ByVal caption As String, ByVal linked As HostLinkedWindows)
            _form = form
            _caption = caption
            _linked = linked
        End Sub

        ''' <summary>
        ''' The form that shows the window, or Nothing for a document's window.
        ''' </summary>
        Public ReadOnly Property Form() As Form
            Get
                Return _form
            End Get
        End Property

        Public Property Caption() As String
            Get
                If _form IsNot Nothing Then Return _form.Text
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
                If _form IsNot Nothing Then _form.Text = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                If _form IsNot Nothing Then Return _form.Visible
                Return _visible
            End Get
            Set(ByVal value As Boolean)
                _visible = value
                If _form Is Nothing OrElse _form.IsDisposed Then Return
                If value Then
                    _form.Show()
                    _form.BringToFront()
                Else
                    _form.Hide()
                End If
            End Set
        End Property

        ''' <summary>
        ''' A closed tool window is hidden, and showing it again brings it back.
        ''' </summary>
        Public Sub Close(ByVal SaveChanges As vsSaveChanges)
            Visible = False
        End Sub

        ''' <summary>
        ''' Windows here never auto-hide.
        ''' </summary>
        Public Property AutoHides() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The main window's linked windows; Nothing for other windows.
        ''' </summary>
        Public ReadOnly Property LinkedWindows() As HostLinkedWindows
            Get
                Return _linked
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The windows linked to the main window (EnvDTE.LinkedWindows): only kept in a list.
    ''' </summary>
    Public Class HostLinkedWindows
        Private ReadOnly _items As New List(Of HostWindow)

        Public ReadOnly Property Items() As IList(Of HostWindow)
            Get
                Return _items.AsReadOnly()
            End Get
        End Property

        Public Sub Add(ByVal Window As HostWindow)
            If Not _items.Contains(Window) Then _items.Add(Window)
        End Sub
    End Class

    ''' <summary>
    ''' The host's windows collection (EnvDTE.Windows).
    ''' </summary>
    Public Class HostWindows
        Private ReadOnly _host As HostApplication

        Friend Sub New(ByVal host As HostApplication)
            _host = host
        End Sub

        ''' <summary>
        ''' Creates the control that ProgID names, puts it in a new tool window with the caption
        ''' and hands it back through DocObj. The window starts hidden.
        ''' </summary>
        Public Function CreateToolWindow(ByVal AddInInst As HostAddIn, ByVal ProgID As String, ByVal Caption As String, ByVal GuidPosition As String, ByRef DocObj As Object) As HostWindow
            Dim ctl As Control = CType(ProgIds.Create(ProgID), Control)
            Dim win As HostWindow = _host.AddToolWindow(ctl, Caption)
            DocObj = ctl
            Return win
        End Function
    End Class

    ''' <summary>
    ''' The host's commands (EnvDTE.Commands).
    ''' </summary>
    Public Class HostCommands
        Private ReadOnly _host As HostApplication
        Private ReadOnly _items As New List(Of HostCommand)

        Friend Sub New(ByVal host As HostApplication)
            _host = host
        End Sub

        Public ReadOnly Property Items() As IList(Of HostCommand)
            Get
                Return _items.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Adds a command named AddInInstance.ProgID &amp; "." &amp; Name; an existing name throws.
        ''' </summary>
        Public Function AddNamedCommand(ByVal AddInInstance As HostAddIn, ByVal Name As String, ByVal ButtonText As String, ByVal Tooltip As String, ByVal MSOButton As Boolean, ByVal Bitmap As Integer, ByRef ContextUIGUIDs As Object(), ByVal vsCommandDisabledFlagsValue As Integer) As HostCommand
            Dim fullName As String = AddInInstance.ProgID & "." & Name
            If Find(fullName) IsNot Nothing Then Throw New ArgumentException("A command named '" & fullName & "' already exists.")
            Dim cmd As New HostCommand(_host, Me, AddInInstance, fullName, ButtonText, Tooltip)
            _items.Add(cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' index is a command's full name or its 1-based position; an unknown one throws.
        ''' </summary>
        Public Function Item(ByVal index As Object, ByVal ID As Integer) As HostCommand
            Dim cmd As HostCommand
            If TypeOf index Is String Then
                cmd = Find(CStr(index))
            ElseIf CInt(index) >= 1 AndAlso CInt(index) <= _items.Count Then
                cmd = _items(CInt(index) - 1)
            Else
                cmd = Nothing
            End If
            If cmd Is Nothing Then Throw New ArgumentException("No command '" & CStr(index) & "'.")
            Return cmd
        End Function

        Public Function Find(ByVal fullName As String) As HostCommand
            For Each cmd As HostCommand In _items
                If String.Equals(cmd.Name, fullName, StringComparison.OrdinalIgnoreCase) Then Return cmd
            Next
            Return Nothing
        End Function

        Friend Sub Remove(ByVal cmd As HostCommand)
            _items.Remove(cmd)
        End Sub
    End Class

    ''' <summary>
    ''' One named command (EnvDTE.Command) and the bar buttons that run it.
    ''' </summary>
    Public Class HostCommand
        Private ReadOnly _host As HostApplication
        Private ReadOnly _commands As HostCommands
        Private ReadOnly _addIn As HostAddIn
        Private ReadOnly _name As String
        Private ReadOnly _buttonText As String
        Private ReadOnly _tooltip As String
        Private ReadOnly _buttons As New List(Of CommandBarButton)

        Friend Sub New(ByVal host As HostApplication, ByVal commands As HostCommands, ByVal addIn As HostAddIn, ByVal name As String, ByVal buttonText As String, ByVal tooltip As String)
            _host = host
            _commands = commands
            _addIn = addIn
            _name = name
            _buttonText = buttonText
            _tooltip = tooltip
        End Sub

        ''' <summary>
        ''' The full name: the add-in's ProgID, a dot and the name given to AddNamedCommand.
        ''' </summary>
        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property AddIn() As HostAddIn
            Get
                Return _addIn
            End Get
        End Property

        Public ReadOnly Property Buttons() As IList(Of CommandBarButton)
            Get
                Return _buttons.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' Puts a button for the command on the bar Owner at the 1-based Position (at the end
        ''' when Position is out of range) and returns it.
        ''' </summary>
        Public Function AddControl(ByVal Owner As Object, ByVal Position As Integer) As Object
            Dim bar As CommandBar = CType(Owner, CommandBar)
            Dim btn As CommandBarButton = bar.Controls.Add(_buttonText, Position)
            btn.TooltipText = _tooltip
            AddHandler btn.Click, AddressOf Button_Click
            _buttons.Add(btn)
            Return btn
        End Function

        ''' <summary>
        ''' Removes the command and its buttons.
        ''' </summary>
        Public Sub Delete()
            For Each btn As CommandBarButton In _buttons
                RemoveHandler btn.Click, AddressOf Button_Click
                btn.Delete()
            Next
            _buttons.Clear()
            _commands.Remove(Me)
        End Sub

        Private Sub Button_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
            _host.RunCommand(_name)
        End Sub
    End Class

    ''' <summary>
    ''' The status bar (EnvDTE.StatusBar).
    ''' </summary>
    Public Class HostStatusBar
        Private ReadOnly _host As HostApplication

        Friend Sub New(ByVal host As HostApplication)
            _host = host
        End Sub

        ''' <summary>
        ''' Shows Label and a bar at AmountCompleted of Total; InProgress False clears both.
        ''' </summary>
        Public Sub Progress(ByVal InProgress As Boolean, ByVal Label As String, ByVal AmountCompleted As Integer, ByVal Total As Integer)
            _host.ShowProgress(InProgress, Label, AmountCompleted, Total)
        End Sub
    End Class

    ''' <summary>
    ''' The active document (EnvDTE.Document): the main window's text box.
    ''' </summary>
    Public Class HostDocument
        Private ReadOnly _host As HostApplication
        Private ReadOnly _projectItem As HostProjectItem
        Private ReadOnly _textDocument As HostTextDocument

        Friend Sub New(ByVal host As HostApplication, ByVal textBox As TextBox)
            _host = host
            _projectItem = New HostProjectItem(Me)
            _textDocument = New HostTextDocument(textBox)
        End Sub

        Public ReadOnly Property ProjectItem() As HostProjectItem
            Get
                Return _projectItem
            End Get
        End Property

        ''' <summary>
        ''' "TextDocument" gives the text document; declared As Object, so it goes back already
        ''' seen as EnvDTE.TextDocument. Any other kind gives Nothing.
        ''' </summary>
        Public Function [Object](ByVal ModelKind As String) As Object
            If String.Equals(ModelKind, "TextDocument", StringComparison.OrdinalIgnoreCase) Then
                Return InterfaceProxy.Wrap(Of TextDocument)(_textDocument)
            End If
            Return Nothing
        End Function

        Friend ReadOnly Property Window() As HostWindow
            Get
                Return _host.DocumentWindowObject
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The project item of the active document (EnvDTE.ProjectItem).
    ''' </summary>
    Public Class HostProjectItem
        Private ReadOnly _document As HostDocument

        Friend Sub New(ByVal document As HostDocument)
            _document = document
        End Sub

        Public ReadOnly Property Document() As HostDocument
            Get
                Return _document
            End Get
        End Property

        ''' <summary>
        ''' The document is always open; this returns its window.
        ''' </summary>
        Public Function Open(ByVal ViewKind As String) As HostWindow
            Return _document.Window
        End Function
    End Class

    ''' <summary>
    ''' The text of the active document (EnvDTE.TextDocument).
    ''' </summary>
    Public Class HostTextDocument
        Private ReadOnly _textBox As TextBox

        Friend Sub New(ByVal textBox As TextBox)
            _textBox = textBox
        End Sub

        Public ReadOnly Property Selection() As HostTextSelection
            Get
                Return New HostTextSelection(_textBox)
            End Get
        End Property

        ''' <summary>
        ''' An edit point at TextPoint, or at the start of the text when it is Nothing.
        ''' </summary>
        Public Function CreateEditPoint(ByVal TextPoint As HostTextPoint) As HostEditPoint
            Dim offset As Integer = 0
            If TextPoint IsNot Nothing Then offset = TextPoint.Offset
            Return New HostEditPoint(_textBox, offset)
        End Function
    End Class

    ''' <summary>
    ''' The selection of the active document (EnvDTE.TextSelection).
    ''' </summary>
    Public Class HostTextSelection
        Private ReadOnly _textBox As TextBox

        Friend Sub New(ByVal textBox As TextBox)
            _textBox = textBox
        End Sub

        ''' <summary>
        ''' The caret: the end of the text box's selection.
        ''' </summary>
        Public ReadOnly Property ActivePoint() As HostTextPoint
            Get
                Return New HostTextPoint(_textBox, _textBox.SelectionStart + _textBox.SelectionLength)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A place in the text (EnvDTE.TextPoint, VirtualPoint): a 0-based character offset.
    ''' </summary>
    Public Class HostTextPoint
        Protected ReadOnly _textBox As TextBox
        Protected _offset As Integer

        Friend Sub New(ByVal textBox As TextBox, ByVal offset As Integer)
            _textBox = textBox
            _offset = offset
        End Sub

        Public ReadOnly Property Offset() As Integer
            Get
                Return _offset
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A place to edit the text at (EnvDTE.EditPoint).
    ''' </summary>
    Public Class HostEditPoint
        Inherits HostTextPoint

        Friend Sub New(ByVal textBox As TextBox, ByVal offset As Integer)
            MyBase.New(textBox, offset)
        End Sub

        ''' <summary>
        ''' Inserts Text at the point and moves the point, and the caret, past it.
        ''' </summary>
        Public Sub Insert(ByVal Text As String)
            Dim at As Integer = Math.Min(_offset, _textBox.TextLength)
            _textBox.Select(at, 0)
            _textBox.SelectedText = Text
            _offset = _textBox.SelectionStart
        End Sub
    End Class

End Namespace
