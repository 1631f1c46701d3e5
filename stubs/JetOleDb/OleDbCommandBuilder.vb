' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): builds the INSERT for the table of an adapter's SELECT.
Namespace Global.System.Data.OleDb

    Public Class OleDbCommandBuilder
        Private oAdapter As OleDbDataAdapter

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            oAdapter = adapter
        End Sub

        ''' <summary>
        ''' INSERT INTO the table named after FROM in the SELECT, with one "?" for each column the
        ''' SELECT returns except the autonumber ones.
        ''' </summary>
        Public Function GetInsertCommand() As OleDbCommand
            Dim sel As OleDbCommand = oAdapter.SelectCommand
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sel.CommandText, "\bFROM\s+\[?(\w+)\]?", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim sTable As String = m.Groups(1).Value
            Dim bChiusa As Boolean = sel.Connection.State = ConnectionState.Closed
            If bChiusa Then sel.Connection.Open()
            Dim lCols As New List(Of String)
            Try
                Dim dSchema As Dictionary(Of String, String) = sel.Connection.GetSchema()
                Using cmd As Mono.Data.Sqlite.SqliteCommand = sel.CreaComando()
                    Using r As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                        For i As Integer = 0 To r.FieldCount - 1
                            Dim sType As String = ""
                            dSchema.TryGetValue((sTable & "." & r.GetName(i)).ToLowerInvariant(), sType)
                            If Not JetTypes.IsContatore(sType) Then lCols.Add(r.GetName(i))
                        Next
                    End Using
                End Using
            Finally
                If bChiusa Then sel.Connection.Close()
            End Try
            Dim ins As New OleDbCommand("INSERT INTO [" & sTable & "] ([" & String.Join("], [", lCols) & "]) VALUES (" & String.Join(", ", lCols.Select(Function(c) "?")) & ")", sel.Connection)
            ins.SourceColumns = lCols
            Return ins
        End Function
    End Class

End Namespace
