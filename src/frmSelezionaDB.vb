' SKELETON: to be written by its issue.
Public Class frmSelezionaDB
    Inherits System.Windows.Forms.Form
End Class
