' Stand-in written for this project: the host's automation objects that the add-in calls (its
' windows, commands, status bar and text document; the application object is HostApplication).
' They are plain classes; the add-in sees them as the EnvDTE interfaces through InterfaceProxy,
' which sends each call to the same-named member here. Only the members the add-in calls are
' written.
Imports EnvDTE
Imports Microsoft.Office.Core

Namespace Host

    ''' <summary>
    ''' The add-in as the host knows it (EnvDTE.AddIn): its ProgID and its Connect instance.
    ''' </summary>
    Public Class HostAddIn
        Public ReadOnly Property ProgID As String
        Public ReadOnly Property [Object] As Object

        Friend Sub New(ByVal progId As String, ByVal connect As Object)
            Me.ProgID = progId
            Me.[Object] = connect
        End Sub
    End Class

    ''' <summary>
    ''' A window (EnvDTE.Window): the main window or a tool window, each a form.
    ''' </summary>
    Public Class HostWindow
        Private ReadOnly _form As Form

        ''' <summary>
        ''' Windows here never auto-hide.
        ''' </summary>
        Public ReadOnly Property AutoHides As Boolean

        ''' <summary>
        ''' The windows linked to this one (the add-in links to the main window's): a plain
        ''' list, whose Add the add-in calls.
        ''' </summary>
        Public ReadOnly Property LinkedWindows As New List(Of HostWindow)

        Friend Sub New(ByVal form As Form)
            _form = form
        End Sub

        Public Property Caption As String
            Get
                Return _form.Text
            End Get
            Set(ByVal value As String)
                _form.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Showing a window brings it to the front.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return _form.Visible
            End Get
            Set(ByVal value As Boolean)
                _form.Visible = value
                If value Then _form.BringToFront()
            End Set
        End Property

        ''' <summary>
        ''' A closed tool window is hidden, and showing it again brings it back.
        ''' </summary>
        Public Sub Close(ByVal SaveChanges As vsSaveChanges)
            Visible = False
        End Sub
    End Class

    ''' <summary>
    ''' The host's windows collection (EnvDTE.Windows), which makes the tool windows.
    ''' </summary>
    Public Class HostWindows
        Private ReadOnly _owner As Form

        ''' <summary>
        ''' The tool windows' forms, in the order made.
        ''' </summary>
        Friend ReadOnly ToolForms As New List(Of Form)

        Friend Sub New(ByVal owner As Form)
            _owner = owner
        End Sub

        ''' <summary>
        ''' Creates the control that ProgID names, puts it in a new tool window with the caption
        ''' (a form owned by the main window, hidden until shown) and hands it back through DocObj.
        ''' </summary>
        Public Function CreateToolWindow(ByVal AddInInst As HostAddIn, ByVal ProgID As String, ByVal Caption As String, ByVal GuidPosition As String, ByRef DocObj As Object) As HostWindow
            Dim ctl As Control = CType(ProgIds.Create(ProgID), Control)
            ctl.Dock = DockStyle.Fill
            Dim n As Integer = ToolForms.Count
            Dim f As New Form With {.Text = Caption, .Tag = Caption, .Owner = _owner, .ShowInTaskbar = False, _
                                    .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(_owner.Right + 10 + 20 * n, 20 + 40 * n, 460, 400)}
            f.Controls.Add(ctl)
            AddHandler f.FormClosing, AddressOf ToolForm_FormClosing
            ToolForms.Add(f)
            DocObj = ctl
            Return New HostWindow(f)
        End Function

        ''' <summary>
        ''' A user closing a tool window hides it, as Window.Close does.
        ''' </summary>
        Private Sub ToolForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                CType(sender, Form).Hide()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The host's commands (EnvDTE.Commands).
    ''' </summary>
    Public Class HostCommands
        Friend ReadOnly Items As New List(Of HostCommand)

        ''' <summary>
        ''' Adds a command named AddInInstance.ProgID &amp; "." &amp; Name.
        ''' </summary>
        Public Function AddNamedCommand(ByVal AddInInstance As HostAddIn, ByVal Name As String, ByVal ButtonText As String, ByVal Tooltip As String, ByVal MSOButton As Boolean, ByVal Bitmap As Integer, ByRef ContextUIGUIDs As Object(), ByVal vsCommandDisabledFlagsValue As Integer) As HostCommand
            Dim cmd As New HostCommand(Me, AddInInstance, AddInInstance.ProgID & "." & Name, ButtonText, Tooltip)
            Items.Add(cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' index is a command's full name.
        ''' </summary>
        Public Function Item(ByVal index As Object, ByVal ID As Integer) As HostCommand
            Return Find(CStr(index))
        End Function

        ''' <summary>
        ''' The command named fullName, or Nothing.
        ''' </summary>
        Public Function Find(ByVal fullName As String) As HostCommand
            Return Items.Find(Function(cmd) cmd.Name = fullName)
        End Function
    End Class

    ''' <summary>
    ''' One named command (EnvDTE.Command) and the bar buttons that run it.
    ''' </summary>
    Public Class HostCommand
        Private ReadOnly _commands As HostCommands
        Private ReadOnly _addIn As HostAddIn
        Private ReadOnly _buttonText As String
        Private ReadOnly _tooltip As String

        ''' <summary>
        ''' The full name: the add-in's ProgID, a dot and the name given to AddNamedCommand.
        ''' </summary>
        Public ReadOnly Property Name As String
        Friend ReadOnly Buttons As New List(Of CommandBarButton)

        ''' <summary>
        ''' What Exec gave back as handled at the last click (False when Exec was not called).
        ''' </summary>
        Friend Handled As Boolean

        Friend Sub New(ByVal commands As HostCommands, ByVal addIn As HostAddIn, ByVal name As String, ByVal buttonText As String, ByVal tooltip As String)
            _commands = commands
            _addIn = addIn
            Me.Name = name
            _buttonText = buttonText
            _tooltip = tooltip
        End Sub

        ''' <summary>
        ''' Puts a button for the command at the end of the bar Owner (the add-in gives the bar's
        ''' count as Position) and returns it.
        ''' </summary>
        Public Function AddControl(ByVal Owner As CommandBar, ByVal Position As Integer) As CommandBarButton
            Dim btn As New CommandBarButton(Owner, _buttonText, _tooltip)
            AddHandler btn.Click, AddressOf Button_Click
            Buttons.Add(btn)
            Return btn
        End Function

        ''' <summary>
        ''' Removes the command and its buttons.
        ''' </summary>
        Public Sub Delete()
            For Each btn As CommandBarButton In Buttons
                btn.Delete()
            Next
            _commands.Items.Remove(Me)
        End Sub

        ''' <summary>
        ''' A click on one of the command's buttons: QueryStatus and, when it is enabled, Exec.
        ''' </summary>
        Private Sub Button_Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
            Dim target As IDTCommandTarget = CType(_addIn.Object, IDTCommandTarget)
            Dim status As vsCommandStatus
            target.QueryStatus(Name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
            Handled = False
            If (status And vsCommandStatus.vsCommandStatusEnabled) <> 0 Then
                target.Exec(Name, vsCommandExecOption.vsCommandExecOptionDoDefault, Nothing, Nothing, Handled)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The status bar (EnvDTE.StatusBar): the main window's label and progress bar.
    ''' </summary>
    Public Class HostStatusBar
        Private ReadOnly _label As ToolStripStatusLabel
        Private ReadOnly _bar As ToolStripProgressBar

        Friend Sub New(ByVal label As ToolStripStatusLabel, ByVal bar As ToolStripProgressBar)
            _label = label
            _bar = bar
        End Sub

        ''' <summary>
        ''' Shows Label and a bar at AmountCompleted of Total; InProgress False goes back to Ready.
        ''' </summary>
        Public Sub Progress(ByVal InProgress As Boolean, ByVal Label As String, ByVal AmountCompleted As Integer, ByVal Total As Integer)
            If InProgress Then
                _label.Text = Label
                _bar.Maximum = Total
                _bar.Value = AmountCompleted
            Else
                _label.Text = "Ready"
            End If
            _bar.Visible = InProgress
            ' The add-in works on, so the strip is painted now.
            _label.Owner.Refresh()
        End Sub
    End Class

    ''' <summary>
    ''' The active document (EnvDTE.Document), always open: the main window's text box.
    ''' </summary>
    Public Class HostDocument
        Private ReadOnly _textDocument As HostTextDocument

        Public ReadOnly Property ProjectItem As HostProjectItem

        Friend Sub New(ByVal textBox As TextBox)
            _textDocument = New HostTextDocument(textBox)
            ProjectItem = New HostProjectItem(Me)
        End Sub

        ''' <summary>
        ''' The text document, which the add-in asks for as "TextDocument"; declared As Object,
        ''' so it goes back already seen as EnvDTE.TextDocument.
        ''' </summary>
        Public Function [Object](ByVal ModelKind As String) As Object
            Return InterfaceProxy.Wrap(Of TextDocument)(_textDocument)
        End Function
    End Class

    ''' <summary>
    ''' The project item of the active document (EnvDTE.ProjectItem).
    ''' </summary>
    Public Class HostProjectItem
        Public ReadOnly Property Document As HostDocument

        Friend Sub New(ByVal document As HostDocument)
            Me.Document = document
        End Sub
    End Class

    ''' <summary>
    ''' The text of the active document (EnvDTE.TextDocument), which is also its selection
    ''' (EnvDTE.TextSelection): the text box's own.
    ''' </summary>
    Public Class HostTextDocument
        Private ReadOnly _textBox As TextBox

        Friend Sub New(ByVal textBox As TextBox)
            _textBox = textBox
        End Sub

        Public ReadOnly Property Selection As HostTextDocument
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The caret: the end of the text box's selection.
        ''' </summary>
        Public ReadOnly Property ActivePoint As HostTextPoint
            Get
                Return New HostTextPoint(_textBox, _textBox.SelectionStart + _textBox.SelectionLength)
            End Get
        End Property

        Public Function CreateEditPoint(ByVal TextPoint As HostTextPoint) As HostTextPoint
            Return New HostTextPoint(_textBox, TextPoint.Offset)
        End Function
    End Class

    ''' <summary>
    ''' A place in the text (EnvDTE.VirtualPoint, EditPoint): a 0-based character offset.
    ''' </summary>
    Public Class HostTextPoint
        Private ReadOnly _textBox As TextBox
        Friend ReadOnly Offset As Integer

        Friend Sub New(ByVal textBox As TextBox, ByVal offset As Integer)
            _textBox = textBox
            Me.Offset = offset
        End Sub

        ''' <summary>
        ''' Inserts Text at the point; the caret goes past it.
        ''' </summary>
        Public Sub Insert(ByVal Text As String)
            _textBox.Select(Offset, 0)
            _textBox.SelectedText = Text
        End Sub
    End Class

End Namespace
