' SKELETON: to be written by its issue.
Public Class frmSpostaDipendenti
    Inherits System.Windows.Forms.Form
End Class
