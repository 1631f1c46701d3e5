' Runs SQL against Jet (.mdb) databases through OLE DB, in two ways. The Query_* methods choose a
' file, reassign the connection string of one shared connection, retry the open a few times, run
' the statement and close the connection on every exit path. The Connection_* methods work on a
' connection the caller supplies, usually one returned open by OpenDBConnection, and leave opening
' and closing to that caller. Positional values reach the "?" markers through AggiungiParametri.
' Apart from OpenDBConnection, failures are logged through RegistraErrore with the SQL text and
' then rethrown.
Imports NORLEBEX.Generic
Imports System.Data
Imports System.Data.OleDb

Public Class ManageDB

    ''' <summary>
    ''' One connection used by OldDASM_Query_Select and every Query_* method. Each call overwrites
    ''' its ConnectionString, which OleDbConnection accepts only while closed, so each of these
    ''' methods closes it before returning. Calls must not overlap, because a second call would find
    ''' the connection in use.
    ''' </summary>
    Private Shared MyConn As New OleDbConnection
    ''' <summary>
    ''' Number of open attempts in the retry loops. With iTempoAttesa at 1000 ms, a database that
    ''' stays locked costs three failed opens, each followed by a one-second sleep, so about 3
    ''' seconds pass before the warning.
    ''' </summary>
    Private Shared iMaxTentativi As Int32 = 3
    ''' <summary>
    ''' Loop counter of the retry loops; being Shared, it belongs to the class and not to a single
    ''' call.
    ''' </summary>
    Private Shared iTentativi As Int32
    ''' <summary>
    ''' Milliseconds slept on the calling thread after each failed open.
    ''' </summary>
    Private Shared iTempoAttesa As Int32 = 1000

    ''' <summary>
    ''' Funzione di ritorno tabella
    ''' </summary>
    ''' <param name="sSql">Istruzione SQL</param>
    ''' <param name="sDBPath">Percorso del database</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OldDASM_Query_Select(ByVal sSql As String, ByVal sDBPath As String, ByRef MyDT As DataTable) As Boolean
        ' Opens the database at the full path given, without a password, and fills MyDT. Fill
        ' appends to the table passed in, so MyDT must already exist and any rows it holds are
        ' kept.
        Dim MyComm As New OleDbCommand
        Dim MyDA As New OleDbDataAdapter

        Try
            '===============================
            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                                        "Data Source=" & sDBPath
            '===============================
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            ' A timeout of 0 lets the command wait without limit; every method here sets it the
            ' same way.
            MyComm.CommandTimeout = 0
            MyComm.Connection = MyConn
            ' There is no retry here, unlike Query_Select, so a locked or missing file throws at
            ' once and goes to the Catch.
            MyComm.Connection.Open()

            MyDA.SelectCommand = MyComm
            MyDA.Fill(MyDT)
            MyConn.Close()
            Return True
        Catch ex As Exception
            ' Closing before logging leaves the shared connection ready for the next call; the
            ' Finally repeats the check for paths that leave without an exception.
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            ' The Catch fills Err, so Err.Number and Err.Description describe ex; the SQL text is
            ' appended for the log before the exception goes back to the caller.
            Call RegistraErrore(rifCodAzienda, "ManageDB", "OldDASM_Query_Select", Err.Number, Err.Description & " - " & sSql)
            Throw ex
        Finally
            '----------------------------------
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Copies the rows that selectSource returns on the source connection into the table read by
    ''' selectDestination on the destination connection. The command builder derives an INSERT from
    ''' selectDestination, so that query must read a single table. Its column names must also be
    ''' found among the source columns, because the values are taken from each row by name.
    ''' </summary>
    Public Shared Function CopyData(ByVal objDestConnection As OleDbConnection, ByVal objSourceConnection As OleDbConnection, ByVal selectSource As String, ByVal selectDestination As String, ByVal ParamArray valori() As Object)
        Dim myCmd As OleDbCommand
        Dim myData As DataSet
        Dim mySourceDataAdapter As OleDbDataAdapter
        Dim myRow As DataRow

        Try
            myCmd = New OleDbCommand(selectSource, objSourceConnection)
            ' The values fill the "?" markers of selectSource only; the destination query gets
            ' none.
            AggiungiParametri(myCmd, valori)
            mySourceDataAdapter = New OleDbDataAdapter(myCmd)
            myData = New DataSet()

            ' Fill opens a closed source connection for the call and closes it again; an open one
            ' is left open.
            mySourceDataAdapter.Fill(myData)

            ' Create a DataAdapter to update the destination database.
            For Each myRow In myData.Tables(0).Rows
                ' Fill leaves rows Unchanged, which Update would skip, so each row is marked as
                ' added. Update inserts the rows in that state and then accepts them, so each pass
                ' sends only the row just marked and earlier rows are not inserted again.
                myRow.SetAdded()

                ' The destination adapter, builder and INSERT command are rebuilt for every row.
                ' Update(myData) works on the table that Fill named "Table", which is also the
                ' table name the new adapter maps by default.
                Dim myDestinationCommand As New OleDbCommand(selectDestination, objDestConnection)
                Dim myDestinationDataAdapter As New OleDbDataAdapter(myDestinationCommand)

                Dim myMyCommandBuilder As New OleDbCommandBuilder(myDestinationDataAdapter)

                myDestinationDataAdapter.InsertCommand = myMyCommandBuilder.GetInsertCommand()

                ' Update the destination database with the row.
                myDestinationDataAdapter.Update(myData)
            Next myRow

            Return True
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, "ManageDB", "CopyData", Err.Number, Err.Description & " - " & sSQL)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Funzione di ritorno tabella
    ''' </summary>
    ''' <param name="sSql">Istruzione SQL</param>
    ''' <param name="sPosGarleria">Posizione del database</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Query_Select(ByVal sSql As String, ByVal sPosGarleria As String, ByRef MyDT As DataTable, ByVal ParamArray valori() As Object) As Boolean
        ' Reads from the database chosen by sPosGarleria, opened with a password, binding valori
        ' to the "?" markers and retrying the open. It returns True after a fill and False when no
        ' open attempt succeeds. Errors after the open are logged and rethrown.
        Dim MyComm As New OleDbCommand
        Dim MyDA As New OleDbDataAdapter

        Try
            Dim sDBPath As String
            sDBPath = GetLocazioneDB()
            ' With an empty sPosGarleria the registry database is used. Otherwise the file name is
            ' built, for example "12" and rifTipoRAI "A" give "dbDASM12A.mdb". GetLocazioneDB must
            ' end with a path separator because nothing is inserted between the parts.
            If sPosGarleria = "" Then
                sDBPath += GetNomeDBregistro()
            Else
                sDBPath += "dbDASM" & sPosGarleria & rifTipoRAI & ".mdb"
            End If

            '===============================
            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                "Data Source=" & sDBPath & _
                ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            '===============================
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            AggiungiParametri(MyComm, valori)
            MyComm.CommandTimeout = 0
            MyComm.Connection = MyConn
            '--------------------------------------------
            For iTentativi = 1 To iMaxTentativi
                Try
                    MyComm.Connection.Open()
                    Exit For
                Catch ex As Exception
                    ' Each failed attempt shows its message before the pause, so a locked file can
                    ' raise three dialogs before the warning below.
                    MessageBox.Show(ex.Message)
                    Threading.Thread.Sleep(iTempoAttesa)
                End Try
            Next
            '--------------------------------------------
            If MyComm.Connection.State <> ConnectionState.Open Then
                ' Once every attempt has failed, the user is warned and Exit Function returns the
                ' Boolean default, False, without running the query; the Finally still runs.
                MessageBox.Show("Archivio già in uso. Ritentare l'operazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Function
            End If

            MyDA.SelectCommand = MyComm
            ' Fill leaves an already open connection open, so the Close that follows is what
            ' releases it.
            MyDA.Fill(MyDT)
            MyConn.Close()
            Return True
        Catch ex As Exception
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Query_Select", Err.Number, Err.Description & " - " & sSql)
            Throw ex
        Finally
            '----------------------------------
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Funzione di ritorno tabella
    ''' </summary>
    ''' <param name="sSql">Istruzione SQL</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Query_Select_Template(ByVal sSql As String, ByRef MyDT As DataTable) As Boolean
        ' Reads from the fixed base database in the Template folder under the application path,
        ' which must therefore end with a separator. The path does not depend on GetLocazioneDB or
        ' sPosGarleria, there is no retry and no values are bound.
        Dim MyComm As New OleDbCommand
        Dim MyDA As New OleDbDataAdapter
        Try
            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                "Data Source=" & GetApplicationPath() & "Template\dbNORLEBEXBase.mdb" & _
                ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            '===============================
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            MyComm.CommandTimeout = 0
            MyComm.Connection = MyConn
            MyComm.Connection.Open()

            MyDA.SelectCommand = MyComm
            MyDA.Fill(MyDT)
            MyConn.Close()
            Return True
        Catch ex As Exception
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Query_Select_Template", Err.Number, Err.Description & " - " & sSql)
            Throw ex
        Finally
            '----------------------------------
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Esegue delle query generiche
    ''' </summary>
    ''' <param name="sSql">Istruzione Sql</param>
    ''' <remarks></remarks>
    Public Shared Function Query_Execute(ByVal sSql As String, ByVal sPosGarleria As String, Optional bRegistraErrore As Boolean = True, Optional ByVal valori() As Object = Nothing) As Boolean
        ' Runs one statement that returns no rows against the same file Query_Select would pick
        ' for sPosGarleria. valori is an ordinary optional array, not a ParamArray, so values must
        ' be passed as one array. With bRegistraErrore False a failure is still rethrown; only the
        ' log entry is skipped.
        Dim MyComm As New OleDbCommand

        Try
            Dim sDBPath As String
            sDBPath = GetLocazioneDB()
            If sPosGarleria = "" Then
                sDBPath += GetNomeDBregistro()
            Else
                sDBPath += "dbDASM" & sPosGarleria & rifTipoRAI & ".mdb"
            End If

            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                "Data Source=" & sDBPath & _
                ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            MyComm.CommandTimeout = 0
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            AggiungiParametri(MyComm, valori)
            MyComm.Connection = MyConn
            '--------------------------------------------
            For iTentativi = 1 To iMaxTentativi
                Try
                    MyComm.Connection.Open()
                    Exit For
                Catch ex As Exception
                    ' Unlike Query_Select, failed attempts here pause silently; only the final
                    ' warning is shown.
                    Threading.Thread.Sleep(iTempoAttesa)
                End Try
            Next
            '--------------------------------------------
            If MyComm.Connection.State <> ConnectionState.Open Then
                MessageBox.Show("Archivio già in uso. Ritentare l'operazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Returns False without running the statement, so nothing has been changed.
                Exit Function
            End If


            ' The affected-row count is discarded, so True means only that no exception was
            ' raised.
            MyComm.ExecuteNonQuery()
            MyConn.Close()
            Return True
        Catch ex As Exception
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            If bRegistraErrore = True Then
                Call RegistraErrore(rifCodAzienda, "ManageDB", "Query_Execute", Err.Number, Err.Description & " - " & sSql)
            End If
            Throw ex
        Finally
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Esecuzione in transazione delle query
    ''' </summary>
    ''' <param name="sSql">Array di stringhe contenente le query da eseguire</param>
    ''' <remarks></remarks>
    Public Shared Function Query_Execute_Trans(ByVal sSql() As String, ByVal sPosGarleria As String, Optional ByVal valori()() As Object = Nothing) As Boolean
        ' Runs a batch of statements inside one transaction, so the non-empty statements either
        ' commit together or are all rolled back at the first failure. valori, when given, holds
        ' one value array per statement at the same index, must be at least as long as sSql, and
        ' may have Nothing entries. Example: sSql {"INSERT ... (?)", "", "UPDATE ..."} with valori
        ' {{1}, Nothing, Nothing} runs the first statement with 1, skips the second and runs the
        ' third with no values.
        Dim iQuery As Int32
        ' MyTrans stays Nothing until BeginTransaction, and the Catch relies on that to skip the
        ' rollback when the open or the begin fails.
        Dim MyTrans As OleDb.OleDbTransaction
        '--------------------------------------------------
        Dim MyComm As OleDbCommand
        '--------------------------------------------------
        Try
            Dim sDBPath As String
            sDBPath = GetLocazioneDB()
            If sPosGarleria = "" Then
                sDBPath += GetNomeDBregistro()
            Else
                sDBPath += "dbDASM" & sPosGarleria & rifTipoRAI & ".mdb"
            End If

            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                "Data Source=" & sDBPath & _
                ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            '--------------------------------------------
            For iTentativi = 1 To iMaxTentativi
                Try
                    MyConn.Open()
                    Exit For
                Catch ex As Exception
                    Threading.Thread.Sleep(iTempoAttesa)
                End Try
            Next
            '--------------------------------------------
            If MyConn.State <> ConnectionState.Open Then
                MessageBox.Show("Archivio già in uso. Ritentare l'operazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Returns False before any transaction starts, so nothing of the batch is written.
                Exit Function
            End If

            MyTrans = MyConn.BeginTransaction()

            For iQuery = 0 To sSQL.Length - 1
                ' Empty entries are skipped but still use up their index, which keeps sSql and
                ' valori aligned.
                If sSQL(iQuery) <> "" Then
                    MyComm = New OleDbCommand()
                    MyComm.CommandTimeout = 0
                    MyComm.CommandType = CommandType.Text
                    MyComm.CommandText = sSQL(iQuery)
                    If valori IsNot Nothing Then AggiungiParametri(MyComm, valori(iQuery))
                    MyComm.Connection = MyConn
                    ' A command run on a connection with a pending local transaction must be
                    ' enlisted in it, or ExecuteNonQuery throws.
                    MyComm.Transaction = MyTrans
                    MyComm.ExecuteNonQuery()
                End If
            Next

            MyTrans.Commit()
            MyConn.Close()

            Return True
        Catch ex As Exception
            ' The rollback must come before the Close below, because it needs the open connection.
            If MyTrans IsNot Nothing Then MyTrans.Rollback()
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            ' iQuery still holds the index of the failing statement, so the log shows that
            ' statement's text; past the array's end (a failed commit) it shows none.
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Query_Execute_Trans", Err.Number, Err.Description & " - " & If(iQuery < sSQL.Length, sSQL(iQuery), ""))
            ''mi pare sia giusto creare ambulatorialmente
            ''l'indice. Forse  bisogna farlo in automatico ma per ora va bene così
            ''2010/05/10
            ''in questo modo l'indice deve essere creato solo la prima volta, altrimenti va in
            ''errore (versione 05.05.07)

            If GetAppVersion() = "05.05.07" Then
                ' This runs only when the application version matches the value tested above and
                ' the statement at index 119 or 121 failed. It then creates the matching unique
                ' primary index through Query_Execute, with rifCodAzienda as the database
                ' selector. The original exception is still rethrown afterwards and nothing of the
                ' batch has been kept.
                Try
                    If iQuery = 119 Then
                        ' Query_Execute reuses the shared connection, which the Catch has just
                        ' closed, so its connection string can be replaced.
                        Query_Execute("CREATE UNIQUE INDEX Cod_credito ON CREDITI (Cod_credito, idCredito) With PRIMARY", rifCodAzienda)
                        MessageBox.Show("Generato indice Crediti", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    If iQuery = 121 Then
                        Query_Execute("CREATE UNIQUE INDEX PrimaryKey ON CREDITI_M (Cod_credito, Mese_Comp, Anno_Comp, id_Periodo) With PRIMARY", rifCodAzienda)
                        MessageBox.Show("Generato indice Crediti_m", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Catch ex2 As Exception
                    ' An error while creating the index replaces the original exception in what
                    ' the caller receives.
                    Throw ex2
                End Try
            End If

            Throw ex

        Finally
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Esecuzione in transazione delle query per DB MDB periodi ereditati
    ''' </summary>
    ''' <param name="sSql">Array di stringhe contenente le query da eseguire</param>
    ''' <remarks></remarks>
    Public Shared Function Query_Execute_Trans_MDBPeriodo(ByVal sSql() As String, ByVal sDBPath As String, Optional ByVal valori()() As Object = Nothing) As Boolean
        ' Runs the same transaction batch as Query_Execute_Trans, but on an explicit file path
        ' with a single open attempt. A locked file therefore raises at once and is logged and
        ' rethrown instead of being shown as a warning. If the open fails, iQuery is still 0, so
        ' the log shows the first statement.
        Dim iQuery As Int32
        Dim MyTrans As OleDb.OleDbTransaction
        '--------------------------------------------------
        Dim MyComm As OleDbCommand
        '--------------------------------------------------
        Try

            MyConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                "Data Source=" & sDBPath & _
                ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            '--------------------------------------------
            MyConn.Open()
            '--------------------------------------------
            MyTrans = MyConn.BeginTransaction()

            For iQuery = 0 To sSQL.Length - 1
                If sSQL(iQuery) <> "" Then
                    MyComm = New OleDbCommand()
                    MyComm.CommandTimeout = 0
                    MyComm.CommandType = CommandType.Text
                    MyComm.CommandText = sSQL(iQuery)
                    If valori IsNot Nothing Then AggiungiParametri(MyComm, valori(iQuery))
                    MyComm.Connection = MyConn
                    MyComm.Transaction = MyTrans
                    MyComm.ExecuteNonQuery()
                End If
            Next

            MyTrans.Commit()
            MyConn.Close()

            Return True
        Catch ex As Exception
            ' The Catch follows the same order as Query_Execute_Trans: roll back while the
            ' connection is still open, close it, then log the failing statement.
            If MyTrans IsNot Nothing Then MyTrans.Rollback()
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Query_Execute_Trans_MDBPeriodo", Err.Number, Err.Description & " - " & If(iQuery < sSQL.Length, sSQL(iQuery), ""))
            Throw ex

        Finally
            '----------------------------------
            If MyConn.State <> ConnectionState.Closed Then MyConn.Close()
        End Try
    End Function

    'OLD DASM
    ''' <summary>
    ''' Crea un oggeto connessione passato: al runtime sposto la connessione nella generic
    ''' </summary>
    ''' <param name="sPosGarleria"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OpenDBConnection(ByVal sPosGarleria As String) As System.Data.OleDb.OleDbConnection
        ' Builds the same path and password connection string as Query_Select, but on a new
        ' connection separate from the shared one. It opens that connection once and hands it back
        ' open, and the caller owns it and must close it. It can be passed to the Connection_*
        ' methods to run several statements without reopening. Failures are rethrown without
        ' logging.
        Dim objConnection As System.Data.OleDb.OleDbConnection
        Dim sDBPath As String

        objConnection = New System.Data.OleDb.OleDbConnection

        Try
            sDBPath = GetLocazioneDB()
            If sPosGarleria = "" Then
                sDBPath += GetNomeDBregistro()
            Else
                sDBPath += "dbDASM" & sPosGarleria & rifTipoRAI & ".mdb"
            End If
            '===============================


            objConnection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Mode=Share Deny None;" & _
                                                                  "Data Source=" & sDBPath & _
                                                                  ";Persist Security Info=True;Jet OLEDB:Database Password=YOUR_DB_PASSWORD"

            '===============================
            objConnection.Open()
            Return objConnection
        Catch ex As Exception
            If objConnection.State <> ConnectionState.Closed Then objConnection.Close()
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Esegue una query restituendo un dataTable utilizzando l'oggetto passato
    ''' </summary>
    ''' <param name="sSql"></param>
    ''' <param name="MyDT"></param>
    ''' <param name="objConnection"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Connection_Select(ByVal sSql As String, ByVal objConnection As System.Data.OleDb.OleDbConnection, ByRef MyDT As DataTable, ByVal ParamArray valori() As Object) As Boolean
        ' Runs a query on the caller's connection without managing it: Fill opens a closed
        ' connection for the call and closes it again, and leaves an open one open. Rows are
        ' appended to MyDT.
        Dim MyComm As New OleDbCommand
        Dim MyDA As New OleDbDataAdapter

        Try
            '===============================
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            AggiungiParametri(MyComm, valori)
            MyComm.CommandTimeout = 0
            MyComm.Connection = objConnection

            MyDA.SelectCommand = MyComm
            MyDA.Fill(MyDT)
            Return True
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Connection_Select", Err.Number, Err.Description & " - " & sSql)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Esegue una query senza che ci sia tornato un datatable
    ''' </summary>
    ''' <param name="sSql"></param>
    ''' <param name="nRec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Connection_Execute(ByVal sSql As String, ByVal objConnection As System.Data.OleDb.OleDbConnection, Optional ByRef nRec As Int32 = 0) As Boolean
        ' Runs one statement on the caller's connection, which must already be open because
        ' ExecuteNonQuery does not open it. nRec receives the affected-row count, for example 3
        ' after an UPDATE that touches three records. No values are bound, so the text must carry
        ' its values inline and have no "?" markers.
        Dim MyComm As New OleDbCommand

        '===============================
        Try
            '===============================
            MyComm.CommandTimeout = 0
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = sSql
            MyComm.Connection = objConnection

            nRec = MyComm.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Connection_Execute", Err.Number, Err.Description & " - " & sSql)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Esecuzione in transazione delle query
    ''' </summary>
    ''' <param name="sSql">Array di stringhe contenente le query da eseguire</param>
    ''' <remarks></remarks>
    Public Shared Function Connection_Execute_Trans(ByVal sSql() As String, ByVal objConnection As System.Data.OleDb.OleDbConnection, Optional ByVal valori()() As Object = Nothing) As Boolean
        ' Runs a transaction batch on the caller's connection, which must be open and is left open
        ' after the commit or the rollback. sSql and valori stay aligned by index as in
        ' Query_Execute_Trans.
        Dim MyTrans As OleDb.OleDbTransaction
        Dim iQuery As Int32
        '--------------------------------------------------
        Dim MyComm As OleDbCommand
        '--------------------------------------------------
        Try
            MyTrans = objConnection.BeginTransaction()

            For iQuery = 0 To sSQL.Length - 1
                If sSQL(iQuery) <> "" Then
                    MyComm = New OleDbCommand()
                    MyComm.CommandTimeout = 0
                    MyComm.CommandType = CommandType.Text
                    MyComm.CommandText = sSQL(iQuery)
                    If valori IsNot Nothing Then AggiungiParametri(MyComm, valori(iQuery))
                    MyComm.Connection = objConnection
                    MyComm.Transaction = MyTrans
                    MyComm.ExecuteNonQuery()
                End If
            Next

            MyTrans.Commit()

            Return True
        Catch ex As Exception
            ' The rollback leaves the connection open; closing it remains the caller's task.
            If MyTrans IsNot Nothing Then MyTrans.Rollback()
            Call RegistraErrore(rifCodAzienda, "ManageDB", "Connection_Execute_Trans", Err.Number, Err.Description & " - " & If(iQuery < sSQL.Length, sSQL(iQuery), ""))
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Gives the "?" markers of the statement their values, in order. Nothing gives none.
    ''' </summary>
    Private Shared Sub AggiungiParametri(ByVal MyComm As OleDbCommand, ByVal valori() As Object)
        ' A Nothing array, from Query_Execute's default or a Nothing entry of a batch, binds no
        ' values; an empty ParamArray binds none either, because the loop does not run.
        If valori Is Nothing Then Exit Sub
        ' OLE DB matches parameters by position and ignores the "?" name, and AddWithValue infers
        ' each parameter's type from the value's .NET type. A Long outside the Int32 range, for
        ' example 3000000000L, makes CInt raise an OverflowException.
        For Each valore As Object In valori
            ' A Jet Long Integer has 32 bits, and Jet takes no 64-bit parameter.
            MyComm.Parameters.AddWithValue("?", If(TypeOf valore Is Long, CInt(valore), valore))
        Next
    End Sub
End Class
