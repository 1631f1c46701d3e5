' SKELETON: to be written by its issue.
Public Class frmPeriodo
    Inherits System.Windows.Forms.Form
End Class
