''' <summary>
''' Sorts the rows of a ListView by the text of one column, reversed when the order is Descending.
''' Used by the company list and by the list of pay records in Totali e Stampe.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer

    Private col As Integer
    Private order As SortOrder

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder)
        col = column
        Me.order = order
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim returnVal As Integer = String.Compare(CType(x, ListViewItem).SubItems(col).Text, CType(y, ListViewItem).SubItems(col).Text)
        If order = SortOrder.Descending Then returnVal *= -1
        Return returnVal
    End Function
End Class
