' SKELETON: to be written by its issue.
Public Class CodiceFiscale
    Public Function TestCheckCF(ByVal cf As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function SoloAnagraficaCF(ByVal cognome As String, ByVal nome As String, ByVal dataNascita As Date, ByVal sesso As String) As String
        Throw New NotImplementedException()
    End Function
End Class
