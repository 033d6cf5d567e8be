' Stand-in written for this project: the host that loads the add-in in place of the real one. It
' builds a main window (the Standard command bar's buttons, a text document that is the active
' document, a status bar), hands the add-in the host objects, loads it by its ProgId and runs its
' command when its button is clicked. Tests create it and drive it without a message loop.
Imports EnvDTE
Imports Extensibility
Imports Microsoft.Office.Core

Namespace Host

    Public Class HostApplication

        Public Const AddInProgId As String = "CodeLibMySQLVS.Connect"

        Private ReadOnly _mainForm As Form
        Private ReadOnly _toolStrip As ToolStrip
        Private ReadOnly _document As TextBox
        Private ReadOnly _statusLabel As ToolStripStatusLabel
        Private ReadOnly _progressBar As ToolStripProgressBar

        Private ReadOnly _commandBars As New _CommandBars
        Private ReadOnly _standardBar As CommandBar
        Private ReadOnly _toolWindows As New List(Of HostWindow)

        Friend ReadOnly WindowsObject As HostWindows
        Friend ReadOnly CommandsObject As HostCommands
        Friend ReadOnly StatusBarObject As HostStatusBar
        Friend ReadOnly DocumentObject As HostDocument
        Friend ReadOnly MainWindowObject As HostWindow
        Friend ReadOnly DocumentWindowObject As HostWindow

        Private ReadOnly _addInObject As HostAddIn
        Private ReadOnly _dte As _DTE
        Private ReadOnly _addIn As AddIn
        Private ReadOnly _connect As Object

        Private _lastHandled As Boolean
        Private _lastStatus As vsCommandStatus
        Private _shutDown As Boolean
        Private _closingByForm As Boolean

        ''' <summary>
        ''' Builds the main window and the host objects, then loads the add-in named by
        ''' progId: OnConnection(ext_cm_Startup) and OnStartupComplete.
        ''' </summary>
        Public Sub New(Optional ByVal progId As String = AddInProgId)
            ' The tool windows' control class must be loaded for its ProgId to be found.
            GetType(VSUserControlHostLib.VSUserControlHostCtl).Assembly.GetTypes()

            _mainForm = New Form()
            _mainForm.Text = "Host"
            _mainForm.StartPosition = FormStartPosition.Manual
            _mainForm.Location = New Point(0, 0)
            _mainForm.Size = New Size(800, 600)

            _document = New TextBox()
            _document.Multiline = True
            _document.AcceptsReturn = True
            _document.AcceptsTab = True
            _document.ScrollBars = ScrollBars.Both
            _document.WordWrap = False
            _document.HideSelection = False
            _document.Font = New Font(FontFamily.GenericMonospace, 10)
            _document.Dock = DockStyle.Fill

            _toolStrip = New ToolStrip()
            _toolStrip.Dock = DockStyle.Top

            _statusLabel = New ToolStripStatusLabel("Ready")
            _statusLabel.Spring = True
            _statusLabel.TextAlign = ContentAlignment.MiddleLeft
            _progressBar = New ToolStripProgressBar()
            _progressBar.Visible = False
            Dim statusStrip As New StatusStrip()
            statusStrip.Items.Add(_statusLabel)
            statusStrip.Items.Add(_progressBar)

            ' The text box goes first so that it fills what the bars leave.
            _mainForm.Controls.Add(_document)
            _mainForm.Controls.Add(_toolStrip)
            _mainForm.Controls.Add(statusStrip)
            AddHandler _mainForm.FormClosing, AddressOf MainForm_FormClosing

            _standardBar = _commandBars.Add("Standard")
            AddHandler _standardBar.Changed, AddressOf StandardBar_Changed

            WindowsObject = New HostWindows(Me)
            CommandsObject = New HostCommands(Me)
            StatusBarObject = New HostStatusBar(Me)
            DocumentObject = New HostDocument(Me, _document)
            MainWindowObject = New HostWindow(_mainForm, _mainForm.Text, New HostLinkedWindows())
            DocumentWindowObject = New HostWindow(Nothing, "Document1", Nothing)

            _dte = InterfaceProxy.Wrap(Of _DTE)(New HostDte(Me))
            _addInObject = New HostAddIn(progId)
            _addIn = InterfaceProxy.Wrap(Of AddIn)(_addInObject)

            _connect = ProgIds.Create(progId)
            _addInObject.Object = _connect
            Dim ext As IDTExtensibility2 = CType(_connect, IDTExtensibility2)
            Dim custom As Array = New Object() {}
            ext.OnConnection(_dte, ext_ConnectMode.ext_cm_Startup, _addIn, custom)
            ext.OnStartupComplete(custom)
        End Sub

        ' ---- What tests use ----

        Public ReadOnly Property MainForm() As Form
            Get
                Return _mainForm
            End Get
        End Property

        ''' <summary>
        ''' The application object as the add-in sees it.
        ''' </summary>
        Public ReadOnly Property DTE() As _DTE
            Get
                Return _dte
            End Get
        End Property

        ''' <summary>
        ''' The add-in's Connect instance.
        ''' </summary>
        Public ReadOnly Property AddIn() As Object
            Get
                Return _connect
            End Get
        End Property

        Public ReadOnly Property CommandBars() As _CommandBars
            Get
                Return _commandBars
            End Get
        End Property

        Public ReadOnly Property StandardBar() As CommandBar
            Get
                Return _standardBar
            End Get
        End Property

        ''' <summary>
        ''' The strip that shows the Standard bar's buttons.
        ''' </summary>
        Public ReadOnly Property ToolStrip() As ToolStrip
            Get
                Return _toolStrip
            End Get
        End Property

        ''' <summary>
        ''' The commands added so far.
        ''' </summary>
        Public ReadOnly Property Commands() As HostCommands
            Get
                Return CommandsObject
            End Get
        End Property

        ''' <summary>
        ''' The strip button of the command fullName, or Nothing when it has none.
        ''' </summary>
        Public Function FindButton(ByVal fullName As String) As ToolStripItem
            Dim cmd As HostCommand = CommandsObject.Find(fullName)
            If cmd Is Nothing Then Return Nothing
            For Each item As ToolStripItem In _toolStrip.Items
                If cmd.Buttons.Contains(TryCast(item.Tag, CommandBarButton)) Then Return item
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Clicks the strip button of the command fullName, as a user does: QueryStatus and,
        ''' when it is enabled, Exec. Returns the handled value that Exec gave back (False when
        ''' Exec was not called). Throws when the command has no button.
        ''' </summary>
        Public Function Click(ByVal fullName As String) As Boolean
            Dim item As ToolStripItem = FindButton(fullName)
            If item Is Nothing Then Throw New ArgumentException("No button for command '" & fullName & "'.")
            _lastHandled = False
            item.PerformClick()
            Return _lastHandled
        End Function

        ''' <summary>
        ''' The status that QueryStatus gave at the last click.
        ''' </summary>
        Public ReadOnly Property LastCommandStatus() As vsCommandStatus
            Get
                Return _lastStatus
            End Get
        End Property

        ''' <summary>
        ''' The active document's text box.
        ''' </summary>
        Public ReadOnly Property Document() As TextBox
            Get
                Return _document
            End Get
        End Property

        Public ReadOnly Property StatusLabel() As ToolStripStatusLabel
            Get
                Return _statusLabel
            End Get
        End Property

        Public ReadOnly Property ProgressBar() As ToolStripProgressBar
            Get
                Return _progressBar
            End Get
        End Property

        ''' <summary>
        ''' True while StatusBar.Progress shows a bar (the bar's own Visible also needs the main
        ''' window shown).
        ''' </summary>
        Public ReadOnly Property ProgressShown() As Boolean
            Get
                Return _progressBar.Available
            End Get
        End Property

        ''' <summary>
        ''' The tool windows created so far, in order.
        ''' </summary>
        Public ReadOnly Property ToolWindows() As IList(Of HostWindow)
            Get
                Return _toolWindows.AsReadOnly()
            End Get
        End Property

        ''' <summary>
        ''' The form of the tool window whose caption is (or was created as) caption, or Nothing.
        ''' </summary>
        Public Function ToolWindow(ByVal caption As String) As Form
            For Each w As HostWindow In _toolWindows
                If w.Form.Text = caption Then Return w.Form
            Next
            For Each w As HostWindow In _toolWindows
                If CStr(w.Form.Tag) = caption Then Return w.Form
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The main window's linked windows (what LinkedWindows.Add was given).
        ''' </summary>
        Public ReadOnly Property LinkedWindows() As IList(Of HostWindow)
            Get
                Return MainWindowObject.LinkedWindows.Items
            End Get
        End Property

        Public ReadOnly Property IsShutDown() As Boolean
            Get
                Return _shutDown
            End Get
        End Property

        ''' <summary>
        ''' What closing the main window does: OnBeginShutdown, OnDisconnection(ext_dm_HostShutdown),
        ''' then the windows close. Runs once.
        ''' </summary>
        Public Sub Shutdown()
            If _shutDown Then Return
            _shutDown = True
            Dim custom As Array = New Object() {}
            Try
                Dim ext As IDTExtensibility2 = CType(_connect, IDTExtensibility2)
                ext.OnBeginShutdown(custom)
                ext.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
            Finally
                For Each w As HostWindow In _toolWindows
                    w.Form.Dispose()
                Next
                If Not _closingByForm Then
                    _mainForm.Close()
                    _mainForm.Dispose()
                End If
            End Try
        End Sub

        ' ---- The host's part ----

        ''' <summary>
        ''' Runs a command as a click on its button does.
        ''' </summary>
        Friend Sub RunCommand(ByVal fullName As String)
            Dim cmd As HostCommand = CommandsObject.Find(fullName)
            If cmd Is Nothing Then Return
            Dim target As IDTCommandTarget = CType(cmd.AddIn.Object, IDTCommandTarget)
            Dim status As vsCommandStatus = vsCommandStatus.vsCommandStatusUnsupported
            Dim text As Object = Nothing
            target.QueryStatus(fullName, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, text)
            _lastStatus = status
            If (status And vsCommandStatus.vsCommandStatusEnabled) = vsCommandStatus.vsCommandStatusEnabled Then
                Dim varIn As Object = Nothing
                Dim varOut As Object = Nothing
                Dim handled As Boolean = False
                target.Exec(fullName, vsCommandExecOption.vsCommandExecOptionDoDefault, varIn, varOut, handled)
                _lastHandled = handled
            End If
        End Sub

        ''' <summary>
        ''' Puts ctl in a new tool window, a form owned by the main window, hidden until shown.
        ''' </summary>
        Friend Function AddToolWindow(ByVal ctl As Control, ByVal caption As String) As HostWindow
            Dim f As New Form()
            f.Text = caption
            f.Tag = caption
            f.Owner = _mainForm
            f.ShowInTaskbar = False
            f.StartPosition = FormStartPosition.Manual
            f.Size = New Size(460, 400)
            f.Location = New Point(_mainForm.Right + 10 + 20 * _toolWindows.Count, 20 + 40 * _toolWindows.Count)
            ctl.Dock = DockStyle.Fill
            f.Controls.Add(ctl)
            AddHandler f.FormClosing, AddressOf ToolWindow_FormClosing
            Dim win As New HostWindow(f, caption, Nothing)
            _toolWindows.Add(win)
            Return win
        End Function

        ''' <summary>
        ''' StatusBar.Progress: a label and a bar, or back to Ready.
        ''' </summary>
        Friend Sub ShowProgress(ByVal inProgress As Boolean, ByVal label As String, ByVal amountCompleted As Integer, ByVal total As Integer)
            If inProgress Then
                _statusLabel.Text = label
                _progressBar.Maximum = Math.Max(total, 1)
                _progressBar.Value = Math.Max(0, Math.Min(amountCompleted, _progressBar.Maximum))
                _progressBar.Visible = True
            Else
                _statusLabel.Text = "Ready"
                _progressBar.Value = 0
                _progressBar.Visible = False
            End If
            _statusLabel.Owner.Refresh()
        End Sub

        ''' <summary>
        ''' Shows the Standard bar's buttons anew; a button without a picture shows its caption.
        ''' </summary>
        Private Sub StandardBar_Changed(ByVal sender As Object, ByVal e As EventArgs)
            Dim old As ToolStripItem() = _toolStrip.Items.Cast(Of ToolStripItem)().ToArray()
            _toolStrip.Items.Clear()
            For Each item As ToolStripItem In old
                item.Dispose()
            Next
            For Each ctl As CommandBarButton In _standardBar.Controls
                Dim item As New ToolStripButton(ctl.Caption)
                item.Tag = ctl
                item.ToolTipText = ctl.TooltipText
                Dim img As Image = PictureToImage(ctl.Picture)
                If img Is Nothing Then
                    item.DisplayStyle = ToolStripItemDisplayStyle.Text
                Else
                    item.Image = img
                    If ctl.Style = MsoButtonStyle.msoButtonIconAndCaption Then
                        item.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
                    ElseIf ctl.Style = MsoButtonStyle.msoButtonCaption Then
                        item.DisplayStyle = ToolStripItemDisplayStyle.Text
                    Else
                        item.DisplayStyle = ToolStripItemDisplayStyle.Image
                    End If
                End If
                AddHandler item.Click, AddressOf ToolStripButton_Click
                _toolStrip.Items.Add(item)
            Next
        End Sub

        Private Shared Function PictureToImage(ByVal pic As stdole.IPictureDisp) As Image
            If pic Is Nothing Then Return Nothing
            Try
                Return Image.FromHbitmap(New IntPtr(pic.Handle))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Sub ToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            CType(CType(sender, ToolStripItem).Tag, CommandBarButton).Execute()
        End Sub

        Private Sub ToolWindow_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            ' A user closing a tool window hides it, as Window.Close does.
            If Not _shutDown AndAlso e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                CType(sender, Form).Hide()
            End If
        End Sub

        Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            If _shutDown Then Return
            _closingByForm = True
            Shutdown()
        End Sub

    End Class

End Namespace
