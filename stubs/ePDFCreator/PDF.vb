' SKELETON: to be written by its issue.
Namespace Global.ePDFCreator
    Public Class PDF
        Public Sub ConvertHTMLtoPDF(ByVal htmlFile As String, ByVal pdfFile As String, ByVal title As String)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
