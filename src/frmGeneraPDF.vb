' SKELETON: to be written by its issue.
Public Class frmGeneraPDF
    Inherits System.Windows.Forms.Form
End Class
