' Showing the selected item, password-protected nodes, searching, and the viewer's actions.
Public Class ViewerTests

    ''' <summary>
    ''' Reads the viewer through the contents control that the running add-in keeps in gVariables,
    ''' so it only works inside Ui.Run after Session.Start has opened the host.
    ''' </summary>
    Private Shared ReadOnly Property Viewer() As CodeLibViewer
        Get
            Return Session.Contents._CodeLibViewer
        End Get
    End Property

    ''' <summary>
    ''' Setting SelectedNode alone only queues the tree's selection events. Pumping lets them run,
    ''' along with any dialog they open that Ui's timer answers, before the caller checks the viewer
    ''' or the tree.
    ''' </summary>
    Private Shared Sub SelectNode(ByVal node As TreeNode)
        Session.Contents.tvCodeItems.SelectedNode = node
        Ui.Pump()
    End Sub

    <Fact>
    Public Sub SelectingAnItemShowsItsNotesCodeFilesDependenciesAndChildren()
        ' Reset clears the tables opened at start. NewTable with True then makes Alpha the only
        ' table the host opens, so it is the table the tree and the tab pages show.
        Session.Reset()
        Db.NewTable("Alpha", True)
        ' Parent is added with bChild False and Child under it. Other is a second top-level item
        ' that only serves as the dependency target.
        Dim parent As Integer = Db.AddItem("Alpha", 0, "Parent", bChild:=False, notes:="The notes", code:="Dim a = 1")
        Dim child As Integer = Db.AddItem("Alpha", parent, "Child")
        Dim other As Integer = Db.AddItem("Alpha", 0, "Other")
        ' One file row has stored bytes and a FileSize of 1234. The other has no File value, a
        ' path after a linked: prefix and a size of 0. The assertions below expect the stored row
        ' to show its formatted size and the linked row to show a blank size and image 17.
        Db.Exec("INSERT INTO FilesAlpha (ItemID, FileName, Modified, DateAdded, FileSize, File) VALUES (?, 'stored.txt', NOW(), NOW(), 1234, 'hello')", parent)
        Db.Exec("INSERT INTO FilesAlpha (ItemID, FileName, Modified, DateAdded, FileSize) VALUES (?, '/tmp/linked:file.txt', NOW(), NOW(), 0)", parent)
        ' A LinksAlpha row from Parent to Other is what puts Other on Parent's dependencies list.
        Db.Exec("INSERT INTO LinksAlpha (ItemID, LinkID) VALUES (?, ?)", parent, other)
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   SelectNode(Session.Node("Alpha", parent))
                   ' Selecting an item shows the content tabs and hides the root tabs. Selecting a
                   ' table or the tree's first node does the reverse, as checked below.
                   Assert.True(ViewerWindow.Visible)
                   Assert.True(Viewer.tbContent.Visible)
                   Assert.False(Viewer.tbRoot.Visible)
                   Assert.Equal("The notes", Viewer.rtbNotes.Text)
                   Assert.Equal("Dim a = 1", Viewer.tacCode.Text)
                   ' The rows are sorted by text so the checks do not depend on the order the
                   ' viewer adds them in.
                   Dim files As List(Of ListViewItem) = Viewer.lvFile.Items.Cast(Of ListViewItem).OrderBy(Function(i) i.Text).ToList
                   Assert.Equal({"/tmp/linked:file.txt", "stored.txt"}, files.Select(Function(i) i.Text))
                   Assert.Equal("", files(0).SubItems(3).Text)
                   Assert.Equal(17, files(0).ImageIndex)
                   ' FormatNumber(1234, 0) uses the current culture's grouping, so the expected
                   ' text follows the machine's settings rather than a fixed string.
                   Assert.Equal(FormatNumber(1234, 0), files(1).SubItems(3).Text)
                   ' Both lists keep the row's item ID in Tag. Navigation from these lists relies
                   ' on that ID, as the double-click test below shows.
                   Assert.Equal("Other", Viewer.lvDependencies.Items(0).Text)
                   Assert.Equal(other, CInt(Viewer.lvDependencies.Items(0).Tag))
                   Assert.Equal("Child", Viewer.lvChildParent.Items(0).Text)
                   Assert.Equal(child, CInt(Viewer.lvChildParent.Items(0).Tag))

                   ' A top-level item's tree parent is its table's node. Selecting it shows the
                   ' root tabs with that table's page selected.
                   SelectNode(Session.Node("Alpha", parent).Parent)
                   Assert.True(Viewer.tbRoot.Visible)
                   Assert.False(Viewer.tbContent.Visible)
                   Assert.Equal("Alpha", CType(Viewer.tbRoot.SelectedTab, ChildPage).Text)
                   SelectNode(Session.Contents.tvCodeItems.Nodes(0))
                   Assert.True(Viewer.tbRoot.Visible)

                   ' An item added with bChild False shows 2 when expanded and 3 when collapsed.
                   ' One added with bChild True shows 5 after Expand.
                   Dim node As TreeNode = Session.Node("Alpha", parent)
                   node.Expand()
                   Assert.Equal(2, node.ImageIndex)
                   node.Collapse()
                   Assert.Equal(3, node.ImageIndex)
                   Session.Node("Alpha", child).Expand()
                   Assert.Equal(5, Session.Node("Alpha", child).ImageIndex)
                   ' Shutting down here makes Run's Finally skip its own Shutdown, because
                   ' IsShutDown is then true.
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub APasswordNodeOpensOnlyWithItsPasswordAndIsThenNotAskedAgain()
        Session.Reset()
        Db.NewTable("Alpha", True)
        ' AddItem stores the password encrypted with AppKey, as the add-in expects to read it.
        Dim locked As Integer = Db.AddItem("Alpha", 0, "Locked", notes:="secret notes", password:="pw")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   ' Answers are matched in queue order against the top modal form's type name.
                   ' The first selection gets a wrong password and the OK of its error box. The
                   ' second selection is cancelled. The third gets the right password.
                   Ui.Answer(Of frmPassword)(Sub(f)
                                                 Assert.Equal("Node 'Locked' is password protected.", f.lblMsg.Text)
                                                 f.tbNew.Text = "wrong"
                                                 f.btnOK.PerformClick()
                                             End Sub)
                   ' This OK answers the incorrect-password message box that follows the wrong
                   ' entry.
                   Ui.AnswerMessage("OK")
                   ' AnswerMessage with a type name clicks the Cancel button on the password
                   ' dialog itself. This refusal is not expected to show any message box.
                   Ui.AnswerMessage("Cancel", "frmPassword")
                   Ui.Answer(Of frmPassword)(Sub(f)
                                                 f.tbNew.Text = "pw"
                                                 f.btnOK.PerformClick()
                                             End Sub)
                   SelectNode(Session.Node("Alpha", locked))
                   ' A refused password leaves a different node selected, not the locked one.
                   Assert.NotSame(Session.Node("Alpha", locked), Session.Contents.tvCodeItems.SelectedNode)
                   SelectNode(Session.Node("Alpha", locked))
                   Assert.NotSame(Session.Node("Alpha", locked), Session.Contents.tvCodeItems.SelectedNode)
                   SelectNode(Session.Node("Alpha", locked))
                   Assert.Same(Session.Node("Alpha", locked), Session.Contents.tvCodeItems.SelectedNode)
                   Assert.Equal("secret notes", Viewer.rtbNotes.Text)
                   ' Moving away and back must open the node without a dialog. An unexpected
                   ' frmPassword would be closed after about 50 ticks and logged as "unanswered
                   ' frmPassword", which the Messages check below would catch.
                   SelectNode(Session.Contents.tvCodeItems.Nodes(0))
                   SelectNode(Session.Node("Alpha", locked))
                   Assert.Same(Session.Node("Alpha", locked), Session.Contents.tvCodeItems.SelectedNode)
                   ' Only the wrong entry produced a message box. The cancel and the later
                   ' reselection added nothing to Messages.
                   Assert.Equal({"'Locked' Password is incorrect."}, Ui.Messages)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchFindsTheWordLiterallyInEveryOpenTableAndDoubleClickGoesToIt()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Db.NewTable("Beta", True)
        ' Rate 50abx would only match if % and _ acted as LIKE wildcards. The expected count of 3
        ' therefore requires a literal match on the description, the code and the notes.
        Db.AddItem("Alpha", 0, "Rate 50%_x")
        Db.AddItem("Alpha", 0, "Rate 50abx")
        Dim inCode As Integer = Db.AddItem("Beta", 0, "Plain", code:="' 50%_x in the code")
        Db.AddItem("Beta", 0, "Notes only", notes:="50%_x")
        ' Dates across a new year, so that their text and their time sort apart.
        Db.Exec("UPDATE ItemsAlpha SET DateAdded = '2025-11-30'")
        ' ItemsAlpha is dated 2025-11-30, Plain 2026-02-01 and Notes only 2026-10-05. Sorting by
        ' date must therefore give Rate 50%_x, Plain, Notes only.
        Db.Exec("UPDATE ItemsBeta SET DateAdded = IF(Description = 'Plain', '2026-02-01', '2026-10-05')")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim ctl As Global.CodeLibMySQLVS.CodeLibMySQLVS = Session.Contents
                   Dim results As ListView = ctl._CodeLibSearch.lvSearch
                   ' A search word made only of blanks does nothing: the results window stays
                   ' hidden and the history combo gets no entry.
                   ctl.cbSearch.Text = "  "
                   Ui.ClickToolBar(ctl, ctl.tbbSearch)
                   Assert.False(SearchWindow.Visible)
                   Assert.Empty(ctl.cbSearch.Items)

                   ctl.cbSearch.Text = "50%_x"
                   ' Searching the same word twice still gives 3 results, not 6, and a single
                   ' history entry. The results are replaced and duplicate words are not added
                   ' again.
                   Ui.ClickToolBar(ctl, ctl.tbbSearch)
                   Ui.ClickToolBar(ctl, ctl.tbbSearch)
                   Assert.True(SearchWindow.Visible)
                   Assert.Equal(3, results.Items.Count)
                   Assert.Equal("CodeLib Search Results for 50%_x - 3 found", SearchWindow.Caption)
                   Assert.Equal(1, ctl.cbSearch.Items.Count)
                   Dim hit As ListViewItem = results.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Plain")
                   Assert.Equal("Beta", hit.SubItems(1).Text)
                   ' The second subitem holds the table name and the third holds a date that
                   ' IsDate can parse. Column 2 is the one the click below sorts.
                   Assert.True(IsDate(hit.SubItems(2).Text))
                   Ui.Raise(results, "OnColumnClick", New ColumnClickEventArgs(2))
                   Assert.Equal({"Rate 50%_x", "Plain", "Notes only"}, results.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))

                   ' The list is focused and pumped first so that FocusedItem takes effect. Enter
                   ' then acts on the focused, selected row, selects its tree node and makes Beta
                   ' the current table in strMDB.
                   results.Focus()
                   Ui.Pump()
                   hit.Selected = True
                   results.FocusedItem = hit
                   Ui.Raise(results, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                   Assert.Same(Session.Node("Beta", inCode), ctl.tvCodeItems.SelectedNode)
                   Assert.Equal("Beta", strMDB)

                   ' The caption keeps its first 50 characters, then adds "..." and drops the
                   ' count. "CodeLib Search Results for " is 27 characters, so 23 characters of
                   ' the word remain, ending in "to c".
                   ctl.cbSearch.Text = "a word long enough to cut the caption"
                   Ui.ClickToolBar(ctl, ctl.tbbSearch)
                   Assert.Equal("CodeLib Search Results for a word long enough to c...", SearchWindow.Caption)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ChildNodesAndTablePageRowsSelectTheirNode()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim parent As Integer = Db.AddItem("Alpha", 0, "Parent", bChild:=False)
        Dim child As Integer = Db.AddItem("Alpha", parent, "Child")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   SelectNode(Session.Node("Alpha", parent))
                   Viewer.tbContent.SelectedTab = Viewer.tpChildParent
                   Ui.Pump()
                   Viewer.lvChildParent.Items(0).Selected = True
                   ' A double-click on a child row selects that child's tree node, which is found
                   ' by the ID in the row's Tag.
                   Ui.Raise(Viewer.lvChildParent, "OnDoubleClick", EventArgs.Empty)
                   Assert.Same(Session.Node("Alpha", child), Session.Contents.tvCodeItems.SelectedNode)

                   ' A click on a row of the table's page, in the order Mono raises it: MouseDown
                   ' comes before the row is selected, Click after.
                   Dim page As ChildPage = CType(collTabPages("Alpha"), ChildPage)
                   ' The same one-click, left-button arguments serve MouseDown, MouseUp and Click.
                   ' No row is selected at MouseDown, so the tree can only follow the row if the
                   ' selection is read at Click.
                   Dim press As New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)
                   Ui.Raise(page.lvRoot, "OnMouseDown", press)
                   page.lvRoot.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Parent").Selected = True
                   Ui.Raise(page.lvRoot, "OnMouseUp", press)
                   Ui.Raise(page.lvRoot, "OnClick", press)
                   Assert.Same(Session.Node("Alpha", parent), Session.Contents.tvCodeItems.SelectedNode)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ColumnClicksSortByTextOrDateAndASecondClickReverses()
        Session.Reset()
        Db.NewTable("Alpha", True)
        ' The rows are inserted directly with only a description and a date: b on 2026-02-01, a on
        ' 2026-11-30, c on 2026-10-05.
        Db.Exec("INSERT INTO ItemsAlpha (Description, DateAdded) VALUES ('b', '2026-02-01'), ('a', '2026-11-30'), ('c', '2026-10-05')")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   Dim lv As ListView = CType(collTabPages("Alpha"), ChildPage).lvRoot
                   Dim order As Func(Of String) = Function() String.Join("", lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                   ' The first click on column 0 sorts ascending (abc) and a second click on it
                   ' reverses (cba). A click on date column 2 sorts ascending by date, giving b,
                   ' c, a, regardless of the previous direction.
                   Ui.Raise(lv, "OnColumnClick", New ColumnClickEventArgs(0))
                   Assert.Equal("abc", order())
                   Ui.Raise(lv, "OnColumnClick", New ColumnClickEventArgs(0))
                   Assert.Equal("cba", order())
                   Ui.Raise(lv, "OnColumnClick", New ColumnClickEventArgs(2))
                   Assert.Equal("bca", order())
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportWritesStoredFilesCopiesLinkedOnesAndOffersToDropMissingOnes()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim item As Integer = Db.AddItem("Alpha", 0, "With files")
        Dim target As String = IO.Path.Combine(IO.Path.GetTempPath, "codelib-export")
        ' The target folder is rebuilt holding an old stored.txt, so the export has to overwrite
        ' it with the stored "hello". linked:here.txt exists and linked:gone.txt is removed, so
        ' one linked file is present and one is missing.
        If IO.Directory.Exists(target) Then IO.Directory.Delete(target, True)
        IO.Directory.CreateDirectory(target)
        IO.File.WriteAllText(IO.Path.Combine(target, "stored.txt"), "old")
        IO.File.WriteAllText("/tmp/linked:here.txt", "linked")
        If IO.File.Exists("/tmp/linked:gone.txt") Then IO.File.Delete("/tmp/linked:gone.txt")
        Db.Exec("INSERT INTO FilesAlpha (ItemID, FileName, FileSize, File) VALUES (?, 'stored.txt', 5, 'hello')", item)
        Db.Exec("INSERT INTO FilesAlpha (ItemID, FileName, FileSize) VALUES (?, '/tmp/linked:here.txt', 0), (?, '/tmp/linked:gone.txt', 0)", item, item)
        ' LastExtractPath points the export at target. The DialogForm answered with OK below
        ' therefore exports there.
        SaveSetting(AppName, "Settings", "LastExtractPath", target)
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   SelectNode(Session.Node("Alpha", item))
                   Viewer.tbContent.SelectedTab = Viewer.tpFiles
                   Ui.Pump()
                   For Each i As ListViewItem In Viewer.lvFile.Items
                       i.Selected = True
                   Next
                   Ui.AnswerMessage("OK", "DialogForm")
                   ' Run fails on answers left in the queue, so at least two message boxes must
                   ' follow the folder dialog for both Yes answers to be used.
                   For n As Integer = 1 To 2
                       Ui.AnswerMessage("Yes")
                   Next
                   Viewer.miExport.PerformClick()
                   Assert.Equal("hello", IO.File.ReadAllText(IO.Path.Combine(target, "stored.txt")))
                   ' A linked file is copied under the file-name part of its path.
                   ' "/tmp/linked:here.txt" arrives as linked:here.txt.
                   Assert.Equal("linked", IO.File.ReadAllText(IO.Path.Combine(target, "linked:here.txt")))
                   Assert.Equal(2, Viewer.lvFile.Items.Count)
                   ' Agreeing to drop the missing file deletes its FilesAlpha row and removes it
                   ' from the list, leaving 2 of the 3 rows.
                   Assert.Equal(0, CInt(Db.Exec("SELECT COUNT(*) FROM FilesAlpha WHERE FileName = '/tmp/linked:gone.txt'")))
                   Assert.Contains(Ui.Messages, Function(m) m.StartsWith("/tmp/linked:gone.txt is missing."))
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub ViewExtractsAStoredFileToZipTemp()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim item As Integer = Db.AddItem("Alpha", 0, "With a file")
        Db.Exec("INSERT INTO FilesAlpha (ItemID, FileName, FileSize, File) VALUES (?, 'view.txt', 4, 'view')", item)
        ' A notepad.exe first on PATH that writes down the file it is given and ends.
        Dim bin As String = IO.Path.Combine(IO.Path.GetTempPath, "codelib-notepad")
        ' The script writes to a .part file and renames it. The polling loop below therefore sees
        ' the file only once it is complete.
        Dim handedOn As String = IO.Path.Combine(bin, "file")
        If IO.Directory.Exists(bin) Then IO.Directory.Delete(bin, True)
        IO.Directory.CreateDirectory(bin)
        IO.File.WriteAllText(IO.Path.Combine(bin, "notepad.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & handedOn & ".part"" && mv """ & handedOn & ".part"" """ & handedOn & """" & vbLf)
        ' Without execute permission the script could not be started as notepad.exe.
        Process.Start("chmod", "+x " & IO.Path.Combine(bin, "notepad.exe")).WaitForExit()
        ' Prepending bin puts this notepad.exe ahead of any other on PATH. The change lasts for
        ' the rest of the process, and tests run one at a time.
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   SelectNode(Session.Node("Alpha", item))
                   Viewer.tbContent.SelectedTab = Viewer.tpFiles
                   Viewer.lvFile.Focus()
                   Ui.Pump()
                   Viewer.lvFile.Items(0).Selected = True
                   Viewer.lvFile.FocusedItem = Viewer.lvFile.Items(0)
                   Viewer.miView.PerformClick()
                   ' View extracts the stored bytes to ZipTemp under the temp folder, keeping the
                   ' file's name.
                   Dim extracted As String = IO.Path.Combine(IO.Path.GetTempPath, "ZipTemp", "view.txt")
                   Assert.Equal("view", IO.File.ReadAllText(extracted))
                   ' No program here opens a text file, so View hands it to notepad.exe.
                   For n As Integer = 1 To 100
                       ' The script runs as its own process, so the test polls for up to 100 × 50
                       ' ms, that is 5 seconds.
                       If IO.File.Exists(handedOn) Then Exit For
                       Threading.Thread.Sleep(50)
                   Next
                   ' echo adds a newline, which Trim removes before comparing with the extracted
                   ' path.
                   Assert.Equal(extracted, IO.File.ReadAllText(handedOn).Trim)
                   ' A file whose record is gone is not extracted, and nothing is opened.
                   IO.File.Delete(handedOn)
                   Db.Exec("DELETE FROM FilesAlpha")
                   Viewer.miView.PerformClick()
                   Assert.False(IO.File.Exists(handedOn))
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub NotesAndCodeCopySelectAllAndCtrlFOpensAReadOnlyFind()
        Session.Reset()
        Db.NewTable("Alpha", True)
        Dim item As Integer = Db.AddItem("Alpha", 0, "Texts", notes:="one two one", code:="Dim one = 1")
        Ui.Run(Sub()
                   Dim app As Host.HostApplication = Session.Start()
                   SelectNode(Session.Node("Alpha", item))
                   ' Select All and Copy work on the notes box and on the code editor alike. The
                   ' editor's selection is read through its SelectionManager.
                   Viewer.miNotesSelectAll.PerformClick()
                   Assert.Equal("one two one", Viewer.rtbNotes.SelectedText)
                   Viewer.miNotesCopy.PerformClick()
                   Assert.Equal("one two one", Clipboard.GetText)
                   Viewer.miCodeSelectAll.PerformClick()
                   Assert.Equal("Dim one = 1", Viewer.tacCode.ActiveTextAreaControl.SelectionManager.SelectedText)
                   Viewer.miCodeCopy.PerformClick()
                   Assert.Equal("Dim one = 1", Clipboard.GetText)

                   ' Raise walks up the base types until it finds OnKeyDown, because the method is
                   ' protected and declared on a base class of the text area.
                   Ui.Raise(Viewer.tacCode.ActiveTextAreaControl.TextArea, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F))
                   ' Ctrl+F in the code opens one frmFind, captioned "Find", with Panel3 hidden
                   ' and the current selection, here all of the code, as its search text.
                   Dim find As frmFind = Application.OpenForms.OfType(Of frmFind).Single
                   Assert.Equal("Find", find.Text)
                   Assert.False(find.Panel3.Visible)
                   Assert.Equal("Dim one = 1", find.txtFind.Text)
                   ' A second Ctrl+F, this time in the notes, disposes the open finder and opens a
                   ' new one for the notes. At most one frmFind is open at a time.
                   Ui.Raise(Viewer.rtbNotes, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.F))
                   Assert.True(find.IsDisposed)
                   Assert.Equal("one two one", Application.OpenForms.OfType(Of frmFind).Single.txtFind.Text)
                   app.Shutdown()
               End Sub)
    End Sub

    <Fact>
    Public Sub FindNextMatchesCaseAndWholeWordsAndWrapsInTheNotes()
        Ui.Run(Sub()
                   ' The text is "Cat concat cat", and a case-insensitive "cat" occurs at 0, 7 and
                   ' 11.
                   Dim rtb As New RichTextBox With {.Text = "Cat concat cat"}
                   Dim find As New frmFind(rtb) With {.Mode = "Notes"}
                   find.Show()
                   find.txtFind.Text = "cat"
                   find.btnFind.PerformClick()
                   ' The first Find Next lands on 7 and the next on 11, then it wraps to 0.
                   Assert.Equal(7, rtb.SelectionStart)
                   find.btnFind.PerformClick()
                   Assert.Equal(11, rtb.SelectionStart)
                   find.btnFind.PerformClick()
                   Assert.Equal(0, rtb.SelectionStart)
                   find.chkMatchCase.Checked = True
                   find.chkMatchWord.Checked = True
                   ' With both boxes checked only the lowercase "cat" at 11 qualifies, because
                   ' "Cat" differs in case and "concat" is not a whole word. Repeated finds
                   ' therefore stay at 11.
                   find.btnFind.PerformClick()
                   Assert.Equal(11, rtb.SelectionStart)
                   find.btnFind.PerformClick()
                   Assert.Equal(11, rtb.SelectionStart)
                   find.txtReplace.Text = "dog"
                   ' Replace changes the match at 11, the one Find selected.
                   find.btnReplace.PerformClick()
                   Assert.Equal("Cat concat dog", rtb.Text)
                   find.chkMatchWord.Checked = False
                   ' Replace All, with Match Case still on but whole words off, turns the
                   ' lowercase "cat" inside "concat" into "condog" and leaves "Cat" alone.
                   find.btnReplaceAll.PerformClick()
                   Assert.Equal("Cat condog dog", rtb.Text)
                   find.btnClose.PerformClick()
                   Assert.True(find.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub FindAndReplaceWorkInTheCodePane()
        Ui.Run(Sub()
                   ' In "Dim Total = total + Subtotal", "total" occurs at 4 and 12, and at 23
                   ' inside Subtotal.
                   Dim editor As New ICSharpCode.TextEditor.TextEditorControl With {.Text = "Dim Total = total + Subtotal"}
                   Dim find As New frmFind(editor) With {.Mode = "Code"}
                   find.Show()
                   find.txtFind.Text = "total"
                   ' Each Find Next goes on from the last match and wraps to the first.
                   For Each start As Integer In New Integer() {4, 12, 23, 4}
                       find.btnFind.PerformClick()
                       Assert.Equal(start, editor.ActiveTextAreaControl.TextArea.SelectionStart)
                   Next
                   Assert.Equal("Total", editor.ActiveTextAreaControl.SelectionManager.SelectedText)
                   find.chkMatchWord.Checked = True
                   ' Whole words skip 23, so from 4 the finder goes to 12 and wraps back to 4.
                   For Each start As Integer In New Integer() {12, 4}
                       find.btnFind.PerformClick()
                       Assert.Equal(start, editor.ActiveTextAreaControl.TextArea.SelectionStart)
                   Next
                   ' Replace replaces the match that Find selected.
                   find.txtReplace.Text = "sum"
                   find.btnReplace.PerformClick()
                   Assert.Equal("Dim sum = total + Subtotal", editor.Text)
                   find.chkMatchCase.Checked = True
                   ' Match Case and Match Whole Word are both on, and "Sub" only appears inside
                   ' Subtotal. The not-found message box is then the only one shown.
                   find.txtFind.Text = "Sub"
                   find.btnFind.PerformClick()
                   Assert.Equal("The specified text was not found.", Ui.Messages.Single)
                   ' After the wrap, a first match inside a word gives way to a later whole word.
                   find.chkMatchCase.Checked = False
                   ' In "Subtotal = total" the embedded "total" is at 3 and the whole word at 11.
                   editor.Text = "Subtotal = total"
                   find.txtFind.Text = "total"
                   For n As Integer = 1 To 2
                       find.btnFind.PerformClick()
                       Assert.Equal(11, editor.ActiveTextAreaControl.TextArea.SelectionStart)
                   Next
                   ' Replace All keeps to Match Case and Match Whole Word too.
                   find.txtFind.Text = "TOTAL"
                   ' Match Case is off, so "TOTAL" matches. With whole words on, only the
                   ' standalone total at 11 is replaced.
                   find.btnReplaceAll.PerformClick()
                   Assert.Equal("Subtotal = sum", editor.Text)
                   find.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub PasswordSetUpRefusesEntriesThatDifferAndCheckModeClosesWithOK()
        Ui.Run(Sub()
                   ' ShowDialog below blocks until the queued answer, run from the timer on the
                   ' message loop, closes the form.
                   Dim setUp As New frmPassword(frmPassword.Mode.SetupPass)
                   Ui.Answer(Of frmPassword)(Sub(f)
                                                 f.tbNew.Text = "one"
                                                 f.tbConfirm.Text = "two"
                                                 f.btnOK.PerformClick()
                                                 ' Entries that differ show the confirmation message
                                                 ' and clear both boxes.
                                                 Assert.Equal("", f.tbNew.Text & f.tbConfirm.Text)
                                                 ' " same" and "same " differ only by spaces at their
                                                 ' ends and are still accepted with OK.
                                                 f.tbNew.Text = " same"
                                                 f.tbConfirm.Text = "same "
                                                 f.btnOK.PerformClick()
                                             End Sub)
                   Assert.Equal(DialogResult.OK, setUp.ShowDialog())
                   ' ShowDialog does not dispose the form, so each dialog is disposed here.
                   setUp.Dispose()
                   Assert.StartsWith("The password was not correctly confirmed.", Ui.Messages.Single)
                   Dim check As New frmPassword(frmPassword.Mode.CheckPass)
                   ' In CheckPass mode OK closes the form with DialogResult.OK even when the field
                   ' is empty.
                   Ui.Answer(Of frmPassword)(Sub(f) f.btnOK.PerformClick())
                   Assert.Equal(DialogResult.OK, check.ShowDialog())
                   check.Dispose()
               End Sub)
    End Sub

End Class
