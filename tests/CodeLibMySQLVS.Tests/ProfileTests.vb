' Connection profiles, login, and opening and closing code tables.
Imports System.Xml

Public Class ProfileTests

    ''' <summary>
    ''' Loads the profile file anew on every call, so each check sees what the dialogs last wrote to
    ''' disk. The profiles are the item elements under ConnectionProfileList, in file order.
    ''' </summary>
    Private Shared Function Profiles() As XmlNodeList
        Dim doc As New XmlDocument
        doc.Load(xmlPath)
        Return doc.SelectNodes("/CodeLib/ConnectionProfileList/item")
    End Function

    ''' <summary>
    ''' Fills the connection dialog with a local server and the codelib login and password; only the
    ''' name varies. Later checks expect these exact values in the stored profile and in the
    ''' connection string.
    ''' </summary>
    Private Shared Sub FillProfile(ByVal f As frmConn, ByVal name As String)
        f.txtProfile.Text = name
        f.txtServer.Text = "localhost"
        f.txtLogin.Text = "codelib"
        f.txtPassword.Text = "codelib"
    End Sub

    <Fact>
    Public Sub FirstStartShowsTheProfilesDialogWhereNewTestDefaultAndOpenWork()
        ' Reset without a default profile. The first answer below is for the profile manager,
        ' which the click at the end brings up.
        Session.Reset(defaultProfile:=False)
        Db.NewTable("Alpha", True)
        Ui.Run(Sub()
                   Dim app As New Host.HostApplication()
                   Session.Current = app
                   ' The answers are registered before app.Click, which is what shows the dialogs.
                   ' Inside this handler the two btnNew clicks are served in turn by the frmConn
                   ' answers and message answers that follow.
                   Ui.Answer(Of frmConnMgr)(Sub(m)
                                                m.btnNew.PerformClick()
                                                Dim item As XmlNode = Profiles()(0)
                                                Assert.Equal("Joe's", item.Attributes("name").Value)
                                                ' The password is stored encrypted with
                                                ' EncryptString and AppKey, not as typed.
                                                Assert.Equal(EncryptString("codelib", AppKey), item("Password").InnerText)
                                                ' A second New with the same name "Joe's" must leave
                                                ' a single profile. The dialog reports the name as
                                                ' taken and stays open until the Cancel answer
                                                ' closes it.
                                                m.btnNew.PerformClick()
                                                Assert.Equal(1, Profiles().Count)
                                                m.ListView1.Items(0).Selected = True
                                                ' Default toggles. On a profile that isn't the
                                                ' default it sets selected to 1 and shows Yes in the
                                                ' fourth column, and pressed again it sets selected
                                                ' back to 0.
                                                m.btnDefault.PerformClick()
                                                Assert.Equal("1", Profiles()(0).Attributes("selected").Value)
                                                Assert.Equal("Yes", m.ListView1.Items(0).SubItems(3).Text)
                                                m.ListView1.Items(0).Selected = True
                                                m.btnDefault.PerformClick()
                                                Assert.Equal("0", Profiles()(0).Attributes("selected").Value)
                                                m.ListView1.Items(0).Selected = True
                                                m.btnOpen.PerformClick()
                                                ' Open builds the connection string from the stored
                                                ' fields in a fixed order (DATABASE, SERVER, UID,
                                                ' PASSWORD), with the password decrypted back to
                                                ' codelib.
                                                Assert.Equal("DRIVER={MySQL ODBC 3.51 Driver};DATABASE=CodeLib;SERVER=localhost;UID=codelib;PASSWORD=codelib;OPTION=2091;", m.connString)
                                            End Sub)
                   Ui.Answer(Of frmConn)(Sub(f)
                                             FillProfile(f, "Joe's")
                                             ' Test reports success through a message, answered by
                                             ' the first OK below; it is the first entry expected
                                             ' in Ui.Messages.
                                             f.btnTest.PerformClick()
                                             f.btnOK.PerformClick()
                                         End Sub)
                   Ui.AnswerMessage("OK")
                   Ui.Answer(Of frmConn)(Sub(f)
                                             FillProfile(f, "Joe's")
                                             f.btnOK.PerformClick()
                                         End Sub)
                   ' This OK closes the "already exists" message raised by the second dialog's OK.
                   Ui.AnswerMessage("OK")
                   ' A name that is taken keeps the dialog open.
                   Ui.Answer(Of frmConn)(Sub(f) f.btnCancel.PerformClick())
                   ' Covers the login that follows the profile manager, so the command click can
                   ' run through to an open session.
                   Session.AnswerLogin()
                   app.Click(CommandName)
                   ' Exactly these two messages, in this order: Test's success, then the refused
                   ' duplicate name.
                   Assert.Equal({"TESTS COMPLETED SUCCESSFULLY!", "This Profile Name already exists."}, Ui.Messages)
                   ' The session then opens on the new profile, with Alpha as the first table
                   ' node.
                   Assert.Equal("Alpha", Session.Contents.tvCodeItems.Nodes(0).Nodes(0).Text)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub EditKeepsTheProfileAndDeleteAsksFirst()
        Session.Reset()
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   ' Registered before the tbbConnect click at the end, which opens the manager.
                   ' The two btnEdit clicks are served by the two frmConn answers, and the two
                   ' btnDelete clicks by the No and Yes answers, in that order.
                   Ui.Answer(Of frmConnMgr)(Sub(m)
                                                m.ListView1.Items(0).Selected = True
                                                m.btnEdit.PerformClick()
                                                ' After the first Edit the file must hold otherhost
                                                ' for the profile, which is still the only one.
                                                Assert.Equal("otherhost", Profiles()(0)("ServerName").InnerText)
                                                m.btnEdit.PerformClick()
                                                m.ListView1.Items(0).Selected = True
                                                ' The first Delete is answered No and keeps the
                                                ' profile. The second is answered Yes and removes it
                                                ' from both the file and the list.
                                                m.btnDelete.PerformClick()
                                                Assert.Equal(1, Profiles().Count)
                                                m.btnDelete.PerformClick()
                                                Assert.Equal(0, Profiles().Count)
                                                Assert.Empty(m.ListView1.Items)
                                                m.btnCancel.PerformClick()
                                            End Sub)
                   Ui.Answer(Of frmConn)(Sub(f)
                                             ' When editing, the profile name can't be changed and
                                             ' the stored password is shown decrypted.
                                             Assert.False(f.txtProfile.Enabled)
                                             Assert.Equal("codelib", f.txtPassword.Text)
                                             f.txtServer.Text = "otherhost"
                                             ' A quote and a backslash go into the new password so
                                             ' the second Edit can show it survives saving and
                                             ' loading unchanged.
                                             f.txtPassword.Text = "co'de\lib"
                                             f.btnOK.PerformClick()
                                         End Sub)
                   Ui.Answer(Of frmConn)(Sub(f)
                                             Assert.Equal("co'de\lib", f.txtPassword.Text)
                                             f.btnCancel.PerformClick()
                                         End Sub)
                   Ui.AnswerMessage("No")
                   Ui.AnswerMessage("Yes")
                   Ui.ClickToolBar(Session.Contents, Session.Contents.tbbConnect)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub LoginRefusesAWrongPasswordAndADisabledUser()
        Session.Reset()
        ' The user has ReadWrite rights and the Disabled flag at once; the Disabled flag is
        ' expected to refuse the login anyway.
        Db.AddUser("sleeper", "pw", Permit.ReadWrite Or Permit.Disabled)
        Db.NewTable("Alpha", True)
        Ui.Run(Sub()
                   Dim app As New Host.HostApplication()
                   Session.Current = app
                   Ui.Answer(Of frmLogin)(Sub(f)
                                              ' An unknown name is reported lowercased, as
                                              ' 'nobody'.
                                              f.txtUsername.Text = "Nobody"
                                              f.btnOK.PerformClick()
                                              ' The padded name with a wrong password yields the
                                              ' password message, not an unknown-user one, so the
                                              ' name is matched despite the surrounding spaces.
                                              f.txtUsername.Text = " Tester "
                                              f.txtPassword.Text = "wrong"
                                              f.btnOK.PerformClick()
                                              f.txtUsername.Text = "sleeper"
                                              f.txtPassword.Text = "pw"
                                              f.btnOK.PerformClick()
                                              ' After three refusals the login dialog is still up;
                                              ' the Cancel click is what closes it.
                                              Assert.True(f.Visible)
                                              f.btnCancel.PerformClick()
                                          End Sub)
                   app.Click(CommandName)
                   Assert.Equal({"Unknown user 'nobody'.", "The password is incorrect.", "The user 'sleeper' is disabled."}, Ui.Messages)
                   ' With the login cancelled, no table is loaded and the viewer window stays
                   ' hidden.
                   Assert.Equal(0, Session.Contents.tvCodeItems.Nodes(0).Nodes.Count)
                   Assert.False(ViewerWindow.Visible)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub StartOpensTheCheckedTablesNotHiddenFromTheUserWithTheirItems()
        Session.Reset()
        Db.NewTable("Alpha", True)
        ' Beta is unchecked, and Gamma, though checked, is listed in CodeLink for the test user,
        ' so Alpha is expected to be the only table opened.
        Db.NewTable("Beta", False)
        Db.NewTable("Gamma", True)
        ' INSERT IGNORE makes MySQL skip, rather than fail on, a row that would duplicate a unique
        ' key.
        Db.Exec("INSERT IGNORE INTO CodeLink (TableName, Username) VALUES ('Gamma', ?)", User)
        Dim parent As Integer = Db.AddItem("Alpha", 0, "Parent", bChild:=False)
        Dim child As Integer = Db.AddItem("Alpha", parent, "Child", password:="pw")
        Dim gone As Integer = Db.AddItem("Alpha", 0, "Gone")
        ' Gone is marked deleted and must not appear, leaving Alpha with one top-level node,
        ' Parent.
        Db.Exec("UPDATE ItemsAlpha SET bDelete = 1 WHERE ID = ?", gone)
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim tables As TreeNodeCollection = Session.Contents.tvCodeItems.Nodes(0).Nodes
                   Assert.Equal(1, tables.Count)
                   ' The table node's Tag is 0, the same parent ID the top-level items were added
                   ' with.
                   Assert.Equal(0, CInt(tables(0).Tag))
                   Assert.Equal("Parent", tables(0).Nodes(0).Text)
                   Assert.Equal("Child", tables(0).Nodes(0).Nodes(0).Text)
                   Assert.Equal(1, tables(0).Nodes.Count)
                   Dim page As ChildPage = CType(collTabPages("Alpha"), ChildPage)
                   Assert.Same(page, Session.Contents._CodeLibViewer.tbRoot.TabPages(0))
                   ' Only Child was added with a password, so it alone is listed in the page's
                   ' arrNodePass.
                   Assert.Equal({child}, page.arrNodePass.ToArray)
                   Dim row As ListViewItem = page.lvRoot.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Child")
                   ' In the table's list, Child's row gives its parent's name in the second column
                   ' and a date in the third.
                   Assert.Equal("Parent", row.SubItems(1).Text)
                   Assert.True(IsDate(row.SubItems(2).Text))
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub AFailedTableQueryIsShownOnceAndTheTreeStaysEmpty()
        Session.Reset()
        Db.NewTable("Alpha", True)
        ' With CodeLink renamed away, the start-up query on it fails.
        Db.Exec("RENAME TABLE CodeLink TO CodeLinkAway")
        Try
            Ui.Run(Sub()
                       Dim app As Host.HostApplication = Session.Start()
                       ' Single also requires that the failure is reported exactly once.
                       Assert.Contains("CodeLink", Ui.Messages.Single)
                       Assert.Equal(0, Session.Contents.tvCodeItems.Nodes(0).Nodes.Count)
                       app.Shutdown()
                   End Sub)
        Finally
            ' Runs even when an assertion fails, so the tests that follow still find CodeLink.
            Db.Exec("RENAME TABLE CodeLinkAway TO CodeLink")
        End Try
    End Sub

    <Fact>
    Public Sub OpenListsTheOtherTablesAndOpensThePickedOnesOnce()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Db.NewTable("Beta", False)
        Db.NewTable("Gamma", False)
        ' Gamma is listed in CodeLink for the test user, so the Open dialog must leave it out
        ' while listing Beta.
        Db.Exec("INSERT IGNORE INTO CodeLink (TableName, Username) VALUES ('Gamma', ?)", User)
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Ui.Answer(Of frmOpen)(Sub(f)
                                             Dim names As List(Of String) = f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList
                                             Assert.Contains("Beta", names)
                                             Assert.DoesNotContain("Gamma", names)
                                             For Each i As ListViewItem In f.ListView1.Items
                                                 ' Alpha is already open from the start; the checks
                                                 ' below require it once in the tree and once among
                                                 ' the tabs, whatever is picked here.
                                                 i.Selected = (i.Text = "Alpha" OrElse i.Text = "Beta")
                                             Next
                                             f.ListView1.FocusedItem = f.ListView1.SelectedItems(0)
                                             f.btnOK.PerformClick()
                                         End Sub)
                   Ui.ClickToolBar(Session.Contents, Session.Contents.tbbOpen)
                   Dim tables As List(Of String) = Session.Contents.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList
                   Assert.Equal({"Alpha", "Beta"}, tables)
                   Assert.Equal(2, Session.Contents._CodeLibViewer.tbRoot.TabCount)
                   ' Opening Beta marks it checked and records an open time in CodeTable.
                   Assert.Equal(1, CInt(Db.Exec("SELECT bCheck FROM CodeTable WHERE TableName = 'Beta'")))
                   Assert.NotNull(Db.Exec("SELECT LastOpenTime FROM CodeTable WHERE TableName = 'Beta'"))
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub CloseCloseAllAndConnectCloseTablesAsTheySay()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Db.NewTable("Beta", True)
        Db.NewTable("Gamma", True)
        Dim item As Integer = Db.AddItem("Beta", 0, "Shown", notes:="Beta notes")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim ctl As Global.CodeLibMySQLVS.CodeLibMySQLVS = Session.Contents
                   ' The table of the item shown is the current one, and closing it clears the viewer.
                   ctl.tvCodeItems.SelectedNode = Session.Node("Beta", item)
                   Ui.Pump()
                   Assert.Equal("Beta notes", ctl._CodeLibViewer.rtbNotes.Text)
                   ' The name is read before closing, because after the close curTabPage refers to
                   ' another table.
                   Dim closed As String = curTabPage.Text
                   ctl.miClose.PerformClick()
                   Assert.Equal("", ctl._CodeLibViewer.rtbNotes.Text)
                   ' Closing unchecks the table in CodeTable, removes its tree node and drops its
                   ' entry from collTabPages.
                   Assert.Equal(0, CInt(Db.Exec("SELECT bCheck FROM CodeTable WHERE TableName = ?", closed)))
                   Assert.Equal(2, ctl.tvCodeItems.Nodes(0).Nodes.Count)
                   Assert.False(collTabPages.Contains(closed))
                   Assert.NotEqual(closed, curTabPage.Text)

                   ' Connect: switching profile keeps the tables for the next start and reopens them.
                   Ui.Answer(Of frmConnMgr)(Sub(m)
                                                m.ListView1.Items(0).Selected = True
                                                m.btnOpen.PerformClick()
                                            End Sub)
                   Session.AnswerLogin()
                   Ui.ClickToolBar(ctl, ctl.tbbConnect)
                   ' Reconnecting with the same profile reopens only the two tables still checked;
                   ' the one closed above stays closed.
                   Assert.Equal(2, ctl.tvCodeItems.Nodes(0).Nodes.Count)
                   Assert.Equal(2, ctl._CodeLibViewer.tbRoot.TabCount)

                   ' Close All empties the tree and collTabPages and leaves no table checked in
                   ' CodeTable.
                   ctl.miCloseAll.PerformClick()
                   Assert.Equal(0, ctl.tvCodeItems.Nodes(0).Nodes.Count)
                   Assert.Equal(0, collTabPages.Count)
                   Assert.Equal(0, CInt(Db.Exec("SELECT COUNT(*) FROM CodeTable WHERE bCheck = 1")))
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub SavedStateSelectsTheLastItemAgain()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Db.NewTable("Beta", True)
        Dim id As Integer = Db.AddItem("Beta", 0, "Saved")
        ' The saved state names the item's ID and its table Beta, written before start so that
        ' start-up reads them and selects that node.
        SaveSetting(AppName, "Settings", "SaveState", "True")
        SaveSetting(AppName, "Settings", "StateID_MySQL", CStr(id))
        SaveSetting(AppName, "Settings", "StateDB_MySQL", "Beta")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Assert.Equal("Saved", Session.Contents.tvCodeItems.SelectedNode.Text)
                   app.Shutdown()
               End Sub)
    End Sub

End Class
