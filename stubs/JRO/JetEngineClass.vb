' SKELETON: to be written by its issue.
Namespace Global.JRO
    Public Class JetEngineClass
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
