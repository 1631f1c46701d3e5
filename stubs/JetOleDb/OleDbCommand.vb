' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): runs the Jet SQL of the program, translated by JetSql, on SQLite.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Public Property CommandText As String = ""
        Public Property CommandType As CommandType = CommandType.Text
        Public Property CommandTimeout As Integer = 30
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        ' Columns of the source row whose values fill the "?" markers (set by OleDbCommandBuilder).
        Friend SourceColumns As List(Of String)
        ' Names given with AS in the select list of the last translated statement.
        Friend lAlias As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal conn As OleDbConnection)
            CommandText = cmdText
            Connection = conn
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = CreaComando()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' The SQLite command for the translated text, on the open connection and in its transaction.
        ''' </summary>
        Friend Function CreaComando(Optional ByVal row As DataRow = Nothing) As SqliteCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("Proprietà Connection non inizializzata.")
            If Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("La connessione non è aperta.")
            lAlias.Clear()
            Dim cmd As New SqliteCommand(JetSql.Traduci(CommandText, Connection, lAlias), Connection.Sqlite)
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Sqlite
            cmd.CommandTimeout = CommandTimeout
            ' Jet stores a Boolean as -1 (True) or 0.
            For Each p As OleDbParameter In Parameters
                cmd.Parameters.Add(New SqliteParameter() With {.Value = If(TypeOf p.Value Is Boolean, CInt(p.Value), p.Value)})
            Next
            If SourceColumns IsNot Nothing AndAlso row IsNot Nothing Then
                For Each sCol As String In SourceColumns
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = If(TypeOf row(sCol) Is Boolean, CInt(row(sCol)), row(sCol))})
                Next
            End If
            Return cmd
        End Function
    End Class

End Namespace
