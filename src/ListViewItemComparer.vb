''' <summary>
''' Sorts the rows of a ListView by the text of one column (by value when both are numbers, as dates
''' when both are dates, such as the periods MM/YYYY of the company list), reversed when the order is
''' Descending.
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
        Dim sX As String = CType(x, ListViewItem).SubItems(col).Text
        Dim sY As String = CType(y, ListViewItem).SubItems(col).Text
        Dim returnVal As Integer
        ' Amounts and counts are shown formatted ("1.234,56"), so two numbers compare by value.
        If IsNumeric(sX) And IsNumeric(sY) Then
            returnVal = CDbl(sX).CompareTo(CDbl(sY))
        ElseIf IsDate(sX) And IsDate(sY) Then
            returnVal = CDate(sX).CompareTo(CDate(sY))
        Else
            returnVal = String.Compare(sX, sY)
        End If
        If order = SortOrder.Descending Then returnVal *= -1
        Return returnVal
    End Function
End Class
