' SKELETON: to be written by its issue.
Public Class frmQuadriRedazionali
    Inherits System.Windows.Forms.Form
    Public Sub LoadParasubordinati()
    End Sub
    Public Sub SelezionaNodoTreeView(ByVal sKey As String, ByVal idDipendente As Long)
    End Sub
End Class
