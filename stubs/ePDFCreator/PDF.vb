' Stand-in for the HTML-to-PDF converter PDF of the ePDFCreator library: hands the work to wkhtmltopdf (Debian package wkhtmltopdf).
Imports System.IO

Namespace Global.ePDFCreator
    Public Class PDF
        ''' <summary>
        ''' Converts the HTML file into the PDF file, with the title in the document information when
        ''' one is given. The HTML is read in the encoding it was written in (the system default).
        ''' Throws when wkhtmltopdf fails or writes no file.
        ''' </summary>
        Public Sub ConvertHTMLtoPDF(ByVal htmlFile As String, ByVal pdfFile As String, ByVal title As String)
            Dim sArgomenti As String = "-q --encoding " & System.Text.Encoding.Default.WebName
            If title <> "" Then sArgomenti &= " --title """ & title.Replace("""", "'") & """"
            sArgomenti &= " """ & PercorsoLocale(htmlFile) & """ """ & PercorsoLocale(pdfFile) & """"

            If File.Exists(pdfFile) Then File.Delete(pdfFile)
            Dim psi As New ProcessStartInfo("wkhtmltopdf", sArgomenti)
            psi.UseShellExecute = False
            psi.CreateNoWindow = True
            psi.RedirectStandardError = True
            Using p As Process = Process.Start(psi)
                Dim sErrori As String = p.StandardError.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 OrElse Not File.Exists(pdfFile) Then
                    Throw New IOException("wkhtmltopdf: conversione in PDF non riuscita (" & p.ExitCode & ") " & sErrori)
                End If
            End Using
        End Sub

        ' wkhtmltopdf is a separate process: it gets the path with this system's separator.
        Private Shared Function PercorsoLocale(ByVal sPercorso As String) As String
            Return sPercorso.Replace("\"c, Path.DirectorySeparatorChar)
        End Function
    End Class
End Namespace
