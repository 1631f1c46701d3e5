' SKELETON: to be written by its issue.
Public Class frmMain
    Inherits System.Windows.Forms.Form
End Class
