' Stand-in for JRO (Jet and Replication Objects) JetEngineClass: compacts an SQLite .mdb of the program into a new file.
Imports System.Data.OleDb

Namespace Global.JRO
    Public Class JetEngineClass
        ''' <summary>
        ''' Writes a compacted copy of the source database at the destination (SQLite VACUUM INTO).
        ''' As with JRO, the destination must not exist. Both arguments are Jet connection strings;
        ''' only their Data Source counts.
        ''' </summary>
        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
            Dim sDest As String = ""
            For Each sPart As String In Destconnection.Split(";"c)
                Dim i As Integer = sPart.IndexOf("="c)
                If i > 0 AndAlso String.Equals(sPart.Substring(0, i).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then sDest = sPart.Substring(i + 1).Trim()
            Next
            sDest = sDest.Replace("\"c, "/"c)
            Dim sDir As String = OleDbConnection.TrovaDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(sDest)))
            If sDir Is Nothing Then Throw New IO.DirectoryNotFoundException("Percorso non valido: '" & sDest & "'.")
            sDest = IO.Path.Combine(sDir, IO.Path.GetFileName(sDest))
            If OleDbConnection.TrovaFile(sDest) IsNot Nothing Then Throw New IO.IOException("Il database '" & sDest & "' esiste già.")
            Dim conn As New OleDbConnection(SourceConnection)
            conn.Open()
            Try
                Using cmd As New Mono.Data.Sqlite.SqliteCommand("VACUUM INTO '" & sDest.Replace("'", "''") & "'", conn.Sqlite)
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                conn.Close()
            End Try
        End Sub
    End Class
End Namespace
