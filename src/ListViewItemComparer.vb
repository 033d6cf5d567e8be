''' <summary>
''' Sorts a ListView on one column: the column's sub-item texts are compared as text or as
''' dates, by that column's mode. Sorting the same column again reverses the order.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Public Enum ComparerMode
        [String]
        DateTime
    End Enum

    Private _SortColumn As Integer
    Private _Order As SortOrder
    Private _ColumnModes() As ComparerMode

    Public Sub New()
        Me.New(0, SortOrder.None, ComparerMode.String)
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal mode As ComparerMode)
        _SortColumn = column
        _Order = order
        _ColumnModes = New ComparerMode() {mode}
    End Sub

    ''' <summary>
    ''' A new column sorts ascending; the same column again flips the order.
    ''' </summary>
    Public Property SortColumn() As Integer
        Get
            Return _SortColumn
        End Get
        Set(ByVal Value As Integer)
            If Value = _SortColumn AndAlso _Order = SortOrder.Ascending Then
                _Order = SortOrder.Descending
            Else
                _Order = SortOrder.Ascending
            End If
            _SortColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' One mode a column; a column past the end compares as text.
    ''' </summary>
    Public Property ColumnModes() As ComparerMode()
        Get
            Return _ColumnModes
        End Get
        Set(ByVal Value As ComparerMode())
            _ColumnModes = Value
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If _Order = SortOrder.None Then Return 0
        Dim sX As String = ColumnText(CType(x, ListViewItem))
        Dim sY As String = ColumnText(CType(y, ListViewItem))
        Dim result As Integer
        Dim dX, dY As Date
        If _SortColumn < _ColumnModes.Length AndAlso _ColumnModes(_SortColumn) = ComparerMode.DateTime _
           AndAlso Date.TryParse(sX, dX) AndAlso Date.TryParse(sY, dY) Then
            result = Date.Compare(dX, dY)
        Else
            result = String.Compare(sX, sY)
        End If
        If _Order = SortOrder.Descending Then result = -result
        Return result
    End Function

    Private Function ColumnText(ByVal item As ListViewItem) As String
        If _SortColumn < item.SubItems.Count Then Return item.SubItems(_SortColumn).Text
        Return ""
    End Function

End Class
