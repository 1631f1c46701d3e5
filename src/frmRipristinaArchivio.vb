' SKELETON: to be written by its issue.
Public Class frmRipristinaArchivio
    Inherits System.Windows.Forms.Form
End Class
