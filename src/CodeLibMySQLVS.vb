' Keeps a tree of code items stored in MySQL tables, reached through ODBC, inside Visual Studio
' tool windows. InitControls hosts the viewer and search controls, builds the connection string
' from the selected profile, and then runs InitToolBar, InitTreeView and LoadTables in that order.
' Each open table becomes a ChildPage, held in collTabPages under its name, and a branch under the
' tree's root. curTabPage and strMDB name the current table and must stay in step, which Open,
' Close, ShowSelectedItem and tbRoot_SelectedIndexChanged all maintain. Selecting a node loads its
' notes, code, files and dependencies into the viewer, and a search lists matches from every open
' table; all database work shares the OdbcConn, OdbcComm and OdbcReader fields.
Imports EnvDTE
Imports VSUserControlHostLib
Imports System.Data.Odbc
Imports System.Text
Imports System.IO
Imports System.Resources
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams

''' <summary>
''' The fixed GUID and ProgID give COM callers a stable identity for the class, and AutoDual exposes
''' its public members through a generated dual interface.
''' </summary>
<Guid("15C23011-A407-4fab-8EDE-25B509CD0F68"), ProgId("CodeLibMySQLVS.CodeLibMySQLVS"), ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class CodeLibMySQLVS

    ''' <summary>
    ''' Set in InitControls from the control hosted in the search tool window. WithEvents lets the
    ''' Handles clause below receive its lvDoubleClick event, and the field stays Nothing if hosting
    ''' fails.
    ''' </summary>
    Friend WithEvents _CodeLibSearch As CodeLibSearch
    ''' <summary>
    ''' Set in InitControls from the control hosted in the viewer tool window. Every viewer field
    ''' this class fills or clears is reached through it.
    ''' </summary>
    Friend WithEvents _CodeLibViewer As CodeLibViewer

    ''' <summary>
    ''' Set by LoadTables to the node selected after any saved state is restored.
    ''' </summary>
    Private tnParent As TreeNode
    Private tnNew As TreeNode
    ''' <summary>
    ''' ID and table of the item last loaded by ShowSelectedItem. The value -1 means none, and a
    ''' match lets a reselect skip the database reads.
    ''' </summary>
    Private PrevNodeTag As Integer = -1
    Private PrevNodeDB As String = ""
    ''' <summary>
    ''' Scratch text for the SQL built by LoadTables and SearchDatabase.
    ''' </summary>
    Private sqlStr As String
    ''' <summary>
    ''' Last tab index handled by tbRoot_SelectedIndexChanged. Resetting it to -1 makes the next
    ''' call re-read the current page even when the index is unchanged.
    ''' </summary>
    Private tbRootSelectedIndex As Integer = -1

    ''' <summary>
    ''' One shared ResourceManager over the embedded ToolBarImages resource, read by ToBitmap for
    ''' the toolbar icons.
    ''' </summary>
    Private Shared rmToolBarItems As New ResourceManager("CodeLibMySQLVS.ToolBarImages", System.Reflection.Assembly.GetExecutingAssembly())

    ''' <summary>
    ''' Places the search combo box two pixels right of the search button and adds it to the
    ''' toolbar's own controls, so it sits inside the toolbar.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.cbSearch.Left = Me.tbbSearch.Rectangle.Left + Me.tbbSearch.Rectangle.Width + 2
        ' The combo box must be a toolbar child for the Left offset computed above to be relative
        ' to the toolbar.
        Me.ToolBar1.Controls.Add(Me.cbSearch)

    End Sub

    ''' <summary>
    ''' Runs once at start. A failed hosting step is swallowed and leaves its control field Nothing,
    ''' and a cancelled profile dialog returns before the toolbar, tree and tables are set up.
    ''' </summary>
    Public Sub InitControls()

        'add viewer usercontrol to viewer toolwindow
        Dim ucViewer As VSUserControlHostLib.IVSUserControlHostCtl
        Dim ctlViewer As Object
        Try
            ctlViewer = Nothing
            ' CreateToolWindow hands back the host control through ctlViewer, which then loads
            ' CodeLibViewer from this assembly's own file. The window is visible only while this
            ' happens and is hidden again afterwards.
            ViewerWindow = applicationObject.Windows.CreateToolWindow(addInInstance, "VSUserControlHost.VSUserControlHostCtl", ViewerCaption, "{A287BFE0-8EC9-424c-B08D-3186252222EE}", ctlViewer)
            ViewerWindow.Visible = True
            ucViewer = CType(ctlViewer, VSUserControlHostLib.IVSUserControlHostCtl)
            ctlViewer = ucViewer.HostUserControl(System.Reflection.Assembly.GetExecutingAssembly().Location, "CodeLibMySQLVS.CodeLibViewer")
            Me._CodeLibViewer = CType(ctlViewer, CodeLibViewer)
            ViewerWindow.Visible = False
        Catch ex As Exception
        End Try
        'add search usercontrol to search toolwindow
        Dim ucSearch As VSUserControlHostLib.IVSUserControlHostCtl
        Dim ctlSearch As Object
        Try
            ctlSearch = Nothing
            ' Same steps as the viewer window, this time for the search list control.
            SearchWindow = applicationObject.Windows.CreateToolWindow(addInInstance, "VSUserControlHost.VSUserControlHostCtl", SearchCaption, "{3037FB7D-84B4-49fb-AC62-23480C58D36D}", ctlSearch)
            SearchWindow.Visible = True
            ucSearch = CType(ctlSearch, VSUserControlHostLib.IVSUserControlHostCtl)
            ctlSearch = ucSearch.HostUserControl(System.Reflection.Assembly.GetExecutingAssembly().Location, "CodeLibMySQLVS.CodeLibSearch")
            Me._CodeLibSearch = CType(ctlSearch, CodeLibSearch)
            SearchWindow.Visible = False
        Catch ex As Exception
        End Try
        'set up tabpage list
        collTabPages = New Collection
        'load xml file
        objDOC.Load(xmlPath)

        With objDOC
            'set the root node
            objNode = .DocumentElement
            'set the one with selected = '1'
            objNodeList = objNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@selected='1']")
            'check to see how many there are of these
            'there should be only one selected
            If objNodeList.Count <= 0 Then
                'show profile manager only at first run
                Dim f As New frmConnMgr
                ' Cancelling the profile manager closes the tool windows and leaves before
                ' anything else is set up.
                If f.ShowDialog = DialogResult.Cancel Then
                    ViewerWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    SearchWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    ContentsWindow.Close(vsSaveChanges.vsSaveChangesNo)
                    Exit Sub
                End If
                ' The dialog supplies the whole connection string itself.
                strProvider = f.connString
                f.Dispose()
            Else
                ' Fixed driver, database and option parts, followed by the server, user and
                ' password of the selected profile.
                strProvider = "DRIVER={MySQL ODBC 3.51 Driver};DATABASE=CodeLib;"
                strProvider &= "OPTION=" & 2091 & ";"
                'add the rest of the credentials
                strProvider &= "SERVER=" & objNodeList(0)("ServerName").InnerText & ";"
                strProvider &= "UID=" & objNodeList(0)("UserName").InnerText & ";"
                ' The stored password is decrypted with AppKey before it goes into the
                ' connection string.
                strProvider &= "PASSWORD=" & DecryptString(objNodeList(0)("Password").InnerText, AppKey) & ";"
                ' ProfileName shows in the tree root's caption, which InitTreeView sets.
                ProfileName = objNodeList(0).Attributes("name").InnerText
            End If
        End With

        ' Order matters here. InitToolBar wires the viewer's events and editor, InitTreeView
        ' clears the search list, and LoadTables connects and reopens the saved tables.
        InitToolBar()
        InitTreeView()
        LoadTables()
    End Sub

    ''' <summary>
    ''' Fetches a bitmap by name from the embedded toolbar resources; GetObject gives Nothing for an
    ''' unknown name.
    ''' </summary>
    Public Shared Function ToBitmap(ByVal ResourceName As String) As Bitmap

        'Pass the file containing the embedded bitmap.

        Return DirectCast(rmToolBarItems.GetObject(ResourceName), System.Drawing.Bitmap)

    End Function

    ''' <summary>
    ''' Wires the viewer tab control's events, loads the toolbar icons, and collects the names of
    ''' the syntax modes found in the modes folder beside the settings file.
    ''' </summary>
    Private Sub InitToolBar()
        AddHandler _CodeLibViewer.tbRoot.SelectedIndexChanged, AddressOf tbRoot_SelectedIndexChanged
        AddHandler _CodeLibViewer.tbRoot.DoubleClick, AddressOf tbRoot_DoubleClick
        'connect tbb
        tbbConnect.ImageIndex = imageList2.Images.AddStrip(ToBitmap("DBconnect"))
        tbbOpen.ImageIndex = imageList2.Images.AddStrip(ToBitmap("OpenFile"))
        tbbClose.ImageIndex = imageList2.Images.AddStrip(ToBitmap("CloseFile"))
        tbbSearch.ImageIndex = imageList2.Images.AddStrip(ToBitmap("Find"))
        Dim SyntaxProvider As New ICSharpCode.TextEditor.Document.FileSyntaxModeProvider(Path.GetDirectoryName(xmlPath) & "\modes")
        ' The array is sized to the mode count, so with no modes the ReDim to -1 leaves it empty.
        ReDim _Syntax(SyntaxProvider.SyntaxModes.Count - 1)
        Dim i As Integer = 0
        For Each sm As ICSharpCode.TextEditor.Document.SyntaxMode In SyntaxProvider.SyntaxModes
            _Syntax(i) = sm.Name
            i += 1
        Next
        ' The viewer's code editor takes the stored editor options.
        SetTextEditorProperties(_CodeLibViewer.tacCode)
    End Sub

    ''' <summary>
    ''' Applies the editor options stored under AppName's Settings section, using the given defaults
    ''' when a key is absent, then calls OptionsChanged so the control picks them up. The method is
    ''' Shared, so any TextEditorControl can be set up the same way.
    ''' </summary>
    Friend Shared Sub SetTextEditorProperties(ByVal EditorWindow As ICSharpCode.TextEditor.TextEditorControl)
        With EditorWindow.TextEditorProperties
            ' Each stored value must read as a Boolean, such as "True" or "False", or CBool
            ' throws.
            .AllowCaretBeyondEOL = CBool(GetSetting(AppName, "Settings", "AllowCaretBeyondEOL", "True"))
            .AutoInsertCurlyBracket = CBool(GetSetting(AppName, "Settings", "AutoInsertCurlyBracket", "True"))
            .ConvertTabsToSpaces = CBool(GetSetting(AppName, "Settings", "ConvertTabsToSpaces", "False"))
            .EnableFolding = CBool(GetSetting(AppName, "Settings", "Folding", "True"))
            ' StringToFont parses the stored font text and keeps only its name and size.
            .Font = StringToFont(GetSetting(AppName, "Settings", "TextFont", "[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]"))
            .HideMouseCursor = CBool(GetSetting(AppName, "Settings", "HideMouseCursor", "True"))
            ' The stored number is cast straight to IndentStyle, so the default 2 selects the enum
            ' member with that value.
            .IndentStyle = CType(CInt(GetSetting(AppName, "Settings", "IndentStyle", "2")), ICSharpCode.TextEditor.Document.IndentStyle)
            .ShowEOLMarker = CBool(GetSetting(AppName, "Settings", "EOL", "False"))
            .ShowHorizontalRuler = CBool(GetSetting(AppName, "Settings", "HorizontalRuler", "False"))
            .ShowInvalidLines = CBool(GetSetting(AppName, "Settings", "InvalidLine", "False"))
            .ShowLineNumbers = CBool(GetSetting(AppName, "Settings", "LineNumber", "True"))
            .ShowMatchingBracket = CBool(GetSetting(AppName, "Settings", "ShowMatchingBracket", "True"))
            .ShowSpaces = CBool(GetSetting(AppName, "Settings", "Space", "False"))
            .ShowTabs = CBool(GetSetting(AppName, "Settings", "Tab", "False"))
            .ShowVerticalRuler = CBool(GetSetting(AppName, "Settings", "ColumnRuler", "False"))
            .TabIndent = CInt(GetSetting(AppName, "Settings", "TabIndent", "4"))
            .UseAntiAliasedFont = CBool(GetSetting(AppName, "Settings", "AntiAlias", "False"))
            .VerticalRulerRow = CInt(GetSetting(AppName, "Settings", "ColumnRulerRow", "80"))
        End With
        ' AllowDrop lives on the text area rather than in TextEditorProperties, so it is set apart
        ' from the others.
        EditorWindow.ActiveTextAreaControl.TextArea.AllowDrop = CBool(GetSetting(AppName, "Settings", "AllowDrop", "True"))
        EditorWindow.OptionsChanged()
    End Sub

    ''' <summary>
    ''' Reads a font from text shaped like the default in SetTextEditorProperties. Splitting on ','
    ''' and '=' puts the name at index 1 and the size at index 3. For "[Font: Name=Courier New,
    ''' Size=10, ...]" the parts are "[Font: Name", "Courier New", " Size", "10", which gives
    ''' Courier New at size 10. CInt rounds a fractional size to a whole number.
    ''' </summary>
    Public Shared Function StringToFont(ByVal sFont As String) As Font
        Dim arrFont() As String = sFont.Split(New Char() {","c, "="c})
        Dim sName As String = arrFont(1)
        Dim dSize As Single = CInt(arrFont(3))
        Return New Font(sName, dSize)
    End Function

    ''' <summary>
    ''' Resets the tree to a single root node captioned with the profile name and clears the page
    ''' and search lists. The root has no Tag, which is how the handlers below tell it apart, and
    ''' with no selection ShowSelectedItem clears the viewer.
    ''' </summary>
    Private Sub InitTreeView()
        With tvCodeItems.Nodes
            .Clear()
            Dim tnArr(0) As TreeNode
            tnArr(0) = New TreeNode("Code Library (" & ProfileName & ")", 14, 14)
            .AddRange(tnArr)
        End With
        If curTabPage Is Nothing = False Then
            If Not curTabPage.lvRoot Is Nothing Then
                curTabPage.lvRoot.Items.Clear()
                curTabPage.lvRoot.Invalidate()
            End If
        End If
        _CodeLibSearch.lvSearch.Items.Clear()
        _CodeLibSearch.lvSearch.Invalidate()
        ' No table is current after a reset.
        strMDB = ""
        ShowSelectedItem()
    End Sub

    ''' <summary>
    ''' Selects the content tab given by TabPageTag, or the one saved as TabPage when none is given.
    ''' </summary>
    Private Sub CheckSavedState(Optional ByVal TabPageTag As String = "")
        'when the user wants to save the state
        'with this tag they can open where they left off
        If TabPageTag = "" Then
            TabPageTag = GetSetting(AppName, "Settings", "TabPage", "0")
        End If
        ' Val turns text that is not a number into 0, so the first tab is chosen in that case.
        _CodeLibViewer.tbContent.SelectedIndex = CInt(Val(TabPageTag))
    End Sub

    ''' <summary>
    ''' Base64-decodes the text, inflates it with SharpZipLib, and returns the bytes read as ASCII.
    ''' Reads go in chunks of up to 100001 bytes, since the VB bound is inclusive, until Read
    ''' returns 0. Bytes above 127 do not survive ASCII decoding.
    ''' </summary>
    Public Shared Function Decompress(ByVal s As String) As String
        Dim input() As Byte = Convert.FromBase64String(s)
        Dim ifs As InflaterInputStream = New InflaterInputStream(New MemoryStream(input))
        Dim data As New StringBuilder
        Dim outputBuffer(100000) As Byte
        Dim totalLength As Integer = 0
        Dim count As Integer
        Do While True
            count = ifs.Read(outputBuffer, 0, outputBuffer.Length)
            If count <= 0 Then Exit Do
            totalLength += count
            data.Append(System.Text.Encoding.ASCII.GetString(outputBuffer, 0, count))
        Loop
        Decompress = data.ToString()
    End Function

    ''' <summary>
    ''' Empties every viewer field that an item fills and drops fileLVI, so a newly selected item
    ''' starts from blank.
    ''' </summary>
    Private Sub ClearControls()
        _CodeLibViewer.rtbNotes.Clear()
        _CodeLibViewer.tacCode.Text = ""
        _CodeLibViewer.lvFile.Items.Clear()
        _CodeLibViewer.lvFile.Invalidate()
        fileLVI = Nothing
        _CodeLibViewer.lvDependencies.Items.Clear()
        _CodeLibViewer.lvDependencies.Invalidate()
        _CodeLibViewer.lvChildParent.Items.Clear()
        _CodeLibViewer.lvChildParent.Invalidate()
    End Sub

    ''' <summary>
    ''' Opens OdbcConn from strProvider and raises three server buffer settings when they are at or
    ''' under set limits. Then it shows the login form. A connection error is only reported, and the
    ''' login form still appears afterwards. Returns False, and closes the tool windows, when login
    ''' is cancelled.
    ''' </summary>
    Private Function ConnectAndLogin() As Boolean
        Dim frm As frmLogin
        Try
            OdbcConn = New OdbcConnection(strProvider)
            OdbcConn.Open()
            Dim bChanged As Boolean = False
            ' check MySQL max_allowed_packet
            OdbcComm = New OdbcCommand("SELECT @@max_allowed_packet", OdbcConn)
            ' For example, a max_allowed_packet of exactly 1048576 passes the <= test and is
            ' raised to 33553408. SET GLOBAL needs a user allowed to change server variables, or
            ' it throws into the catch below.
            If CInt(OdbcComm.ExecuteScalar) <= 1048576 Then
                OdbcComm.Dispose()
                OdbcComm = New OdbcCommand("SET GLOBAL max_allowed_packet=33553408", OdbcConn)
                OdbcComm.ExecuteNonQuery()
                OdbcComm.Dispose()
                bChanged = True
            End If
            OdbcComm.Dispose()

            'set key_buffer_size
            OdbcComm = New OdbcCommand("SELECT @@key_buffer_size", OdbcConn)
            ' Same test-and-raise pattern for key_buffer_size; a value above the limit is left
            ' alone.
            If CInt(OdbcComm.ExecuteScalar) <= 11534336 Then
                OdbcComm.Dispose()
                OdbcComm = New OdbcCommand("SET GLOBAL key_buffer_size=16777216", OdbcConn)
                OdbcComm.ExecuteNonQuery()
                OdbcComm.Dispose()
                bChanged = True
            End If
            OdbcComm.Dispose()

            'set sort_buffer_size
            OdbcComm = New OdbcCommand("SELECT @@sort_buffer_size", OdbcConn)
            ' Same pattern again for sort_buffer_size.
            If CInt(OdbcComm.ExecuteScalar) <= 262136 Then
                OdbcComm.Dispose()
                OdbcComm = New OdbcCommand("SET GLOBAL sort_buffer_size=4194296", OdbcConn)
                OdbcComm.ExecuteNonQuery()
                OdbcComm.Dispose()
                bChanged = True
            End If
            OdbcComm.Dispose()

            'recreate connection to reset buffer settings
            If bChanged Then
                OdbcConn.Close()
                OdbcConn = New OdbcConnection(strProvider)
                OdbcConn.Open()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Shown whether or not the connection opened.
        frm = New frmLogin
        If frm.ShowDialog = DialogResult.Cancel Then
            frm.Dispose()
            Try
                ViewerWindow.Close(vsSaveChanges.vsSaveChangesNo)
                SearchWindow.Close(vsSaveChanges.vsSaveChangesNo)
            Catch ex As Exception
            End Try
            Return False
        Else
            frm.Dispose()
            Me.Refresh()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Connects, then opens every table whose bCheck is set and which has no CodeLink row for
    ''' lUsername. When SaveState is on, it also restores the saved page and node. Nothing happens
    ''' if login is cancelled.
    ''' </summary>
    Private Sub LoadTables()
        Dim prevTabPage As ChildPage
        Dim prevMDB As String
        If ConnectAndLogin() Then
            Dim arrTables As ArrayList
            Dim sTable As String
            Dim sItem As String
            Dim sStateID As String
            Dim sStateDB As String
            sqlStr = "SELECT TableName, bCheck FROM `CodeTable` WHERE NOT EXISTS(SELECT * FROM `CodeLink` WHERE TableName=CodeTable.TableName AND Username=?)"
            OdbcComm = New Odbc.OdbcCommand(sqlStr, OdbcConn)
            ' The ? placeholder is filled positionally by this one parameter.
            OdbcComm.Parameters.AddWithValue("Username", lUsername)
            Try
                OdbcReader = OdbcComm.ExecuteReader(CommandBehavior.Default)
            Catch ex As Exception
                ' There is no reader to read the tables from, so none are opened.
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                OdbcComm.Dispose()
                Exit Sub
            End Try
            ' Names are gathered first and the reader is closed before any Open call, since Open
            ' reuses the shared OdbcComm and OdbcReader fields.
            arrTables = New ArrayList
            While OdbcReader.Read
                sTable = OdbcReader("TableName").ToString
                If CBool(OdbcReader("bCheck")) Then
                    arrTables.Add(sTable)
                End If
            End While
            OdbcReader.Close()
            OdbcComm.Dispose()
            For Each sItem In arrTables
                ' A blank table name can't be opened, so its CodeTable row is deleted instead.
                If sItem.Trim = "" Then
                    OdbcComm = New Odbc.OdbcCommand("DELETE FROM `CodeTable` WHERE TableName = ?", OdbcConn)
                    OdbcComm.Parameters.AddWithValue("TableName", sItem)
                    OdbcComm.ExecuteNonQuery()
                    OdbcComm.Dispose()
                Else
                    ' False leaves bCheck and LastOpenTime untouched, since these tables are
                    ' already marked open.
                    Me.Open(sItem, False)
                End If
            Next
            arrTables = Nothing
            ' SaveState is off by default, and then only the root is expanded.
            If CBool(GetSetting(AppName, "Settings", "SaveState", "False")) Then
                CheckSavedState()
                sStateID = GetSetting(AppName, "Settings", "StateID_MySQL", "0")
                sStateDB = GetSetting(AppName, "Settings", "StateDB_MySQL", "")
                ' "0" and "" are the defaults when no state was saved, so the root is expanded and
                ' selected instead.
                If sStateID = "0" AndAlso sStateDB = "" Then
                    tvCodeItems.Nodes(0).Expand()
                    tvCodeItems.SelectedNode = tvCodeItems.Nodes(0)
                Else
                    Try
                        prevTabPage = curTabPage
                        prevMDB = strMDB
                        ' A saved table that is no longer open, or a node ID not in that page,
                        ' throws here, and the catch puts back the previous page and strMDB.
                        curTabPage = CType(collTabPages(sStateDB), ChildPage)
                        strMDB = curTabPage.Text
                        tvCodeItems.SelectedNode = CType(curTabPage.CurNodeKeys(sStateID), TreeNode)
                    Catch ex As Exception
                        curTabPage = prevTabPage
                        strMDB = prevMDB
                        tvCodeItems.Nodes(0).Expand()
                    End Try
                End If
                tnParent = tvCodeItems.SelectedNode
                prevTabPage = Nothing
            Else
                tvCodeItems.Nodes(0).Expand()
            End If
            ' Forcing the index to -1 makes the handler re-read the current page after the loading
            ' above.
            tbRootSelectedIndex = -1
            tbRoot_SelectedIndexChanged(Me, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the page tabs closes every open page and clears each one's bCheck. Each
    ''' Close makes another page current and updates strMDB, so passing strMDB each time closes the
    ''' pages one by one.
    ''' </summary>
    Private Sub tbRoot_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        For w As Integer = 0 To (collTabPages.Count - 1)
            Me.Close(True, strMDB, False)
        Next
    End Sub

    ''' <summary>
    ''' Keeps curTabPage and strMDB matching the selected page tab. Index -1 means no pages remain,
    ''' so the tree is reset.
    ''' </summary>
    Private Sub tbRoot_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If _CodeLibViewer.tbRoot.SelectedIndex = -1 Then
            InitTreeView()
        Else
            If curTabPage.lvRoot Is Nothing OrElse Not tbRootSelectedIndex = _CodeLibViewer.tbRoot.SelectedIndex Then
                tbRootSelectedIndex = _CodeLibViewer.tbRoot.SelectedIndex
                Try
                    ' The page is looked up by its tab text, and a failed lookup leaves curTabPage
                    ' as it was.
                    curTabPage = CType(collTabPages(_CodeLibViewer.tbRoot.TabPages(tbRootSelectedIndex).Text), ChildPage)
                Catch ex As Exception
                End Try
                strMDB = curTabPage.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a code table as a tree branch and a page. A table already open only has its page
    ''' selected, and False is returned.
    ''' </summary>
    Public Function Open(ByVal sTable As String, ByVal bSetOpen As Boolean) As Boolean
        If collTabPages.Contains(sTable) Then
            _CodeLibViewer.tbRoot.SelectedTab = CType(collTabPages(sTable), ChildPage)
            Return False
        End If
        ' The page's text is its key in collTabPages, and ShowSelectedItem finds it from the table
        ' node's text, so both must equal sTable.
        Dim cTabPage As New ChildPage(Me)
        cTabPage.Text = sTable
        ' curTabPage is set before the page is added, since adding it can raise
        ' tbRoot_SelectedIndexChanged, which reads it.
        curTabPage = cTabPage
        strMDB = sTable
        collTabPages.Add(cTabPage, sTable)
        _CodeLibViewer.tbRoot.TabPages.Add(cTabPage)

        Dim tnTable As New TreeNode(sTable, 0, 0)
        ' BeginNodeTag marks a table node; ShowSelectedItem and the icon handlers test for it.
        tnTable.Tag = BeginNodeTag
        tvCodeItems.Nodes(0).Nodes.Add(tnTable)

        ' Every node is made first, so a child can be hung under a parent read after it.
        Dim arrRows As New ArrayList
        ' Only rows with bDelete = 0 are loaded.
        OdbcComm = New Odbc.OdbcCommand("SELECT `ID`, `ParentID`, `Description`, `bChild`, `DateAdded`, `Password` FROM `Items" & sTable & "` WHERE `bDelete` = 0", OdbcConn)
        Try
            OdbcReader = OdbcComm.ExecuteReader
            While OdbcReader.Read
                Dim rowNode As New TreeNode(OdbcReader("Description").ToString)
                ' Tag is the item ID. CurNodeKeys holds each node under that ID as a string, the
                ' key every lookup in this class uses.
                rowNode.Tag = CInt(OdbcReader("ID"))
                ' bChild rows get the leaf icon pair 5/6 and other rows the closed-branch icon 3,
                ' matching NodeExpandedClosed.
                If CBool(OdbcReader("bChild")) Then
                    rowNode.ImageIndex = 5
                    rowNode.SelectedImageIndex = 6
                Else
                    rowNode.ImageIndex = 3
                    rowNode.SelectedImageIndex = 3
                End If
                cTabPage.CurNodeKeys.Add(rowNode, CStr(rowNode.Tag))
                ' Any stored password puts the ID in arrNodePass, which NodeLoadedHandler checks
                ' before the node can be expanded or selected.
                If OdbcReader("Password").ToString <> "" Then cTabPage.arrNodePass.Add(CInt(rowNode.Tag))
                ' Each row keeps its node, parent ID, child flag and date added for the two passes
                ' below.
                arrRows.Add(New Object() {rowNode, CInt(OdbcReader("ParentID")), CBool(OdbcReader("bChild")), OdbcReader("DateAdded").ToString})
            End While
            OdbcReader.Close()
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        OdbcComm.Dispose()
        ' BeginUpdate holds list redraws until every row has been added.
        cTabPage.lvRoot.BeginUpdate()
        For Each row As Object() In arrRows
            Dim sParent As String = CStr(row(1))
            ' A row hangs under its parent when the parent ID is a loaded item. A BeginNodeTag
            ' parent, or one that was not loaded, puts the row straight under the table node. For
            ' example, rows ID 7 (parent 3) and ID 3 (parent BeginNodeTag) end with 3 under the
            ' table and 7 under 3, whatever the read order.
            If CInt(row(1)) <> BeginNodeTag AndAlso cTabPage.CurNodeKeys.Contains(sParent) Then
                CType(cTabPage.CurNodeKeys(sParent), TreeNode).Nodes.Add(CType(row(0), TreeNode))
            Else
                tnTable.Nodes.Add(CType(row(0), TreeNode))
            End If
        Next
        ' The list is filled only after every node is attached, since FillChildNode reads each
        ' node's Parent text.
        For Each row As Object() In arrRows
            FillChildNode(cTabPage, CType(row(0), TreeNode), CBool(row(2)), CStr(row(3)))
        Next
        cTabPage.lvRoot.EndUpdate()

        ' Only opens asked for by the user set bCheck and the open time; tables reopened at start
        ' pass False.
        If bSetOpen Then
            OdbcComm = New Odbc.OdbcCommand("UPDATE `CodeTable` SET `bCheck` = 1, `LastOpenTime` = ? WHERE `TableName` = ?", OdbcConn)
            OdbcComm.Parameters.AddWithValue("LastOpenTime", Date.Now)
            OdbcComm.Parameters.AddWithValue("TableName", sTable)
            OdbcComm.ExecuteNonQuery()
            OdbcComm.Dispose()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Closes the current page when bCurrent is set or sTable is empty, else the page named
    ''' sTable. bSetClosed clears the table's bCheck, so it is not opened at the next start.
    ''' </summary>
    Public Sub Close(ByVal bSetClosed As Boolean, ByVal sTable As String, ByVal bCurrent As Boolean)
        Dim cTabPage As ChildPage
        If bCurrent OrElse sTable = "" Then
            cTabPage = curTabPage
        Else
            cTabPage = CType(collTabPages(sTable), ChildPage)
        End If
        ' The page is resolved first and its text taken as the name, so an empty sTable still
        ' gives the current page's name.
        sTable = cTabPage.Text
        ' Only the first table node with this name is removed.
        For Each tnTable As TreeNode In tvCodeItems.Nodes(0).Nodes
            If tnTable.Text = sTable Then
                tnTable.Remove()
                Exit For
            End If
        Next
        ' Search results from this table are dropped as well, since their nodes are gone.
        RemoveInvalid(sTable)
        collTabPages.Remove(sTable)
        _CodeLibViewer.tbRoot.TabPages.Remove(cTabPage)
        ' Left False by the connection manager, so those tables stay marked to reopen.
        If bSetClosed Then
            OdbcComm = New Odbc.OdbcCommand("UPDATE `CodeTable` SET `bCheck` = 0 WHERE `TableName` = ?", OdbcConn)
            OdbcComm.Parameters.AddWithValue("TableName", sTable)
            OdbcComm.ExecuteNonQuery()
            OdbcComm.Dispose()
        End If
        ' Another open page becomes current; with none left the tree is reset.
        tbRootSelectedIndex = -1
        tbRoot_SelectedIndexChanged(Me, Nothing)
        ' Mono selects no other node when the selected one is removed, so the viewer is updated here.
        ShowSelectedItem()
    End Sub

    ''' <summary>
    ''' Shows the selected node: the table pages for the root or a table node, else the item's
    ''' notes, code, files, dependencies and child nodes.
    ''' </summary>
    Private Sub ShowSelectedItem()
        Dim tnSelected As TreeNode = tvCodeItems.SelectedNode
        ' Mono keeps a removed node as the selected one, so a node out of the tree counts as none.
        If tnSelected Is Nothing OrElse tnSelected.TreeView Is Nothing Then
            ClearControls()
            PrevNodeTag = -1
            Exit Sub
        End If
        ' Only the root node has no Tag.
        If tnSelected.Tag Is Nothing Then
            ShowPanel("tbRoot")
            Exit Sub
        End If
        ' The root node's text is the profile caption, so the second path part is the table.
        curTabPage = CType(collTabPages(Split(tnSelected.FullPath, "\")(1)), ChildPage)
        strMDB = curTabPage.Text
        Dim nodeID As Integer = CInt(tnSelected.Tag)
        ' A table node shows its page list instead of item content.
        If nodeID = BeginNodeTag Then
            _CodeLibViewer.tbRoot.SelectedTab = curTabPage
            ShowPanel("tbRoot")
            Exit Sub
        End If
        ' Reselecting the item already shown skips the reload. Both the ID and the table must
        ' match, since each table's IDs come from its own Items table.
        If Not (nodeID = PrevNodeTag AndAlso strMDB = PrevNodeDB) Then
            ClearControls()
            PrevNodeTag = nodeID
            PrevNodeDB = strMDB
            Try
                ' Notes and code come from the item's row; if no row is found, the cleared fields
                ' stay empty.
                OdbcComm = New Odbc.OdbcCommand("SELECT `NotesText`, `Code` FROM `Items" & strMDB & "` WHERE `ID` = ?", OdbcConn)
                OdbcComm.Parameters.AddWithValue("ID", nodeID)
                OdbcReader = OdbcComm.ExecuteReader
                If OdbcReader.Read Then
                    _CodeLibViewer.rtbNotes.Text = OdbcReader("NotesText").ToString
                    _CodeLibViewer.tacCode.Text = OdbcReader("Code").ToString
                End If
                OdbcReader.Close()
                OdbcComm.Dispose()

                ' Each file row attached to the item adds one line to the file list through
                ' AddToFLV.
                OdbcComm = New Odbc.OdbcCommand("SELECT `ID`, `FileName`, `Modified`, `DateAdded`, `FileSize` FROM `Files" & strMDB & "` WHERE `ItemID` = ?", OdbcConn)
                OdbcComm.Parameters.AddWithValue("ItemID", nodeID)
                OdbcReader = OdbcComm.ExecuteReader
                While OdbcReader.Read
                    AddToFLV(OdbcReader("FileName").ToString, CInt(OdbcReader("ID")), OdbcReader("Modified").ToString, OdbcReader("DateAdded").ToString, CLng(OdbcReader("FileSize")))
                End While
                OdbcReader.Close()
                OdbcComm.Dispose()

                ' Dependencies are the items this one links to in its table's Links table. They
                ' are shown by description, with their IDs as tags.
                OdbcComm = New Odbc.OdbcCommand("SELECT b.`ID`, b.`Description` FROM `Links" & strMDB & "` a INNER JOIN `Items" & strMDB & "` b ON b.`ID` = a.`LinkID` WHERE a.`ItemID` = ?", OdbcConn)
                OdbcComm.Parameters.AddWithValue("ItemID", nodeID)
                OdbcReader = OdbcComm.ExecuteReader
                While OdbcReader.Read
                    _CodeLibViewer.lvDependencies.Items.Add(OdbcReader("Description").ToString).Tag = CInt(OdbcReader("ID"))
                End While
                OdbcReader.Close()
                OdbcComm.Dispose()
            Catch ex As Exception
                MessageBox.Show(Me, ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' Child items are listed from the tree rather than the database.
            For Each tnChild As TreeNode In tnSelected.Nodes
                AddChildToLV(tnChild.Text, CInt(tnChild.Tag))
            Next
        End If
        ShowPanel("tbContent")
    End Sub

    ''' <summary>
    ''' Shows the viewer window and switches between the page list and the item content. "panelMain"
    ''' only makes the window visible.
    ''' </summary>
    Private Sub ShowPanel(ByVal cmd As String)
        'show database list window
        If Not ViewerWindow.Visible Then ViewerWindow.Visible = True
        Select Case cmd
            Case "panelMain"
            Case "tbRoot"
                _CodeLibViewer.tbContent.Visible = False
                _CodeLibViewer.tbRoot.Visible = True
            Case "tbContent"
                _CodeLibViewer.tbRoot.Visible = False
                _CodeLibViewer.tbContent.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Runs before a node below the root is expanded or selected. If the node's ID is in its page's
    ''' arrNodePass, the user must give the password, which is encrypted with AppKey and compared
    ''' with the stored value in SQL. A match removes the ID, so later visits don't ask again. A
    ''' wrong password or a cancelled dialog cancels the expand or select.
    ''' </summary>
    Private Sub NodeLoadedHandler(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvCodeItems.BeforeExpand, tvCodeItems.BeforeSelect
        ' The root's FullPath has no backslash, so the root is never checked.
        If Not e.Node.FullPath.IndexOf("\") = -1 Then
            'check if node is password protected
            For Each Item As Object In collTabPages
                Dim cNode As ChildPage = CType(Item, ChildPage)
                ' The second part of the path is the table name, matching the page's text.
                If cNode.Text = Split(e.Node.FullPath, "\")(1) Then
                    If cNode Is Nothing = False Then
                        If cNode.arrNodePass.Count > 0 Then
                            Dim nodeID As Integer = CInt(e.Node.Tag)
                            Dim iPos As Integer = cNode.arrNodePass.IndexOf(nodeID)
                            If iPos > -1 Then
                                'was element with this id found
                                'check if password is correct
                                Dim frm As New frmPassword(frmPassword.Mode.CheckPass)
                                frm.Text = "Node Password Protection"
                                frm.lblMsg.Text = "Node '" & e.Node.Text & "' is password protected."
                                If frm.ShowDialog() = DialogResult.OK Then
                                    ' ExecuteScalar gives Nothing when no row has both this ID and
                                    ' this password.
                                    OdbcComm = New Odbc.OdbcCommand("SELECT Description FROM `Items" & cNode.Text & "` WHERE `ID`=" & nodeID & " AND `Password`=?", OdbcConn)
                                    OdbcComm.Parameters.AddWithValue("Password", EncryptString(frm.tbNew.Text.Trim, AppKey))
                                    If OdbcComm.ExecuteScalar Is Nothing Then
                                        e.Cancel = True
                                        MessageBox.Show("'" & e.Node.Text & "' Password is incorrect.", "Node Password Protection", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Else
                                        cNode.arrNodePass.Remove(nodeID)
                                    End If
                                    OdbcComm.Dispose()
                                Else
                                    'dont show this node
                                    e.Cancel = True
                                End If
                                frm.Dispose()
                            End If
                        End If
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' After a selection the viewer shows the node, and focus goes back to the tree.
    ''' </summary>
    Private Sub NodeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterSelect
        ShowSelectedItem()
        tvCodeItems.Select()
    End Sub

    ''' <summary>
    ''' Sets a collapsed node's icon by kind: root 14, table 0, a node with no children the leaf
    ''' pair 5/6, and any other item 3.
    ''' </summary>
    Private Sub NodeExpandedClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterCollapse
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        ElseIf CInt(e.Node.Tag) = BeginNodeTag Then
            e.Node.ImageIndex = 0
            e.Node.SelectedImageIndex = 0
        ElseIf e.Node.LastNode Is Nothing Then
            e.Node.ImageIndex = 5
            e.Node.SelectedImageIndex = 6
        Else
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub

    ''' <summary>
    ''' Same as NodeExpandedClosed, except that an expanded item with children uses icon 2.
    ''' </summary>
    Private Sub NodeExpandedOpen(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCodeItems.AfterExpand
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        ElseIf CInt(e.Node.Tag) = BeginNodeTag Then
            e.Node.ImageIndex = 0
            e.Node.SelectedImageIndex = 0
        ElseIf e.Node.LastNode Is Nothing Then
            e.Node.ImageIndex = 5
            e.Node.SelectedImageIndex = 6
        Else
            e.Node.ImageIndex = 2
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    ''' <summary>
    ''' While a search runs (isProcessing), navigation keys are swallowed, so the selection and the
    ''' viewer stay put.
    ''' </summary>
    Private Sub tvCodeItems_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvCodeItems.KeyDown
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                If isProcessing Then e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Adds one row to the page's item list, holding the node's text, its ID as Tag, the parent's
    ''' text and sObjDesc, which Open fills with the date added. Child items get icon 5 and the
    ''' others icon 2 in royal blue. rowNode must already have a parent.
    ''' </summary>
    Private Sub FillChildNode(ByVal cTabPage As ChildPage, ByVal rowNode As TreeNode, ByVal boolGotImage As Boolean, ByVal sObjDesc As String)
        'add subitems
        Dim lvi As ListViewItem = cTabPage.lvRoot.Items.Add(rowNode.Text)
        With lvi
            .Tag = rowNode.Tag
            If boolGotImage Then
                .ImageIndex = 5
            Else
                .ForeColor = Color.RoyalBlue
                .ImageIndex = 2
            End If
            .SubItems.Add(rowNode.Parent.Text)
            .SubItems.Add(sObjDesc)
        End With
    End Sub

    ''' <summary>
    ''' Adds one row to a list with the name, type and description columns, the ID as Tag, and the
    ''' same child or non-child look as FillChildNode. SearchDatabase passes the table name as the
    ''' type, which RemoveInvalid and the search double-click read back from SubItems(1).
    ''' </summary>
    Private Sub AddToLV(ByVal cLV As ListView, ByVal sObjName As String, ByVal sObjType As String, ByVal sObjDesc As String, ByVal sObjID As Integer, ByVal bIsChild As Boolean)
        cLV.BeginUpdate()
        With cLV.Items.Add(sObjName)
            .Tag = sObjID
            If bIsChild Then
                .ImageIndex = 5
            Else
                .ForeColor = Color.RoyalBlue
                .ImageIndex = 2
            End If
            .SubItems.Add(sObjType)
            .SubItems.Add(sObjDesc)
        End With
        cLV.EndUpdate()
    End Sub

    ''' <summary>
    ''' Lists one child node in the viewer, tagged with its ID so a double-click can find it.
    ''' </summary>
    Private Sub AddChildToLV(ByVal sNodeName As String, ByVal iObjID As Integer)
        With _CodeLibViewer.lvChildParent.Items.Add(sNodeName)
            .Tag = iObjID
        End With
    End Sub

    ''' <summary>
    ''' Adds a file row and leaves it in fileLVI. A positive size is shown with no decimals in the
    ''' current number format, such as 12345 as "12,345" where commas group digits. Zero or less
    ''' gives an empty size cell and image 17.
    ''' </summary>
    Private Sub AddToFLV(ByVal sFileName As String, ByVal iObjID As Integer, ByVal sObjType As String, ByVal sObjDate As String, ByVal lObjSize As Long)
        fileLVI = _CodeLibViewer.lvFile.Items.Add(sFileName)
        With fileLVI
            .SubItems.Add(sObjType)
            .SubItems.Add(sObjDate)
            If lObjSize > 0 Then
                .SubItems.Add(FormatNumber(lObjSize, 0, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault).ToString)
            Else
                .SubItems.Add("")
                .ImageIndex = 17
            End If
            .Tag = iObjID
        End With
    End Sub

    ''' <summary>
    ''' Removes every search result whose table column equals the given name. iCount advances only
    ''' past kept rows, since a removal shifts the next row to the same index, and the loop runs
    ''' once per original row. For example, with A, B, A and name A: remove at 0, keep B at 0 and
    ''' move to 1, then remove at 1.
    ''' </summary>
    Private Sub RemoveInvalid(ByVal sInvalidListName As String)
        Dim iCount As Integer = 0
        For iLVSCount As Integer = 0 To (Me._CodeLibSearch.lvSearch.Items.Count - 1)
            If Me._CodeLibSearch.lvSearch.Items(iCount).SubItems(1).Text = sInvalidListName Then
                Me._CodeLibSearch.lvSearch.Items(iCount).Remove()
            Else
                'go to next item
                iCount += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the page-list row whose ID matches tvNode. The row keeps its date and its child
    ''' look (icon 5) and is re-added at the end of the list with the node's current text and
    ''' parent.
    ''' </summary>
    Private Sub UpdateTablePages(ByVal tvNode As TreeNode)
        Dim bIsChild As Boolean
        curTabPage.lvRoot.BeginUpdate()
        For lviCollCount As Integer = 0 To (curTabPage.lvRoot.Items.Count - 1)
            If curTabPage.lvRoot.Items(lviCollCount).Tag.ToString = tvNode.Tag.ToString Then
                Dim strObjDesc As String = curTabPage.lvRoot.Items(lviCollCount).SubItems(2).Text
                'check if list item is a child
                If curTabPage.lvRoot.Items(lviCollCount).ImageIndex = 5 Then
                    bIsChild = True
                End If
                curTabPage.lvRoot.Items(lviCollCount).Remove()
                FillChildNode(curTabPage, tvNode, bIsChild, strObjDesc)
                Exit For
            End If
        Next
        curTabPage.lvRoot.EndUpdate()
    End Sub

    ''' <summary>
    ''' Double-clicking a search result selects its node, switching the current page first when the
    ''' result comes from another table. A failed lookup is shown as an error message.
    ''' </summary>
    Private Sub _CodeLibSearch_lvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CodeLibSearch.lvDoubleClick
        If CType(sender, ListView).Focused Then
            With CType(sender, ListView).FocusedItem
                If Not .SubItems(1).Text = strMDB Then
                    ' SubItems(1) holds the table name (the search type column), so the page is
                    ' switched before the node lookup. CurNodeKeys is keyed by the item ID as a
                    ' string.
                    curTabPage = CType(collTabPages(.SubItems(1).Text), ChildPage)
                    strMDB = curTabPage.Text
                End If
                Try
                    tvCodeItems.SelectedNode = CType(curTabPage.CurNodeKeys(CStr(.Tag)), TreeNode)
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Selects the tree node whose ID is the Tag of the first selected row in the list that raised
    ''' the event, looked up in the current page. Selecting it runs the password check and reloads
    ''' the viewer.
    ''' </summary>
    Private Sub _CodeLibViewer_lvDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _CodeLibViewer.lvDoubleClick
        tvCodeItems.SelectedNode = CType(curTabPage.CurNodeKeys(CStr(CType(sender, ListView).SelectedItems(0).Tag)), TreeNode)
    End Sub

    ''' <summary>
    ''' Dispatches on the clicked button's Tag text.
    ''' </summary>
    Private Sub toolBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        Select Case CStr(e.Button.Tag)
            Case "tbbConnect"
                tbbManage_Click(Me, Nothing)
            Case "tbbOpen"
                tbbOpen_Click(Me, Nothing)
            Case "tbbClose"
                tbbClose_Click(Me, Nothing)
            Case "tbbSearch"
                DoSearch()
        End Select
    End Sub

    ''' <summary>
    ''' Reconnects if needed, then opens each table picked in the dialog and marks it open for the
    ''' next start. A table that is already open just gets its page selected.
    ''' </summary>
    Private Sub tbbOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If OdbcConn.State = ConnectionState.Closed Then
            If Not ConnectAndLogin() Then Exit Sub
        End If
        Dim frm As New frmOpen
        frm.ListView1.SmallImageList = imageList2
        frm.ShowDialog()
        For w As Integer = 0 To (frm.ReturnValues.Count - 1)
            Me.Open(frm.ReturnValues(w).ToString, True)
        Next
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Closes the current page and clears its bCheck; with no pages open, nothing happens.
    ''' </summary>
    Private Sub tbbClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miClose.Click
        If collTabPages.Count > 0 Then
            Me.Close(True, "", True)
        End If
    End Sub

    ''' <summary>
    ''' Closes all pages one at a time; each Close leaves strMDB on the page that becomes current.
    ''' </summary>
    Private Sub miCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCloseAll.Click
        For w As Integer = 0 To (collTabPages.Count - 1)
            Me.Close(True, strMDB, False)
        Next
    End Sub

    ''' <summary>
    ''' On OK, closes every page without clearing bCheck, drops the old connection, and reloads the
    ''' tree and tables from the new connection string. LoadTables then reconnects and asks for
    ''' login again. Errors while closing pages are ignored.
    ''' </summary>
    Private Sub tbbManage_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frm As New frmConnMgr
        If frm.ShowDialog = DialogResult.OK Then
            'close all tabPages and reset TabControl
            For w As Integer = 0 To (collTabPages.Count - 1)
                Try
                    Me.Close(False, "", True)
                Catch ex As Exception
                End Try
            Next
            If Not OdbcConn Is Nothing Then OdbcConn.Close()
            strProvider = frm.connString
            InitTreeView()
            LoadTables()
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' isProcessing blocks a second search while one runs, and through tvCodeItems_KeyDown it also
    ''' blocks tree navigation. Every open table's name is passed, so the search covers all of them.
    ''' </summary>
    Private Sub DoSearch()
        If isProcessing Then
            'don't let user run another search if another is busy
        Else
            isProcessing = True

            Dim sTables As New ArrayList()
            'get array of open tables
            With sTables
                For Each Item As ChildPage In collTabPages
                    .Add(Item.Text)
                Next
            End With

            Dim searchWord As String = cbSearch.Text.Trim
            SearchDatabase(searchWord, sTables)

            isProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Escapes the MySQL LIKE wildcards so the search word matches literally. The backslash is
    ''' doubled first, so the escapes added after it are not doubled again; for example, 50%_x
    ''' becomes 50\%\_x.
    ''' </summary>
    Private Function EscapeLike(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace("%", "\%").Replace("_", "\_")
    End Function

    ''' <summary>
    ''' Searches the description, notes and code of undeleted items in each listed table for the
    ''' word anywhere in the text. Each hit is listed with its table name, and the total shows in
    ''' the search window caption. An empty word or an empty table list does nothing.
    ''' </summary>
    Private Sub SearchDatabase(ByVal searchWord As String, ByVal arrLst As ArrayList)
        If Not (searchWord = "" OrElse arrLst.Count < 1) Then
            Dim iCount As Integer
            Dim iResult As Integer
            Dim sTable As String
            Dim sPattern As String
            'show searchcontrol window
            If Not SearchWindow.Visible Then SearchWindow.Visible = True
            With cbSearch.Items
                ' New words go to the top of the combo box history, and repeats are not added
                ' twice.
                If .IndexOf(searchWord) = -1 Then
                    'add to combobox items if not there already
                    .Insert(0, searchWord)
                End If
            End With
            iResult = 0
            Me._CodeLibSearch.lvSearch.Items.Clear()
            Me._CodeLibSearch.lvSearch.Invalidate()
            Me._CodeLibSearch.lvSearch.BeginUpdate()
            'search for object
            iCount = 1
            For Each sTable In arrLst
                ' Progress counts tables, running from 1 of N up to N of N.
                applicationObject.StatusBar.Progress(True, sTable & " Searching...", iCount, arrLst.Count)
                iCount += 1
                'do a search on the Items tables
                sqlStr = "SELECT DISTINCT a.ID, a.Description, a.bChild, a.DateAdded FROM "
                sqlStr &= "`Items" & sTable & "` a"
                sqlStr &= " WHERE a.bDelete = 0 AND (a.Description LIKE ?"
                sqlStr &= " OR a.NotesText LIKE ?"
                sqlStr &= " OR a.Code LIKE ?"
                sqlStr &= ")"
                OdbcComm = New Odbc.OdbcCommand(sqlStr, OdbcConn)
                ' The same pattern fills all three placeholders. ODBC parameters are positional,
                ' so their order must match the ? marks.
                sPattern = "%" & EscapeLike(searchWord) & "%"
                OdbcComm.Parameters.AddWithValue("Description", sPattern)
                OdbcComm.Parameters.AddWithValue("NotesText", sPattern)
                OdbcComm.Parameters.AddWithValue("Code", sPattern)
                Try
                    OdbcReader = OdbcComm.ExecuteReader
                    While OdbcReader.Read
                        AddToLV(Me._CodeLibSearch.lvSearch, OdbcReader("Description").ToString, sTable, OdbcReader("DateAdded").ToString, CInt(OdbcReader("ID")), CBool(OdbcReader("bChild")))
                        iResult += 1
                    End While
                Catch ex As Exception
                    ' A failing table is reported, and the search goes on with the next one.
                    MessageBox.Show(ex.Message, "[" & ex.Source & "] Error! :-(", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                If Not OdbcReader Is Nothing Then OdbcReader.Close()
                If Not OdbcComm Is Nothing Then OdbcComm.Dispose()
            Next
            'display search results in the window caption
            Caption = SearchCaption & " for " & searchWord & " - " & CStr(iResult) & " found"
            ' Captions longer than 50 characters are cut to 50 and followed by "...".
            If Caption.Length > 50 Then
                Caption = Caption.Substring(0, 50) & "..."
            End If
            SearchWindow.Caption = Caption
            Me._CodeLibSearch.lvSearch.EndUpdate()
            cbSearch.Focus()
            'reset statusbar progress bar
            applicationObject.StatusBar.Progress(False, String.Empty, 0, 0)
        End If
    End Sub

End Class
