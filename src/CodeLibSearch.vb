''' <summary>
''' Shows search results in the lvSearch list view of a Windows Forms user control that is exposed
''' to COM with a fixed ProgId, GUID and auto-dual class interface. The constructor attaches a
''' comparer with one mode per column, and a column click sets the comparer's column and re-sorts
''' the list. Double-clicking the list, or pressing Enter while it has focus and a selection, is
''' passed on to the host through the lvDoubleClick event.
''' </summary>
<System.Runtime.InteropServices.ProgId("CodeLibMySQLVS.CodeLibSearch"), System.Runtime.InteropServices.Guid("3037FB7D-84B4-49fb-AC62-23480C58D36D"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class CodeLibSearch
    Inherits System.Windows.Forms.UserControl

    Private lvSearchItemSorter As ListViewItemComparer
    Private lvBookmarksItemSorter As ListViewItemComparer

    Private lvSearchPrevSortColumn As Int32

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        lvSearchItemSorter = New ListViewItemComparer
        ' Three modes, one for each of the three columns added in InitializeComponent; Date
        ' Added is compared as dates.
        lvSearchItemSorter.ColumnModes = New ListViewItemComparer.ComparerMode() {ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.String, ListViewItemComparer.ComparerMode.DateTime}
        Me.lvSearch.ListViewItemSorter = lvSearchItemSorter
    End Sub

    Public Event lvDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    Private Sub lvSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSearch.DoubleClick
        RaiseEvent lvDoubleClick(sender, e)
    End Sub

    Private Sub lvSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvSearch.KeyDown
        If e.KeyCode = Keys.Enter AndAlso DirectCast(sender, ListView).Focused Then
            Dim count As Int32 = DirectCast(sender, ListView).SelectedItems.Count
            If count > 0 Then
                ' Passes Nothing as the event arguments, so lvDoubleClick handlers cannot rely on
                ' e when the Enter key raised the event.
                lvSearch_DoubleClick(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub lvSearch_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvSearch.ColumnClick
        ' The wait cursor stays up while Sort compares the items through lvSearchItemSorter.
        Me.Cursor = Cursors.WaitCursor
        Me.lvSearchItemSorter.SortColumn = e.Column
        Me.lvSearch.Sort()
        Me.lvSearchPrevSortColumn = e.Column
        Me.Cursor = Cursors.Default
    End Sub

End Class
