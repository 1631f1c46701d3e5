' SKELETON: to be written by its issue (delete this file then).
Partial Public Class RSAEncryption
    Public Sub AggiungiPrimaRiga(ByVal sFile As String, ByVal sRiga As String, ByVal iLung As Integer)
        Throw New NotImplementedException()
    End Sub
    Public Function EstraiPrimaRiga(ByVal sFile As String, ByVal iLung As Integer, ByVal bMD5 As Boolean, ByRef sNewFileName As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function CreaPrimaRigaCasagit(ByVal sFile As String, ByVal iLung As Integer, ByVal bMD5 As Boolean, ByRef sNewFileName As String, ByRef sMD5 As String) As String
        Throw New NotImplementedException()
    End Function
    Public Function CriptaFileBinario(ByVal sFile As String, ByVal iBits As Integer, ByVal sFileType As String, ByVal bBase64 As Boolean, ByRef arrCifrati As Byte()) As System.Text.StringBuilder
        Throw New NotImplementedException()
    End Function
End Class
