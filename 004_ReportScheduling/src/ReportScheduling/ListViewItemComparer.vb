' ListViewItemComparer: the IComparer the forms hand to ListView.ListViewItemSorter when a column
' header is clicked (written from its callers: New ListViewItemComparer(column, SortOrder)).
' It stands outside any namespace, so the ReportScheduling and NTFSMANAGER forms both find it.

''' <summary>
''' Compares two ListViewItems by the text of one column. Ascending sorts ascending; any other
''' order reverses it, as the column-click toggles pass None for their descending turn.
''' </summary>
Friend Class ListViewItemComparer
    Implements System.Collections.IComparer

    Private ReadOnly _column As Integer
    Private ReadOnly _order As System.Windows.Forms.SortOrder

    Public Sub New(ByVal column As Integer, ByVal order As System.Windows.Forms.SortOrder)
        _column = column
        _order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim result As Integer = String.Compare(ColumnText(CType(x, ListViewItem)), ColumnText(CType(y, ListViewItem)), StringComparison.CurrentCultureIgnoreCase)
        If _order <> System.Windows.Forms.SortOrder.Ascending Then result = -result
        Return result
    End Function

    ''' <summary>
    ''' The item's text in the sorted column; an item with fewer sub-items than that sorts as empty.
    ''' </summary>
    Private Function ColumnText(ByVal item As ListViewItem) As String
        If _column < item.SubItems.Count Then Return item.SubItems(_column).Text
        Return String.Empty
    End Function

End Class
