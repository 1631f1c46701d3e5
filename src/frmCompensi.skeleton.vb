' SKELETON: to be written by its issue (delete this file then).
Partial Public Class frmCompensi
    Public Sub ShowForm(ByVal idDipendente As Long, ByVal idCompenso As Long)
    End Sub
    Public Function Calcola_Compensi(ByVal objConn As System.Data.OleDb.OleDbConnection) As Boolean
        Throw New NotImplementedException()
    End Function
    Private Sub CaricaCompenso()
    End Sub
    Private Function Controlli() As Boolean
        Return False
    End Function
End Class
