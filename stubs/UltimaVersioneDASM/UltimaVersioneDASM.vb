' Stand-in for the maker's web service DASM_WebService/UltimaVersioneDASM.asmx: the latest version of the program.
Imports System.Web.Services

<WebService(Namespace:="http://tempuri.org/")>
Public Class UltimaVersioneDASM
    Inherits WebService

    ''' <summary>La versione con cui il servizio è stato avviato (es. "06.00.02").</summary>
    Public Shared UltimaVersione As String = ""

    <WebMethod()>
    Public Function GetLatestVersion() As String
        Return UltimaVersione
    End Function
End Class
