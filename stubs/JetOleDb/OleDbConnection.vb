' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): an .mdb of the program is an SQLite file under the same name, reached through Mono.Data.Sqlite.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private sConnectionString As String = ""
        Friend Sqlite As SqliteConnection
        ' Column name -> declared types of the open database, read when the SQL translation needs them.
        Friend Schema As Dictionary(Of String, String)

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            sConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return sConnectionString
            End Get
            Set(ByVal value As String)
                If State <> ConnectionState.Closed Then Throw New InvalidOperationException("Impossibile modificare la proprietà ConnectionString mentre la connessione è aperta.")
                sConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        ''' <summary>
        ''' Opens the file of "Data Source": Windows separators become "/", the existing file is found
        ''' without regard to case, and a missing file fails as with Jet (it is not created). The
        ''' password and the other Jet keys are ignored.
        ''' </summary>
        Public Sub Open()
            If State <> ConnectionState.Closed Then Throw New InvalidOperationException("La connessione non è stata chiusa. Lo stato corrente della connessione è aperto.")
            Dim sSource As String = ""
            For Each sPart As String In sConnectionString.Split(";"c)
                Dim i As Integer = sPart.IndexOf("="c)
                If i > 0 AndAlso String.Equals(sPart.Substring(0, i).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then
                    sSource = sPart.Substring(i + 1).Trim().Trim(""""c)
                End If
            Next
            Dim sFile As String = TrovaFile(sSource)
            If sFile Is Nothing Then Throw New FileNotFoundException("Impossibile trovare il file '" & sSource & "'.", sSource)
            JetFunctions.Registra()
            Dim cn As New SqliteConnection("Data Source=" & sFile & ";FailIfMissing=True")
            cn.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout = 3000", cn)
                cmd.ExecuteNonQuery()
            End Using
            Sqlite = cn
            Schema = Nothing
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then
                Sqlite.Close()
                Sqlite.Dispose()
                Sqlite = Nothing
            End If
            Schema = Nothing
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("La connessione non è aperta.")
            Return New OleDbTransaction(Me, Sqlite.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>
        ''' The existing file (or folder) at sPath, matched one path part at a time, exact name
        ''' first and then without regard to case; Nothing when there is none.
        ''' </summary>
        Friend Shared Function TrovaFile(ByVal sPath As String) As String
            Dim sFound As String = Trova(sPath)
            If sFound Is Nothing OrElse Not File.Exists(sFound) Then Return Nothing
            Return sFound
        End Function

        Friend Shared Function TrovaDirectory(ByVal sPath As String) As String
            Dim sFound As String = Trova(sPath)
            If sFound Is Nothing OrElse Not Directory.Exists(sFound) Then Return Nothing
            Return sFound
        End Function

        Private Shared Function Trova(ByVal sPath As String) As String
            If sPath = "" Then Return Nothing
            Dim sFull As String = Path.GetFullPath(sPath.Replace("\"c, "/"c))
            Dim sCur As String = "/"
            For Each sName As String In sFull.Split("/"c)
                If sName = "" Then Continue For
                If Not Directory.Exists(sCur) Then Return Nothing
                Dim sFound As String = Nothing
                For Each sEntry As String In Directory.GetFileSystemEntries(sCur)
                    Dim sEntryName As String = Path.GetFileName(sEntry)
                    If sEntryName = sName Then sFound = sEntry : Exit For
                    If sFound Is Nothing AndAlso String.Equals(sEntryName, sName, StringComparison.OrdinalIgnoreCase) Then sFound = sEntry
                Next
                If sFound Is Nothing Then Return Nothing
                sCur = sFound
            Next
            Return sCur
        End Function

        ''' <summary>
        ''' Declared types of the columns of every table, under "column" and "table.column"
        ''' (lower case); a column name found with different types maps to "".
        ''' </summary>
        Friend Function GetSchema() As Dictionary(Of String, String)
            If Schema IsNot Nothing Then Return Schema
            Dim d As New Dictionary(Of String, String)
            Using cmd As New SqliteCommand("SELECT m.name, p.name, p.type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type IN ('table','view')", Sqlite)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim sTab As String = r.GetString(0).ToLowerInvariant()
                        Dim sCol As String = r.GetString(1).ToLowerInvariant()
                        Dim sType As String = If(r.IsDBNull(2), "", r.GetString(2))
                        d(sTab & "." & sCol) = sType
                        If d.ContainsKey(sCol) AndAlso JetTypes.Genere(d(sCol)) <> JetTypes.Genere(sType) Then
                            d(sCol) = ""
                        ElseIf Not d.ContainsKey(sCol) Then
                            d(sCol) = sType
                        End If
                        d("#" & sTab) = "TABLE"
                    End While
                End Using
            End Using
            Schema = d
            Return d
        End Function
    End Class

End Namespace
