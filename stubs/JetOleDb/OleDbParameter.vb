' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): the values of the "?" markers, in their order.
Namespace Global.System.Data.OleDb

    Public Class OleDbParameter
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.Value = value}
            Add(p)
            Return p
        End Function
    End Class

End Namespace
