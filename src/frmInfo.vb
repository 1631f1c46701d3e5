' SKELETON: to be written by its issue.
Public Class frmInfo
    Inherits System.Windows.Forms.Form
End Class
