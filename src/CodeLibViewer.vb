' Backs a COM-visible Windows Forms control that lists code-library files, shows notes and code
' for the chosen entry, and lets the user view, export or insert that code into the host
' development environment's editor. A file entry is either a path on disk, recognised by a colon
' after its first character, or a record in a database table. Database records are read through
' the ODBC connection, command and reader shared in gVariables. Viewing and exporting both go
' through ExportFile, which copies disk files or calls ExtractFile to stream a stored blob into a
' folder, while DeleteFile removes missing entries from both the table and the list. A
' double-click or Enter on lvChildParent is passed out as the lvDoubleClick event, and Ctrl+F in
' the notes or code pane opens a single find window.
Imports EnvDTE
Imports System.IO
Imports System.Runtime.InteropServices
<ProgId("CodeLibMySQLVS.CodeLibViewer"), Guid("A287BFE0-8EC9-424c-B08D-3186252222EE"), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class CodeLibViewer

    ' Set up 'Events' for the control
    Public Event lvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' The same comparer serves for the control's whole life; a column click only changes its
    ''' SortColumn and then re-sorts.
    ''' </summary>
    Private lvFileItemSorter As ListViewItemComparer
    Private lvFilePrevSortColumn As Integer
    ''' <summary>
    ''' The single find window shared by the notes and code panes; any open one is closed before a
    ''' new one is made.
    ''' </summary>
    Private frmFind As frmFind

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        lvFileItemSorter = New ListViewItemComparer
        ' Set after InitializeComponent because lvFile exists only once the designer code has
        ' built it.
        Me.lvFile.ListViewItemSorter = lvFileItemSorter
        ' The keys typed in the code pane arrive at its text area, not at the control.
        AddHandler tacCode.ActiveTextAreaControl.TextArea.KeyDown, AddressOf tacCode_KeyDown
    End Sub

    ''' <summary>
    ''' When reached from the Enter key handler, e is Nothing.
    ''' </summary>
    Private Sub lvDoubleClick_InvokeEvent(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvChildParent.DoubleClick
        RaiseEvent lvDoubleClick(sender, e)
    End Sub

    Private Sub miExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miExport.Click
        Dim selCount As Integer
        selCount = lvFile.SelectedItems.Count
        Select Case selCount
            Case 0
                Exit Sub

            Case Else
                ' The starting folder comes from the saved LastExtractPath setting, or the user's
                ' Documents folder when none is stored; nothing here writes the setting back.
                FolderBrowserDialog1.SelectedPath = GetSetting(gVariables.AppName, "Settings", "LastExtractPath", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))
                If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
                    ExportFile(FolderBrowserDialog1.SelectedPath, lvFile)
                End If
        End Select
    End Sub

    Private Sub miView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miView.Click
        If lvFile.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        Dim fInfo As System.IO.FileInfo
        Dim dirInfo As System.IO.DirectoryInfo
        Dim result As DialogResult

        ' lvFile must hold focus because its FocusedItem, not its selection, is used for a disk
        ' entry.
        If Not lvFile.Focused Then
            Exit Sub
        End If
        gVariables.fileLVI = lvFile.FocusedItem
        ' A colon after the first character marks a path on disk, e.g. C:\a.txt where IndexOf
        ' gives 1; other entries are database records keyed by the ID in Tag.
        If gVariables.fileLVI.SubItems(0).Text.IndexOf(":"c) > 0 Then
            fInfo = New System.IO.FileInfo(gVariables.fileLVI.SubItems(0).Text)
            dirInfo = New System.IO.DirectoryInfo(gVariables.fileLVI.SubItems(0).Text)
            ' Checking for a folder as well lets folder entries open too.
            If fInfo.Exists OrElse dirInfo.Exists Then
                Try
                    ' Opens the path with the shell's associated program; if that throws, Notepad
                    ' is given the path instead.
                    System.Diagnostics.Process.Start(gVariables.fileLVI.SubItems(0).Text)
                Catch ex As Exception
                    System.Diagnostics.Process.Start("notepad.exe", gVariables.fileLVI.SubItems(0).Text)
                End Try
            Else
                result = MessageBox.Show(gVariables.fileLVI.SubItems(0).Text & " is missing." & ControlChars.CrLf & " Do you want to remove it from the file list?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If result = DialogResult.Yes Then
                    ' Builds DELETE FROM `Files<strMDB>` WHERE ID=<Tag> from five parts; the
                    ' Integer in slot 3 becomes its string form on assignment.
                    Dim sql_query(4) As String
                    sql_query(0) = "DELETE FROM `Files"
                    sql_query(1) = gVariables.strMDB
                    sql_query(2) = "` WHERE ID="
                    sql_query(3) = CInt(gVariables.fileLVI.Tag)
                    sql_query(4) = ""
                    gVariables.OdbcComm = New Odbc.OdbcCommand(String.Concat(sql_query), gVariables.OdbcConn)
                    gVariables.OdbcComm.ExecuteNonQuery()
                    gVariables.OdbcComm.Dispose()
                    ' The row is deleted before the list item, and fileLVI is cleared so no
                    ' reference to the removed item remains.
                    gVariables.fileLVI.Remove()
                    gVariables.fileLVI = Nothing
                End If
            End If
            ' Disk entries end here; only database entries go on to extraction.
            Exit Sub
        End If

        Dim ZipTempPath As String
        ' CreateTempDirectory empties this folder each time, so files extracted by an earlier view
        ' are gone.
        ZipTempPath = CreateTempDirectory("ZipTemp")

        Dim alFilenames As System.Collections.ArrayList
        ' Unlike the disk branch above, this extracts every selected item, not only the focused
        ' one.
        alFilenames = ExportFile(ZipTempPath, lvFile)

        Dim i As Integer
        For i = 0 To alFilenames.Count - 1
            ' A file whose record no longer exists was not extracted, so there is nothing to open.
            If alFilenames.Item(i) Is Nothing Then Continue For
            Try
                System.Diagnostics.Process.Start(alFilenames.Item(i).ToString)
            Catch ex As Exception
                System.Diagnostics.Process.Start("notepad.exe", alFilenames.Item(i).ToString)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Exports each selected item of lv into Path (given without a trailing separator) and returns
    ''' the paths of extracted database files in order; disk copies add nothing to the list.
    ''' TableName defaults to Files plus strMDB, the table DeleteFile uses.
    ''' </summary>
    Private Function ExportFile(ByVal Path As String, ByRef lv As ListView, Optional ByVal TableName As String = "") As System.Collections.ArrayList
        Dim fullpath As String
        Dim alFilenames As New System.Collections.ArrayList
        If TableName = "" Then TableName = "Files" & gVariables.strMDB
        Dim lastIndex As Integer
        Dim localFile As FileInfo
        Dim result As DialogResult
        lastIndex = lv.SelectedItems.Count - 1
        Dim i As Integer
        For i = 0 To lastIndex
            ' The For bound is fixed when the loop starts, so this stops it once deletions shrink
            ' the selection; e.g. with 3 selected and the first removed, lastIndex drops to 1, and
            ' the pass at i=2 exits here.
            If i > lastIndex Then Exit For
            ' Yes by default, so the copy or extraction goes ahead unless a prompt below answers
            ' otherwise.
            result = DialogResult.Yes
            If lv.SelectedItems(i).Text.IndexOf(":"c) > 0 Then
                localFile = New FileInfo(lv.SelectedItems(i).Text)
                If localFile.Exists Then
                    ' fullpath is set only here and used by the copy further down in the same
                    ' pass.
                    fullpath = Path & System.IO.Path.DirectorySeparatorChar & System.IO.Path.GetFileName(lv.SelectedItems(i).Text)
                    localFile = New FileInfo(fullpath)
                    If localFile.Exists Then
                        result = MessageBox.Show(fullpath & " already exists." & ControlChars.CrLf & " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    End If
                Else
                    result = MessageBox.Show(lv.SelectedItems(i).Text & " is missing." & ControlChars.CrLf & " Do you want to remove it from the file list?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If result = DialogResult.Yes Then
                        ' DeleteFile indexes lvFile's selection, which matches lv because both
                        ' callers pass lvFile; stepping i back makes the next pass read the item
                        ' that moved into slot i.
                        DeleteFile(i)
                        i = i - 1
                        lastIndex = lastIndex - 1
                    End If
                    ' Whether or not the entry was removed, a missing file is neither copied nor
                    ' extracted.
                    result = DialogResult.No
                End If
            Else
                ' A database entry is written under its list text as the file name.
                localFile = New FileInfo(Path & System.IO.Path.DirectorySeparatorChar & lv.SelectedItems(i).Text)
                If localFile.Exists Then
                    result = MessageBox.Show(lv.SelectedItems(i).Text & " already exists." & ControlChars.CrLf & " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
            End If
            If result = DialogResult.Yes Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                If lv.SelectedItems(i).Text.IndexOf(":"c) > 0 Then
                    Try
                        ' Overwrite is allowed because the user has already agreed to replace any
                        ' existing file.
                        System.IO.File.Copy(lv.SelectedItems.Item(i).Text, fullpath, True)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End Try
                Else
                    ' ExtractFile stores its new reader in the shared gVariables.OdbcReader, so
                    ' any reader left there is closed first.
                    If Not gVariables.OdbcReader Is Nothing Then
                        gVariables.OdbcReader.Close()
                    End If
                    alFilenames.Add(ExtractFile(Path & System.IO.Path.DirectorySeparatorChar & lv.SelectedItems(i).Text, CInt(lv.SelectedItems(i).Tag), TableName))
                End If
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End If
        Next
        System.GC.Collect()
        Return alFilenames
    End Function

    ''' <summary>
    ''' Streams the File column of record recID in TableName into the file Source and returns
    ''' Source; returns an empty string on error and Nothing when no row matches.
    ''' </summary>
    Private Function ExtractFile(ByVal Source As String, ByVal recID As Integer, ByVal TableName As String) As String
        Dim sql_query(4) As String
        sql_query(0) = "SELECT `File` FROM `"
        sql_query(1) = TableName
        sql_query(2) = "` WHERE ID="
        sql_query(3) = recID
        sql_query(4) = ""
        gVariables.OdbcComm = New Odbc.OdbcCommand(String.Concat(sql_query), gVariables.OdbcConn)
        Dim BigByteArray() As Byte
        ' Chunk size of 1,000,000 bytes; the one buffer is reused for every chunk.
        Dim nBytes As Integer = 1000000
        Dim nStartPos As Long = 0
        Dim retval As Long
        Dim bw As System.IO.BinaryWriter
        Dim fs As System.IO.FileStream
        Try
            ' SequentialAccess lets the blob be read in chunks instead of loaded whole, but
            ' offsets must only increase, as the loop below keeps them.
            gVariables.OdbcReader = gVariables.OdbcComm.ExecuteReader(CommandBehavior.SequentialAccess)
            If gVariables.OdbcReader.Read Then
                ReDim BigByteArray(nBytes - 1)
                nStartPos = 0
                fs = New System.IO.FileStream(Source, FileMode.Create, FileAccess.Write)

                bw = New System.IO.BinaryWriter(fs)
                retval = gVariables.OdbcReader.GetBytes(0, nStartPos, BigByteArray, 0, nBytes)
                ' A full chunk means more may follow; e.g. a 2,500,000-byte blob reads 1,000,000,
                ' 1,000,000 and then 500,000, ending the loop; exactly 2,000,000 ends on a read of
                ' 0, which writes nothing.
                Do While retval = nBytes
                    bw.Write(BigByteArray)
                    bw.Flush()
                    nStartPos = nStartPos + nBytes
                    retval = gVariables.OdbcReader.GetBytes(0, nStartPos, BigByteArray, 0, nBytes)
                Loop

                ' Only the valid bytes of the last chunk are written; the rest of the buffer still
                ' holds the previous chunk.
                bw.Write(BigByteArray, 0, CInt(retval))
                bw.Flush()
                bw.Close()
                fs.Close()
                ExtractFile = Source
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
            ' On any failure the error is shown, the half-written file is let go and an empty
            ' string is returned instead of the path.
            If Not fs Is Nothing Then fs.Close()
            ExtractFile = ""
        End Try
        ' Closed on every path, including no row and an error, so the shared reader is not left
        ' open.
        If Not gVariables.OdbcReader Is Nothing Then
            gVariables.OdbcReader.Close()
        End If
    End Function

    ''' <summary>
    ''' Deletes the record of the SelectedItem-th selected item of lvFile from the
    ''' Files&lt;strMDB&gt; table, then removes that item; the index counts within the selection and
    ''' defaults to the first.
    ''' </summary>
    Private Sub DeleteFile(Optional ByVal SelectedItem As Integer = 0)
        ' Cleared because the item it refers to may be the one removed below.
        gVariables.fileLVI = Nothing
        Dim sql_query(4) As String
        sql_query(0) = "DELETE FROM `Files"
        sql_query(1) = gVariables.strMDB
        sql_query(2) = "` WHERE ID="
        sql_query(3) = CInt(lvFile.SelectedItems.Item(SelectedItem).Tag)
        sql_query(4) = ""
        gVariables.OdbcComm = New Odbc.OdbcCommand(String.Concat(sql_query), gVariables.OdbcConn)
        gVariables.OdbcComm.ExecuteNonQuery()
        gVariables.OdbcComm.Dispose()
        ' Later selected items shift down one index, which ExportFile's loop relies on.
        lvFile.SelectedItems.Item(SelectedItem).Remove()
    End Sub

    ''' <summary>
    ''' Returns the system temp path plus strSubFolder after deleting any existing folder of that
    ''' name with its contents and creating it again; errors there are ignored and the path is still
    ''' returned. When the folder exists it also becomes the process current directory.
    ''' </summary>
    Public Shared Function CreateTempDirectory(Optional ByVal strSubFolder As String = "ZipTemp") As String
        Dim strTempPath As String = IO.Path.GetTempPath
        Dim strTempSubFolder As String = strTempPath & strSubFolder
        Try
            If IO.Directory.Exists(strTempSubFolder) Then
                IO.Directory.Delete(strTempSubFolder, True)
            End If
            IO.Directory.CreateDirectory(strTempSubFolder)
        Catch ex As Exception
        Finally
            If IO.Directory.Exists(strTempSubFolder) Then
                IO.Directory.SetCurrentDirectory(strTempSubFolder)
            End If
        End Try
        Return strTempSubFolder
    End Function

    Private Sub lvChildParent_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvChildParent.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Only acts while the list itself has focus.
            If CType(sender, ListView).Focused Then
                lvDoubleClick_InvokeEvent(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub miNotesCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNotesCopy.Click
        rtbNotes.Copy()
    End Sub

    Private Sub miNotesSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miNotesSelectAll.Click
        rtbNotes.SelectAll()
    End Sub

    Private Sub miCodeCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCodeCopy.Click
        Dim cht As ICSharpCode.TextEditor.TextAreaClipboardHandler
        Try
            ' A handler is built on the active text area each time, so it acts on the current
            ' selection there.
            cht = New ICSharpCode.TextEditor.TextAreaClipboardHandler(tacCode.ActiveTextAreaControl.TextArea)
            cht.Copy(sender, e)
        Catch ex As System.ArgumentOutOfRangeException
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub miCodeSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCodeSelectAll.Click
        Dim cht As ICSharpCode.TextEditor.TextAreaClipboardHandler
        Try
            cht = New ICSharpCode.TextEditor.TextAreaClipboardHandler(tacCode.ActiveTextAreaControl.TextArea)
            cht.SelectAll(sender, e)
        Catch ex As System.ArgumentOutOfRangeException
            MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a project item's TextDocument. If reading it throws, the item is opened in the view
    ''' given by that GUID with Visible set from bVisible, and the read is tried again; a second
    ''' failure propagates to the caller.
    ''' </summary>
    Public Function getTextDoc(ByVal pItem As ProjectItem, ByVal bVisible As Boolean) As TextDocument
        Dim tDoc As TextDocument = Nothing
        Try
            tDoc = CType(pItem.Document.Object("TextDocument"), TextDocument)
        Catch ex As System.Exception
            pItem.Open("{7651A701-06E5-11D1-8EBD-00A0C90F26EA}").Visible = bVisible
            tDoc = CType(pItem.Document.Object("TextDocument"), TextDocument)
        End Try
        Return tDoc
    End Function

    Private Sub miInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miInsert.Click
        ' Trimmed so code made only of whitespace counts as empty.
        Dim codeLength As Integer = tacCode.Text.Trim.Length

        Dim tDoc As TextDocument
        If ((codeLength > 0) AndAlso Not gVariables.applicationObject.ActiveDocument Is Nothing) Then
            tDoc = getTextDoc(gVariables.applicationObject.ActiveDocument.ProjectItem, False)
        Else
            Exit Sub
        End If

        If Not tDoc Is Nothing Then
            Dim etePoint As EditPoint = Nothing
            Try
                ' Inserts at the active point of the document's selection; if that point cannot be
                ' made, nothing is inserted.
                etePoint = tDoc.CreateEditPoint(tDoc.Selection.ActivePoint)
            Catch ex As Exception
                etePoint = Nothing
            End Try
            If Not etePoint Is Nothing Then
                etePoint.Insert(tacCode.Text.Trim)
            End If
        End If
    End Sub

    Private Sub cmCode_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmCode.Popup
        With cmCode.MenuItems
            Dim codeLength As Integer = tacCode.Text.Trim.Length
            ' Same condition as miInsert_Click, so the first menu item is enabled only when an
            ' insert would do something.
            CType(.Item(0), MenuItem).Enabled = ((codeLength > 0) AndAlso Not gVariables.applicationObject.ActiveDocument Is Nothing)
        End With

    End Sub

    Private Sub lvFile_ColumnClick(ByVal sender As Object, ByVal e As _
          System.Windows.Forms.ColumnClickEventArgs) Handles lvFile.ColumnClick

        Cursor = Cursors.WaitCursor

        ' Set the ListViewItemComparer to sort on the picked column.
        With lvFileItemSorter
            ' The comparer is shared with lvFile, so changing its column changes how the following
            ' Sort orders items.
            .SortColumn = e.Column
        End With

        ' Perform the sort with these new sort options.
        lvFile.Sort()
        ' Save new last column clicked.
        lvFilePrevSortColumn = e.Column

        Cursor = Cursors.Default
    End Sub

    Private Sub rtbNotes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rtbNotes.KeyDown
        If (e.Control) Then
            If e.KeyCode = Keys.F Then
                rtbNotes.Focus()
                If Not frmFind Is Nothing Then
                    frmFind.Close()
                End If
                ' Binds the find window to the notes box with mode Notes and the read-only flag
                ' set.
                Me.frmFind = New frmFind(rtbNotes)
                frmFind.Mode = "Notes"
                frmFind.bReadOnly = True
                frmFind.Show()
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wired to the code pane's text area in New rather than by a Handles clause; Ctrl+F opens a
    ''' find window in mode Code on the code editor.
    ''' </summary>
    Private Sub tacCode_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.F
                    tacCode.Focus()
                    If Not frmFind Is Nothing Then
                        frmFind.Close()
                    End If
                    Me.frmFind = New frmFind(tacCode)
                    frmFind.Mode = "Code"
                    frmFind.bReadOnly = True
                    frmFind.Show()
            End Select
        End If
    End Sub
End Class
