Partial Class CodeLibMySQLVS
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                If Not (_CodeLibViewer Is Nothing) Then
                    If Not (collTabPages Is Nothing) Then
                        If CBool(GetSetting(AppName, "Settings", "SaveState", "False")) Then
                            If Not tvCodeItems.SelectedNode Is Nothing AndAlso Not tvCodeItems.SelectedNode.Tag Is Nothing AndAlso CInt(tvCodeItems.SelectedNode.Tag) > 0 Then
                                SaveSetting(AppName, "Settings", "StateID_MySQL", tvCodeItems.SelectedNode.Tag.ToString)
                                SaveSetting(AppName, "Settings", "StateDB_MySQL", Split(tvCodeItems.SelectedNode.FullPath, "\")(1))
                            Else
                                SaveSetting(AppName, "Settings", "StateID_MySQL", "0")
                                SaveSetting(AppName, "Settings", "StateDB_MySQL", "")
                            End If
                        End If
                        Try
                            sqlStr = "UPDATE `CodeUsers`" & _
                                     " SET `Accessed` = '" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "', `Logged` = 0 " & _
                                     "WHERE `Username` = ?"
                            OdbcComm = New Odbc.OdbcCommand(sqlStr, OdbcConn)
                            OdbcComm.Parameters.AddWithValue("Username", lUsername.Trim.ToLower)
                            Dim iValue As Integer = OdbcComm.ExecuteNonQuery
                        Catch ex As Exception
                        Finally
                            If Not OdbcComm Is Nothing Then OdbcComm.Dispose()
                        End Try
                        If Not OdbcConn Is Nothing Then OdbcConn.Close()
                    End If
                End If
                If Not curTabPage Is Nothing Then curTabPage.Dispose()
                collTabPages = Nothing
                If Not _CodeLibSearch Is Nothing Then _CodeLibSearch.Dispose()
                If Not _CodeLibViewer Is Nothing Then _CodeLibViewer.Dispose()
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents tbbConnect As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbClose As System.Windows.Forms.ToolBarButton
    Friend WithEvents miClose As System.Windows.Forms.MenuItem
    Friend WithEvents miCloseAll As System.Windows.Forms.MenuItem
    Friend WithEvents cmClose As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tvCodeItems As System.Windows.Forms.TreeView
    Friend WithEvents tbbSearch As System.Windows.Forms.ToolBarButton
    Public Shared WithEvents imageList2 As System.Windows.Forms.ImageList
    Friend WithEvents cbSearch As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CodeLibMySQLVS))
        Me.tvCodeItems = New System.Windows.Forms.TreeView
        imageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.tbbConnect = New System.Windows.Forms.ToolBarButton
        Me.tbbOpen = New System.Windows.Forms.ToolBarButton
        Me.tbbClose = New System.Windows.Forms.ToolBarButton
        Me.cmClose = New System.Windows.Forms.ContextMenu
        Me.miClose = New System.Windows.Forms.MenuItem
        Me.miCloseAll = New System.Windows.Forms.MenuItem
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.tbbSearch = New System.Windows.Forms.ToolBarButton
        Me.cbSearch = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'tvCodeItems
        '
        Me.tvCodeItems.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvCodeItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvCodeItems.HideSelection = False
        Me.tvCodeItems.HotTracking = True
        Me.tvCodeItems.ImageIndex = 2
        Me.tvCodeItems.ImageList = imageList2
        Me.tvCodeItems.ItemHeight = 18
        Me.tvCodeItems.Location = New System.Drawing.Point(0, 24)
        Me.tvCodeItems.Name = "tvCodeItems"
        Me.tvCodeItems.SelectedImageIndex = 2
        Me.tvCodeItems.ShowRootLines = False
        Me.tvCodeItems.Size = New System.Drawing.Size(300, 376)
        Me.tvCodeItems.Sorted = True
        Me.tvCodeItems.TabIndex = 1
        '
        'imageList2
        '
        imageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        imageList2.ImageSize = New System.Drawing.Size(16, 16)
        imageList2.ImageStream = CType(resources.GetObject("imageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        imageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'ToolBar1
        '
        Me.ToolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBar1.AutoSize = False
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbbConnect, Me.tbbOpen, Me.tbbClose, Me.ToolBarButton1, Me.tbbSearch})
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = imageList2
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(300, 24)
        Me.ToolBar1.TabIndex = 2
        '
        'tbbConnect
        '
        Me.tbbConnect.Tag = "tbbConnect"
        Me.tbbConnect.ToolTipText = "Connect..."
        '
        'tbbOpen
        '
        Me.tbbOpen.Tag = "tbbOpen"
        Me.tbbOpen.ToolTipText = "Open"
        '
        'tbbClose
        '
        Me.tbbClose.DropDownMenu = Me.cmClose
        Me.tbbClose.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbbClose.Tag = "tbbClose"
        Me.tbbClose.ToolTipText = "Close"
        '
        'cmClose
        '
        Me.cmClose.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miClose, Me.miCloseAll})
        '
        'miClose
        '
        Me.miClose.Index = 0
        Me.miClose.Text = "Close"
        '
        'miCloseAll
        '
        Me.miCloseAll.Index = 1
        Me.miCloseAll.Text = "Close All"
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbbSearch
        '
        Me.tbbSearch.Tag = "tbbSearch"
        Me.tbbSearch.ToolTipText = "Search"
        '
        'cbSearch
        '
        Me.cbSearch.Location = New System.Drawing.Point(126, 0)
        Me.cbSearch.Name = "cbSearch"
        Me.cbSearch.Size = New System.Drawing.Size(100, 21)
        Me.cbSearch.TabIndex = 4
        '
        'CodeLibMySQLVS
        '
        Me.Controls.Add(Me.tvCodeItems)
        Me.Controls.Add(Me.ToolBar1)
        Me.Name = "CodeLibMySQLVS"
        Me.Size = New System.Drawing.Size(300, 400)
        Me.ResumeLayout(False)

    End Sub

End Class
