' SKELETON: to be written by its issue.
Public Class frmFAQ
    Inherits System.Windows.Forms.Form
    Public Sub ShowForm(ByVal n As Integer)
    End Sub
End Class
