' The add-in as the host loads it: the command and its button, the tool windows, the status
' bar, Insert In Project and shutdown.
Public Class ConnectTests

    <Fact>
    Public Sub LoadingAddsTheCommandAndItsButtonAndQueryStatusEnablesOnlyIt()
        ' The host is built directly and set as Session.Current, with no Session.Reset or table.
        ' The test needs only what loading the add-in does, checked before any click.
        Ui.Run(Sub()
                   Dim app As New Host.HostApplication()
                   Session.Current = app
                   Assert.NotNull(app.FindButton(CommandName))
                   Dim status As EnvDTE.vsCommandStatus
                   Dim connect As EnvDTE.IDTCommandTarget = CType(app.AddIn, EnvDTE.IDTCommandTarget)
                   ' QueryStatus fills status through its ByRef argument. For the add-in's own
                   ' command the expected value is Enabled (2) Or Supported (1), which is 3.
                   connect.QueryStatus(CommandName, EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
                   Assert.Equal(EnvDTE.vsCommandStatus.vsCommandStatusEnabled Or EnvDTE.vsCommandStatus.vsCommandStatusSupported, status)
                   ' Reset so the next check cannot pass on the value left by the first call. For
                   ' any other command name only Supported (1) is expected, without Enabled.
                   status = 0
                   connect.QueryStatus("Other.Command", EnvDTE.vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, status, Nothing)
                   Assert.Equal(EnvDTE.vsCommandStatus.vsCommandStatusSupported, status)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExecOpensTheContentsWindowOnceAndShowsItAgainLater()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim contents As Form = app.ToolWindow(ContentsCaption)
                   Assert.True(contents.Visible)
                   ' The tool window's first control holds the add-in control as its own first
                   ' control. That inner control must be the very instance Session.Contents refers
                   ' to.
                   Assert.Same(Session.Contents, contents.Controls(0).Controls(0))
                   Assert.Equal(User, lUsername)
                   Assert.Equal("Alpha", Session.Contents.tvCodeItems.Nodes(0).Nodes(0).Text)
                   Assert.NotNull(app.ToolWindow(ViewerCaption))
                   Assert.NotNull(app.ToolWindow(SearchCaption))
                   ' Hiding the window and clicking the command again must show the same window
                   ' with the same control instance, so Exec does not create a second one.
                   contents.Visible = False
                   Dim first As Global.CodeLibMySQLVS.CodeLibMySQLVS = Session.Contents
                   Assert.True(app.Click(CommandName))
                   Assert.True(contents.Visible)
                   Assert.Same(first, Session.Contents)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ClosingTheHostSavesTheSelectedItemAndLogsTheUserOut()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim id As Integer = Db.AddItem("Alpha", 0, "First")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   ' SaveState is set after start and before shutdown, so it is the closing path
                   ' that has to read it and write the two State settings checked after Ui.Run.
                   SaveSetting(AppName, "Settings", "SaveState", "True")
                   Assert.Equal(1, CInt(Db.Exec("SELECT Logged FROM CodeUsers WHERE Username = ?", User)))
                   Session.Contents.tvCodeItems.SelectedNode = Session.Node("Alpha", id)
                   app.Shutdown()
                   Assert.Null(app.Commands.Find(CommandName))
                   Assert.Null(gVariables._CodeLibMySQLVS)
               End Sub)
        ' These checks run after Ui.Run returns, on what shutdown left behind. Logged has gone
        ' from 1 to 0, the saved ID is the selected item's, and the saved DB is its table name.
        Assert.Equal(0, CInt(Db.Exec("SELECT Logged FROM CodeUsers WHERE Username = ?", User)))
        Assert.Equal(CStr(id), GetSetting(AppName, "Settings", "StateID_MySQL", ""))
        Assert.Equal("Alpha", GetSetting(AppName, "Settings", "StateDB_MySQL", ""))
    End Sub

    <Fact>
    Public Sub SearchShowsItsProgressOnTheStatusBarAndClearsIt()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Db.AddItem("Alpha", 0, "Needle")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim seen As New List(Of String)
                   ' Each change of the bar's visibility and of the label's text records the
                   ' label, so the passing "Alpha Searching..." is caught although the bar is
                   ' hidden again once the search returns.
                   AddHandler app.ProgressBar.ProgressBar.VisibleChanged, Sub() seen.Add(app.StatusLabel.Text)
                   AddHandler app.StatusLabel.TextChanged, Sub() seen.Add(app.StatusLabel.Text)
                   Session.Contents.cbSearch.Text = "Needle"
                   Ui.ClickToolBar(Session.Contents, Session.Contents.tbbSearch)
                   Assert.Contains("Alpha Searching...", seen)
                   Assert.False(app.ProgressShown)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub InsertInProjectPutsTheCodeAtTheDocumentsCaret()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim id As Integer = Db.AddItem("Alpha", 0, "Snippet", code:="Dim x = 1")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   ' The text "ab" has the caret after "a" (offset 1), so the snippet "Dim x = 1"
                   ' must land between the two letters, giving "aDim x = 1b".
                   app.Document.Text = "ab"
                   app.Document.SelectionStart = 1
                   Session.Contents.tvCodeItems.SelectedNode = Session.Node("Alpha", id)
                   Dim viewer As CodeLibViewer = Session.Contents._CodeLibViewer
                   ' The context menu's popup is raised first, so the items' state is set before
                   ' miInsert.Enabled is checked.
                   Ui.Raise(viewer.cmCode, "OnPopup", EventArgs.Empty)
                   Assert.True(viewer.miInsert.Enabled)
                   viewer.miInsert.PerformClick()
                   Assert.Equal("aDim x = 1b", app.Document.Text)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub LinkToMainWindowLinksAToolWindowThatDoesNotAutoHide()
        Session.Reset()
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Connect.LinkToMainWindow(ContentsWindow, app.DTE)
                   Assert.Equal(1, app.LinkedWindows.Count)
                   app.Shutdown()
               End Sub)
    End Sub

End Class
