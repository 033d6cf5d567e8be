''' <summary>
''' Child form whose list lvRoot mirrors the main form's tree. Clicking an item, or pressing Enter,
''' selects the matching TreeNode in the main form's tvCodeItems by looking up the item's Tag in
''' CurNodeKeys. The main form is received in the constructor. A column resize keeps column 0 at the
''' control width minus 251, but never under 330. Clicking a column header sorts the list through
''' lvRootItemSorter.
''' </summary>
Public Class ChildPage

    Public Sub New(ByRef sender As CodeLibMySQLVS)
        MyBase.New()
        Me._frmMain = sender

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Maps the string in each list item's Tag to its TreeNode; looking up a key that is not
    ''' present throws.
    ''' </summary>
    Private _CurNodeKeys As New Collection

    Public arrNodePass As New ArrayList

    Private _syntax As String

    Private _frmMain As CodeLibMySQLVS

    Private lvRootWidth As Integer

    Public lvRootItemSorter As ListViewItemComparer

    Private Sub lvRoot_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRoot.ColumnWidthChanged
        Dim strControlName As String
        ' The resize logic runs only when the list's Tag is exactly "lvRoot".
        strControlName = CType(sender, ListView).Tag
        Select Case strControlName
            Case "lvRoot"
                ' Column 0 is resized only when the control's own width has changed since the last
                ' resize.
                If lvRootWidth <> Me.lvRoot.Width Then
                    'This is the nodename column
                    If Me.lvRoot.Columns.Count = 3 Then
                        'Record the width
                        lvRootWidth = Me.lvRoot.Width
                        'Make sure col zero is always at least 330 wide
                        Dim NewWidth As Integer
                        ' For example, a width of 700 gives 449, while a width of 500 gives 249,
                        ' which is raised to 330.
                        NewWidth = lvRootWidth - 251
                        If NewWidth < 330 Then NewWidth = 330
                        Me.lvRoot.Columns(0).Width = NewWidth
                    End If
                End If
        End Select


    End Sub

    Private Sub lvRoot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvRoot.Click
        If CType(sender, ListView).SelectedItems.Count = 0 Then Exit Sub
        Me._frmMain.tvCodeItems.SelectedNode = CType(Me._CurNodeKeys(CType(CType(sender, ListView).SelectedItems(0).Tag, String)), TreeNode)

    End Sub


    Private Sub lvRoot_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvRoot.KeyDown
        If e.KeyCode = Keys.Enter And lvRoot.Focused Then
            ' Nothing is passed as the event args because lvRoot_Click never reads them.
            lvRoot_Click(sender, Nothing)
        End If
    End Sub

    Public Property CurNodeKeys() As Collection
        Get
            Return Me._CurNodeKeys
        End Get
        Set(ByVal Value As Collection)
            Me._CurNodeKeys = Value
        End Set
    End Property

    Private Sub lvRoot_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvRoot.ColumnClick
        Me.Cursor = Cursors.WaitCursor
        ' lvRootItemSorter must be assigned first, and Sort() uses it only if it is the list's
        ' ListViewItemSorter.
        Me.lvRootItemSorter.SortColumn = e.Column
        Me.lvRoot.Sort()
        Me.Cursor = Cursors.Default
    End Sub

End Class
