' Stand-in for the Jet OLE DB provider (Microsoft.Jet.OLEDB.4.0): fills DataTables from SQLite with the column names and types Jet gives.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            If Not dataSet.Tables.Contains("Table") Then dataSet.Tables.Add("Table")
            Return Fill(dataSet.Tables("Table"))
        End Function

        ''' <summary>
        ''' Appends the rows of the SELECT to the table (adding the columns it lacks) as Unchanged
        ''' rows. A closed connection is opened and closed again; an open one is left open.
        ''' </summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim conn As OleDbConnection = SelectCommand.Connection
            Dim bChiusa As Boolean = conn IsNot Nothing AndAlso conn.State = ConnectionState.Closed
            If bChiusa Then conn.Open()
            Try
                Dim sNomi() As String
                Dim sTipi() As String
                Dim lRighe As New List(Of Object())
                Using cmd As SqliteCommand = SelectCommand.CreaComando()
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        Dim n As Integer = r.FieldCount
                        ReDim sNomi(n - 1)
                        ReDim sTipi(n - 1)
                        For i As Integer = 0 To n - 1
                            sNomi(i) = r.GetName(i)
                            sTipi(i) = r.GetDataTypeName(i)
                        Next
                        NomiJet(r, sNomi, SelectCommand.lAlias)
                        While r.Read()
                            Dim v(n - 1) As Object
                            For i As Integer = 0 To n - 1
                                If r.IsDBNull(i) Then
                                    v(i) = DBNull.Value
                                Else
                                    Try
                                        v(i) = r.GetValue(i)
                                    Catch ex As FormatException
                                        ' Text in a DATETIME column: read it as text and convert it below.
                                        v(i) = r.GetString(i)
                                    End Try
                                End If
                            Next
                            lRighe.Add(v)
                        End While
                    End Using
                End Using

                Dim cols(sNomi.Length - 1) As DataColumn
                For i As Integer = 0 To sNomi.Length - 1
                    Dim t As Type = JetTypes.TipoDichiarato(sTipi(i))
                    If t Is Nothing Then t = JetTypes.TipoDaiValori(lRighe, i)
                    For Each v As Object() In lRighe
                        v(i) = JetTypes.Converti(v(i), t)
                    Next
                    If dataTable.Columns.Contains(sNomi(i)) Then
                        cols(i) = dataTable.Columns(sNomi(i))
                    Else
                        cols(i) = dataTable.Columns.Add(sNomi(i), t)
                    End If
                Next
                ' Each fetched row is appended as a new row, unlike the public adapter, which
                ' merges incoming rows into existing rows with the same primary key when the table
                ' has one; here a repeated key makes Rows.Add throw.
                For Each v As Object() In lRighe
                    Dim row As DataRow = dataTable.NewRow()
                    For i As Integer = 0 To cols.Length - 1
                        row(cols(i)) = v(i)
                    Next
                    dataTable.Rows.Add(row)
                    row.AcceptChanges()
                Next
                Return lRighe.Count
            Finally
                If bChiusa Then conn.Close()
            End Try
        End Function

        ''' <summary>
        ''' Jet names a column that two tables of the SELECT share "TABLE.column", except the one
        ''' given that name with AS (taken as the last of them); other repeated names get a number,
        ''' as the ADO.NET adapters do.
        ''' </summary>
        Private Shared Sub NomiJet(ByVal r As SqliteDataReader, ByVal sNomi() As String, ByVal lAlias As HashSet(Of String))
            Dim dup As New List(Of Integer)
            For i As Integer = 0 To sNomi.Length - 1
                Dim bUltimo As Boolean = True
                Dim bDoppio As Boolean = False
                For j As Integer = 0 To sNomi.Length - 1
                    If i <> j AndAlso String.Equals(sNomi(i), sNomi(j), StringComparison.OrdinalIgnoreCase) Then
                        bDoppio = True
                        If j > i Then bUltimo = False
                    End If
                Next
                If bDoppio AndAlso Not (bUltimo AndAlso lAlias.Contains(sNomi(i))) Then dup.Add(i)
            Next
            If dup.Count > 0 Then
                Dim schema As DataTable = r.GetSchemaTable()
                For Each i As Integer In dup
                    Dim sTab As String = schema.Rows(i)("BaseTableName") & ""
                    Dim sCol As String = schema.Rows(i)("BaseColumnName") & ""
                    If sTab <> "" AndAlso sCol <> "" Then sNomi(i) = sTab & "." & sCol
                Next
            End If
            Dim visti As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To sNomi.Length - 1
                Dim sNome As String = sNomi(i)
                Dim k As Integer = 1
                While visti.Contains(sNome)
                    sNome = sNomi(i) & k
                    k += 1
                End While
                sNomi(i) = sNome
                visti.Add(sNome)
            Next
        End Sub

        ''' <summary>
        ''' Runs InsertCommand for each Added row of the first table, then accepts the row.
        ''' </summary>
        Public Function Update(ByVal dataSet As DataSet) As Integer
            Dim n As Integer = 0
            Dim conn As OleDbConnection = InsertCommand.Connection
            Dim bChiusa As Boolean = conn.State = ConnectionState.Closed
            If bChiusa Then conn.Open()
            Try
                ' Only Added rows of the first table are sent, and Modified or Deleted rows are
                ' left as they are; the public adapter works on the table named Table and runs
                ' UpdateCommand or DeleteCommand for those rows, throwing when the needed command
                ' is missing.
                For Each row As DataRow In dataSet.Tables(0).Rows
                    If row.RowState = DataRowState.Added Then
                        Using cmd As SqliteCommand = InsertCommand.CreaComando(row)
                            n += cmd.ExecuteNonQuery()
                        End Using
                        row.AcceptChanges()
                    End If
                Next
            Finally
                If bChiusa Then conn.Close()
            End Try
            Return n
        End Function
    End Class

End Namespace
