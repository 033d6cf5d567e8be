' Stand-in written for this project: the host that loads the add-in in place of the real one. It
' builds a main window (the Standard command bar's buttons, a text document that is the active
' document, a status bar), hands the add-in the host objects, loads it by its ProgId and runs its
' command when its button is clicked. It is itself the application object (EnvDTE._DTE) that the
' add-in is given. Tests create it and drive it without a message loop.
Imports EnvDTE
Imports Extensibility
Imports Microsoft.Office.Core

Namespace Host

    Public Class HostApplication

        Public Const AddInProgId As String = "CodeLibMySQLVS.Connect"

        Private ReadOnly _toolStrip As New ToolStrip()
        Private _shutDown As Boolean

        ''' <summary>
        ''' Builds the main window and the host objects, loads the add-in (OnConnection with
        ''' ext_cm_Startup, OnStartupComplete) and shows the Standard bar's buttons; a button
        ''' without a picture shows its caption.
        ''' </summary>
        Public Sub New()
            MainForm = New Form With {.Text = "Host", .StartPosition = FormStartPosition.Manual, .Bounds = New Rectangle(0, 0, 800, 600)}
            Document = New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Font = New Font(FontFamily.GenericMonospace, 10), .Dock = DockStyle.Fill}
            StatusLabel = New ToolStripStatusLabel("Ready")
            ProgressBar = New ToolStripProgressBar With {.Visible = False}
            Dim statusStrip As New StatusStrip()
            statusStrip.Items.AddRange(New ToolStripItem() {StatusLabel, ProgressBar})
            ' The text box goes first so that it fills what the bars leave.
            MainForm.Controls.AddRange(New Control() {Document, _toolStrip, statusStrip})
            AddHandler MainForm.FormClosing, AddressOf MainForm_FormClosing

            Dim standardBar As New CommandBar("Standard")
            CommandBars = New _CommandBars(standardBar)
            Windows = New HostWindows(MainForm)
            Commands = New HostCommands()
            StatusBar = New HostStatusBar(StatusLabel, ProgressBar)
            ActiveDocument = New HostDocument(Document)
            MainWindow = New HostWindow(MainForm)
            DTE = InterfaceProxy.Wrap(Of _DTE)(Me)

            AddIn = ProgIds.Create(AddInProgId)
            Dim ext As IDTExtensibility2 = CType(AddIn, IDTExtensibility2)
            ext.OnConnection(DTE, ext_ConnectMode.ext_cm_Startup, InterfaceProxy.Wrap(Of EnvDTE.AddIn)(New HostAddIn(AddInProgId, AddIn)), New Object() {})
            ext.OnStartupComplete(New Object() {})

            For Each btn As CommandBarButton In standardBar.Controls
                Dim item As New ToolStripButton(btn.Caption) With {.Tag = btn, .ToolTipText = btn.TooltipText}
                If btn.Picture IsNot Nothing Then
                    item.Image = Image.FromHbitmap(New IntPtr(btn.Picture.Handle))
                    item.DisplayStyle = ToolStripItemDisplayStyle.Image
                End If
                AddHandler item.Click, Sub() btn.Execute()
                _toolStrip.Items.Add(item)
            Next
        End Sub

        ' ---- The application object's members that the add-in calls ----

        Public ReadOnly Property Windows As HostWindows
        Public ReadOnly Property Commands As HostCommands
        Public ReadOnly Property CommandBars As _CommandBars
        Public ReadOnly Property StatusBar As HostStatusBar
        Public ReadOnly Property ActiveDocument As HostDocument
        Public ReadOnly Property MainWindow As HostWindow

        ' ---- What tests use ----

        Public ReadOnly Property MainForm As Form

        ''' <summary>
        ''' The application object as the add-in sees it.
        ''' </summary>
        Public ReadOnly Property DTE As _DTE

        ''' <summary>
        ''' The add-in's Connect instance.
        ''' </summary>
        Public ReadOnly Property AddIn As Object

        ''' <summary>
        ''' The active document's text box.
        ''' </summary>
        Public ReadOnly Property Document As TextBox

        Public ReadOnly Property StatusLabel As ToolStripStatusLabel
        Public ReadOnly Property ProgressBar As ToolStripProgressBar

        ''' <summary>
        ''' True while StatusBar.Progress shows a bar (the bar's own Visible also needs the main
        ''' window shown).
        ''' </summary>
        Public ReadOnly Property ProgressShown As Boolean
            Get
                Return ProgressBar.Available
            End Get
        End Property

        ''' <summary>
        ''' The strip button of the command fullName, or Nothing when it has none.
        ''' </summary>
        Public Function FindButton(ByVal fullName As String) As ToolStripItem
            Dim cmd As HostCommand = Commands.Find(fullName)
            Return _toolStrip.Items.Cast(Of ToolStripItem)().FirstOrDefault(Function(item) cmd.Buttons.Contains(CType(item.Tag, CommandBarButton)))
        End Function

        ''' <summary>
        ''' Clicks the strip button of the command fullName, as a user does: QueryStatus and,
        ''' when it is enabled, Exec. Returns the handled value that Exec gave back (False when
        ''' Exec was not called).
        ''' </summary>
        Public Function Click(ByVal fullName As String) As Boolean
            FindButton(fullName).PerformClick()
            Return Commands.Find(fullName).Handled
        End Function

        ''' <summary>
        ''' The form of the tool window that was created with the caption, or Nothing.
        ''' </summary>
        Public Function ToolWindow(ByVal caption As String) As Form
            Return Windows.ToolForms.Find(Function(f) CStr(f.Tag) = caption)
        End Function

        ''' <summary>
        ''' The main window's linked windows (what LinkedWindows.Add was given).
        ''' </summary>
        Public ReadOnly Property LinkedWindows As IList(Of HostWindow)
            Get
                Return MainWindow.LinkedWindows
            End Get
        End Property

        Public ReadOnly Property IsShutDown As Boolean
            Get
                Return _shutDown
            End Get
        End Property

        ''' <summary>
        ''' What closing the main window does: OnBeginShutdown, OnDisconnection(ext_dm_HostShutdown),
        ''' then the windows close.
        ''' </summary>
        Public Sub Shutdown()
            ShutDownAddIn()
            MainForm.Dispose()
        End Sub

        ' ---- The host's part ----

        Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
            If Not _shutDown Then ShutDownAddIn()
        End Sub

        ''' <summary>
        ''' Tells the add-in the host is closing, then closes the tool windows.
        ''' </summary>
        Private Sub ShutDownAddIn()
            _shutDown = True
            Dim ext As IDTExtensibility2 = CType(AddIn, IDTExtensibility2)
            ext.OnBeginShutdown(New Object() {})
            ext.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, New Object() {})
            For Each f As Form In Windows.ToolForms
                f.Dispose()
            Next
        End Sub

    End Class

End Namespace
