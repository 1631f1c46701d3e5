''' <summary>
''' Brings an existing archive up to the current schema by queuing versioned DDL and data statements
''' into one string array, running them in one batch and then stamping the new version. UpdateDB
''' calls each private UpdateNNNNN step whose threshold is above the stored version. Each step
''' resizes the shared sSQLTrans field with ReDim Preserve and fills its own fixed index range, so
''' the steps must run in ascending order. When any step ran, AggiornaTabelleBase first checks that
''' the application and Azienda versions match, then appends statements from index 52 that refresh
''' seven base tables from rows read through Query_Select_Template. The array is then passed to
''' Query_Execute_Trans, and AggiornaVersioneArchivi writes the application version into Azienda and
''' VERSIONE.
''' </summary>
Public Class AggiornamentiArchvio

    ''' <summary>
    ''' Statement buffer shared by UpdateDB, the step methods and AggiornaTabelleBase. The fixed
    ''' slots are 0-10 (50509), 11-13 (50601), 14-15 (50602), 16-19 (50603) and 20-51 (60000), and
    ''' base-table statements follow from 52. Slots of skipped steps stay Nothing, and the field is
    ''' not cleared between calls to UpdateDB.
    ''' </summary>
    Private sSQLTrans() As String
    ''' <summary>
    ''' True once any version step has queued statements; it alone decides whether
    ''' AggiornaTabelleBase runs.
    ''' </summary>
    Private flAggiornaTabelle As Boolean

    Public Function UpdateDB(ByVal iDBVersion As Integer)
        Try

            flAggiornaTabelle = False

            ' Each threshold is tested on its own against the same iDBVersion, so every step above
            ' the stored version runs, lowest first. Example: iDBVersion = 50601 skips the first
            ' two steps and runs Update50602, Update50603 and Update60000, leaving slots 0 to 13
            ' as Nothing. Ascending order matters because each ReDim Preserve sets the upper
            ' bound, and a smaller bound applied after a larger one would cut off statements
            ' already queued.
            If iDBVersion < 50509 Then
                Update50509()
                flAggiornaTabelle = True
            End If

            If iDBVersion < 50601 Then
                Update50601()
                flAggiornaTabelle = True
            End If

            If iDBVersion < 50602 Then
                Update50602()
                flAggiornaTabelle = True
            End If

            If iDBVersion < 50603 Then
                Update50603()
                flAggiornaTabelle = True
            End If

            If iDBVersion < 60000 Then
                Update60000()
                flAggiornaTabelle = True
            End If

            If iDBVersion < 60001 Then
            End If

            ' Base tables are refreshed only in a run that also upgraded the schema; an archive at
            ' or above every threshold gets no base-table statements here.
            If flAggiornaTabelle = True Then
                ' The literal 51 makes the first template statement land at index 52, after the
                ' schema slots 0 to 51. Because a literal is passed, only the array grows here; no
                ' count comes back to this method.
                If AggiornaTabelleBase(True, 51, sSQLTrans) = False Then
                    ' End stops the process at once, so nothing queued is executed and the version
                    ' is not stamped. AggiornaTabelleBase returns False only when its version
                    ' check fails.
                    Attesa("Chiusura")
                    End
                End If
            End If

            ' On a fresh instance where no step ran, sSQLTrans is still Nothing and this guard
            ' skips execution.
            If Not (sSQLTrans Is Nothing) Then
                If sSQLTrans.Length > 0 Then
                    ' The whole queue, schema steps first and then base tables, is handed over in
                    ' one call against the rifCodAzienda archive.
                    Query_Execute_Trans(sSQLTrans, rifCodAzienda)
                End If
            End If

            ' Runs on every call, even when nothing was queued. Because it follows the batch, an
            ' exception from Query_Execute_Trans leaves the old version in place.
            AggiornaVersioneArchivi(GetAppVersion())

            ' Executed every time UpdateDB runs, not only during an upgrade, so every STORICO_DIP
            ' row gets idRegioneDl104 = 0 on each call.
            sSQL = "UPDATE STORICO_DIP set idRegioneDl104 = 0"
            Query_Execute(sSQL, rifCodAzienda, True)

        Catch ex As Exception
            ' A failure in any step, in the base-table refresh or in a query reaches the caller,
            ' and the statements after that point are not run.
            Throw ex
        End Try
    End Function

    Private Sub Update50509()
        Try
            ' Upper bound 10 gives this step slots 0 to 10.
            ReDim Preserve sSQLTrans(10)

            ' m_Infortuni per la tabella WCOMP
            sSQLTrans(0) = "ALTER TABLE WCOMP ADD COLUMN m_Infortuni integer"
            ' Each ADD COLUMN is followed by an UPDATE so rows already present get a value in the
            ' new column instead of Null.
            sSQLTrans(1) = "UPDATE WCOMP set m_Infortuni = 0"

            ' m_Infortuni per la tabella WRDIP
            sSQLTrans(2) = "ALTER TABLE WRDIP ADD COLUMN m_Infortuni integer"
            sSQLTrans(3) = "UPDATE WRDIP set m_Infortuni = 0"

            ' c_Infortuni per la tabella WRDIP
            sSQLTrans(4) = "ALTER TABLE WRDIP ADD COLUMN c_Infortuni Double"
            sSQLTrans(5) = "UPDATE WRDIP set c_Infortuni = 0"

            ' tRec per la tabella WRDIP
            sSQLTrans(6) = "ALTER TABLE WRDIP ADD COLUMN tRec text(1)"
            sSQLTrans(7) = "UPDATE WRDIP set tRec = 'C'"

            ' idCompenso per la tabella WRDIP
            sSQLTrans(8) = "ALTER TABLE WRDIP ADD COLUMN idCompenso long"
            sSQLTrans(9) = "UPDATE WRDIP set idCompenso = 0"

            ' Creazione tabella WMESII
            sSQLTrans(10) = "Create table WMESII (id_Compenso long, Mese_inf integer, Anno_inf integer)"

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub Update50601()
        Try
            ' Grows to 13 while keeping slots 0 to 10; if Update50509 was skipped, those slots are
            ' Nothing.
            ReDim Preserve sSQLTrans(13)

            ' Creazione tabelle per gestione eventi GS
            sSQLTrans(11) = " CREATE TABLE EVENTI_GS ("
            ' Each CREATE TABLE is built by concatenation inside one slot, so it stays a single
            ' statement in the batch.
            sSQLTrans(11) += "Id_Periodo long NOT NULL,"
            sSQLTrans(11) += "Id_Evento AUTOINCREMENT, "
            sSQLTrans(11) += "Id_Dipendente long NOT NULL,"
            sSQLTrans(11) += "Data_inizio_c text(10), "
            sSQLTrans(11) += "Data_fine_c text(10), "
            sSQLTrans(11) += "Data_fine_a text(10), "
            sSQLTrans(11) += "Cod_evento text(3)"
            sSQLTrans(11) += ");"

            sSQLTrans(12) = " CREATE TABLE TAB_EVENTIGS ("
            sSQLTrans(12) += "Cod_evento text(3), "
            sSQLTrans(12) += "Des_evento text(50) "
            sSQLTrans(12) += ");"

            sSQLTrans(13) = " CREATE TABLE RAPPORTI ("
            sSQLTrans(13) += "Id_Dipendente long, "
            sSQLTrans(13) += "Data_inizio date, "
            sSQLTrans(13) += "Data_fine date "
            sSQLTrans(13) += ");"

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub Update50602()
        Try
            ReDim Preserve sSQLTrans(15)

            ' Slot 14 holds an empty string rather than a statement; this step's table is in slot
            ' 15.
            sSQLTrans(14) = ""

            ' Creazione tabella per i contratti GS
            sSQLTrans(15) = " CREATE TABLE CONTRATTI_GS ("
            sSQLTrans(15) += "Id_Dipendente long, "
            sSQLTrans(15) += "Id_Evento long, "
            sSQLTrans(15) += "Data_inizio date, "
            sSQLTrans(15) += "Data_fine date "
            sSQLTrans(15) += ");"

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub Update50603()
        Try
            ' Slots 16 to 19 add the new EVENTI_GS column, then drop CONTRATTI_GS (18) and
            ' re-create it (19) with TipoImpiego and text(10) dates. When Update50602 also ran in
            ' this call, slot 15 creates the table earlier in the same batch, before the drop.
            ReDim Preserve sSQLTrans(19)

            ' Aggiunta della colonna TipoImpiego nella tabella eventi_GS
            sSQLTrans(16) = "ALTER TABLE EVENTI_GS ADD COLUMN  TipoImpiego text(1) not null"
            sSQLTrans(17) = "UPDATE EVENTI_GS  set TipoImpiego = 'D'"

            ' Aggiornamento tabella CONTRATTI_GS
            sSQLTrans(18) = " DROP TABLE CONTRATTI_GS"

            ' Creazione tabella per i contratti GS
            sSQLTrans(19) = " CREATE TABLE CONTRATTI_GS ("
            sSQLTrans(19) += "Id_Dipendente long, "
            sSQLTrans(19) += "Id_Evento long, "
            sSQLTrans(19) += "TipoImpiego text(1), "
            sSQLTrans(19) += "Data_inizio text(10), "
            sSQLTrans(19) += "Data_fine text(10) "
            sSQLTrans(19) += ");"

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub Update60000()

        Try
            ' Upper bound 51 is the last schema slot; UpdateDB passes 51 to AggiornaTabelleBase so
            ' base-table statements start right after.
            ReDim Preserve sSQLTrans(51)

            ' Delete Tabelle obsolete

            sSQLTrans(49) = "DROP TABLE ACCORDI_IS"
            sSQLTrans(50) = "DROP TABLE ConguaglioContrAgg"
            sSQLTrans(51) = "DROP TABLE CREDITI"
            ' Slots 20 to 48 are filled after 49 to 51 were assigned above. The array index, not
            ' the order of assignment, sets each DROP's place in the batch, so ACCORDI_IS,
            ' ConguaglioContrAgg and CREDITI come after TabCDALI.
            sSQLTrans(20) = "DROP TABLE CREDITI_G"
            sSQLTrans(21) = "DROP TABLE CREDITI_M"
            sSQLTrans(22) = "DROP TABLE DEBITI"
            sSQLTrans(23) = "DROP TABLE DEBITI_G"
            sSQLTrans(24) = "DROP TABLE DEBITI_M"
            sSQLTrans(25) = "DROP TABLE EVENTI"
            sSQLTrans(26) = "DROP TABLE RECUPERI_IS"
            sSQLTrans(27) = "DROP TABLE RETRIBUZIONI"
            sSQLTrans(28) = "DROP TABLE RICHIESTE_L17820"
            sSQLTrans(29) = "DROP TABLE STORICO_TFR"
            sSQLTrans(30) = "DROP TABLE TAB_ALIQUOTE"
            sSQLTrans(31) = "DROP TABLE TAB_CASAGIT"
            sSQLTrans(32) = "DROP TABLE TAB_CATPROF"
            sSQLTrans(33) = "DROP TABLE TAB_CONTR_SETT"
            sSQLTrans(34) = "DROP TABLE TAB_CREDITI"
            sSQLTrans(35) = "DROP TABLE TAB_DEBITI"
            sSQLTrans(36) = "DROP TABLE TAB_EVENTI"
            sSQLTrans(37) = "DROP TABLE TAB_L17820"
            sSQLTrans(38) = "DROP TABLE TAB_L19014"
            sSQLTrans(39) = "DROP TABLE TAB_L43892"
            sSQLTrans(40) = "DROP TABLE TAB_MASSIS"
            sSQLTrans(41) = "DROP TABLE TAB_MINIMI"
            sSQLTrans(42) = "DROP TABLE TAB_QUALIFICA"
            sSQLTrans(43) = "DROP TABLE TAB_REGIONI"
            sSQLTrans(44) = "DROP TABLE TAB_RET_CONV"
            sSQLTrans(45) = "DROP TABLE TAB_SGRAVI"
            sSQLTrans(46) = "DROP TABLE TAB_STAT2EVEN"
            sSQLTrans(47) = "DROP TABLE TAB_STATUS"
            sSQLTrans(48) = "DROP TABLE TabCDALI"

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the full version string to Azienda through rifCodAzienda and its three dot-separated
    ''' parts to VERSIONE. Example: "6.0.1" gives Versione '6.0.1', Major 6, Minor 0, Revision 1. A
    ''' string with fewer than three parts makes the Split index throw IndexOutOfRangeException, and
    ''' a non-numeric part makes CInt throw.
    ''' </summary>
    Private Sub AggiornaVersioneArchivi(ByVal sNewVersion As String)
        Try
            sSQL = "UPDATE Azienda set "
            sSQL += "Versione = '" & sNewVersion & "'"

            Query_Execute(sSQL, rifCodAzienda, True)

            sSQL = "UPDATE VERSIONE set "
            sSQL += "Major = " & CInt(sNewVersion.Split(New Char() {"."c})(0))
            sSQL += ",Minor = " & CInt(sNewVersion.Split(New Char() {"."c})(1))
            sSQL += ",Revision = " & CInt(sNewVersion.Split(New Char() {"."c})(2))

            Query_Execute(sSQL, "", False)


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' iSQLTrans is the index of the last filled slot. It is advanced by one before every
    ''' statement, and ReDim Preserve grows sSQLTrans to match, so on return it holds the new last
    ''' index. Example: called with 51 and a TabWARP of 3 rows, TabWARP statements go to 52-54 and
    ''' the TabWDALI Delete to 55. Returns False only on a version mismatch with pControlla True;
    ''' otherwise it returns True or throws.
    ''' </summary>
    Public Function AggiornaTabelleBase(ByVal pControlla As Boolean, ByRef iSQLTrans As Long, ByRef sSQLTrans() As String) As Boolean

        ' Shown as "n di 7" in the progress message; it matches the seven table sections below and
        ' must change with them.
        Dim sNumeroTabelleAggiornate As String = "7"
        Dim iNumTabellaCorrente As Integer = 0

        Dim iCont As Integer
        Dim tbWARP As DataTable
        Dim tbTMP As DataTable
        Dim tbWDALI As DataTable
        Dim tbWAssAli As DataTable
        Dim tbWMax As DataTable
        Dim tbWQUAL As DataTable
        Dim tbWVALI As DataTable
        Dim tbTAB_EVENTIGS As DataTable

        Try

            ' With pControlla False the version check is skipped and the refresh is queued
            ' whatever version the archive holds.
            If pControlla = True Then

                ' Controllo per evitare di aggiornare gli archivi con il programma errato
                Dim dtControllo As New DataTable
                sSQL = "Select Versione from Azienda"
                Query_Select_Template(sSQL, dtControllo)

                ' Dots are stripped before CInt, so "6.0.1" becomes 601 on both sides, and only
                ' equality is tested. Versione is read from the first Azienda row, and an empty
                ' result makes Rows(0) throw.
                Dim numeroVersione As Integer = CInt(GetAppVersion().Replace(".", ""))
                Dim numeroVersioneDB As Integer = CInt(dtControllo.Rows(0)("Versione").ToString().Replace(".", ""))

                ' A mismatch shows an error and returns before anything is queued, leaving
                ' iSQLTrans and sSQLTrans unchanged.
                If numeroVersione <> numeroVersioneDB Then
                    MessageBox.Show("Versioni incongruenti tra applicazione ed archivio di base." & vbLf & _
                                    "Impossibile effettuare l'aggiornamento", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

            End If

            iCont = 0

            ' Tabella WARP
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbWARP = New DataTable
            sSQL = "Select * from TabWARP "
            Query_Select_Template(sSQL, tbWARP)

            tbTMP = New DataTable
            ' For each template code, the target table is queried through Query_Select with
            ' rifCodAzienda. A missing code queues an Insert; an existing one queues an Update of
            ' Descrizione only. Target rows whose code is absent from the template are left as
            ' they are.
            For iCont = 0 To tbWARP.Rows.Count - 1
                ' Emptied before each lookup so Rows.Count reflects only the current code.
                tbTMP.Clear()
                sSQL = "Select * from TabWARP where "
                sSQL += "Cod_ARP = " & tbWARP.Rows(iCont)("Cod_ARP")
                Query_Select(sSQL, rifCodAzienda, tbTMP)

                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)

                If tbTMP.Rows.Count = 0 Then
                    sSQLTrans(iSQLTrans) = "Insert into TabWARP ("
                    sSQLTrans(iSQLTrans) += "Cod_ARP, "
                    sSQLTrans(iSQLTrans) += "Descrizione) "
                    sSQLTrans(iSQLTrans) += "Values "
                    sSQLTrans(iSQLTrans) += "(" & tbWARP.Rows(iCont)("Cod_ARP")
                    sSQLTrans(iSQLTrans) += ",'" & Apice(tbWARP.Rows(iCont)("Descrizione"))
                    sSQLTrans(iSQLTrans) += "')"
                Else
                    sSQLTrans(iSQLTrans) = "Update TabWARP set "
                    sSQLTrans(iSQLTrans) += "Descrizione = '" & Apice(tbWARP.Rows(iCont)("Descrizione"))
                    sSQLTrans(iSQLTrans) += "' where Cod_ARP = " & tbWARP.Rows(iCont)("Cod_ARP")
                End If
            Next

            ' Tabella WDALI
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")
            tbWDALI = New DataTable
            sSQL = "Select * from TabWDALI "
            Query_Select_Template(sSQL, tbWDALI)

            ' One Delete of the whole table is queued ahead of the inserts, so the target ends up
            ' holding exactly the template rows. An empty template queues only the Delete and
            ' leaves the table empty.
            iSQLTrans += 1
            ReDim Preserve sSQLTrans(iSQLTrans)
            sSQLTrans(iSQLTrans) = "Delete * from TabWDALI "
            For iCont = 0 To tbWDALI.Rows.Count - 1
                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)
                sSQLTrans(iSQLTrans) = "Insert into TabWDALI ("
                sSQLTrans(iSQLTrans) += "Cod_Aliq, "
                sSQLTrans(iSQLTrans) += "Descr_Aliq) "
                sSQLTrans(iSQLTrans) += "Values "
                ' Cod_Aliq is wrapped in quotes as text, while Cod_ARP and Cod_Qualifica are
                ' concatenated bare.
                sSQLTrans(iSQLTrans) += "('" & tbWDALI.Rows(iCont)("Cod_Aliq")
                sSQLTrans(iSQLTrans) += "','" & Apice(tbWDALI.Rows(iCont)("Descr_Aliq"))
                sSQLTrans(iSQLTrans) += "')"
            Next

            ' Tabella WASSALI
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbWAssAli = New DataTable
            sSQL = "Select * from TabWAssAli "
            Query_Select_Template(sSQL, tbWAssAli)

            iSQLTrans += 1
            ReDim Preserve sSQLTrans(iSQLTrans)
            sSQLTrans(iSQLTrans) = "Delete * from TabWAssAli "
            For iCont = 0 To tbWAssAli.Rows.Count - 1
                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)
                sSQLTrans(iSQLTrans) = "Insert into TabWAssAli ("
                sSQLTrans(iSQLTrans) += "Cod_Ass, "
                sSQLTrans(iSQLTrans) += "Cod_Aliq) "
                sSQLTrans(iSQLTrans) += "Values "
                sSQLTrans(iSQLTrans) += "('" & tbWAssAli.Rows(iCont)("Cod_Ass")
                sSQLTrans(iSQLTrans) += "','" & tbWAssAli.Rows(iCont)("Cod_Aliq")
                sSQLTrans(iSQLTrans) += "')"
            Next

            ' Tabella WMax
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbWMax = New DataTable
            sSQL = "Select * from TabWMax "
            Query_Select_Template(sSQL, tbWMax)

            iSQLTrans += 1
            ReDim Preserve sSQLTrans(iSQLTrans)
            sSQLTrans(iSQLTrans) = "Delete * from TabWMax "
            For iCont = 0 To tbWMax.Rows.Count - 1
                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)
                sSQLTrans(iSQLTrans) = "Insert into TabWMax ("
                sSQLTrans(iSQLTrans) += "Anno_rif, "
                sSQLTrans(iSQLTrans) += "vMax) "
                sSQLTrans(iSQLTrans) += "Values "
                sSQLTrans(iSQLTrans) += "(" & tbWMax.Rows(iCont)("Anno_rif")
                sSQLTrans(iSQLTrans) += "," & Virgola(tbWMax.Rows(iCont)("vMax"))
                sSQLTrans(iSQLTrans) += ")"
            Next

            ' Tabella WQUAL
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbWQUAL = New DataTable
            sSQL = "Select * from TabWQUAL "
            Query_Select_Template(sSQL, tbWQUAL)

            ' A fresh DataTable replaces the one used for the TabWARP lookups. The same
            ' insert-or-update rule applies here, keyed on Cod_Qualifica and updating
            ' Des_Qualifica.
            tbTMP = New DataTable
            For iCont = 0 To tbWQUAL.Rows.Count - 1
                tbTMP.Clear()
                sSQL = "Select * from TabWQUAL where "
                sSQL += "Cod_Qualifica = " & tbWQUAL.Rows(iCont)("Cod_Qualifica")
                Query_Select(sSQL, rifCodAzienda, tbTMP)

                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)

                If tbTMP.Rows.Count = 0 Then
                    sSQLTrans(iSQLTrans) = "Insert into TabWQUAL ("
                    sSQLTrans(iSQLTrans) += "Cod_Qualifica, "
                    sSQLTrans(iSQLTrans) += "Des_Qualifica) "
                    sSQLTrans(iSQLTrans) += "Values "
                    sSQLTrans(iSQLTrans) += "(" & tbWQUAL.Rows(iCont)("Cod_Qualifica")
                    sSQLTrans(iSQLTrans) += ",'" & Apice(tbWQUAL.Rows(iCont)("Des_Qualifica"))
                    sSQLTrans(iSQLTrans) += "')"
                Else
                    sSQLTrans(iSQLTrans) = "Update TabWQUAL set "
                    sSQLTrans(iSQLTrans) += "Des_Qualifica = '" & Apice(tbWQUAL.Rows(iCont)("Des_Qualifica"))
                    sSQLTrans(iSQLTrans) += "' where Cod_Qualifica = " & tbWQUAL.Rows(iCont)("Cod_Qualifica")
                End If
            Next

            ' Tabella WVALI
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbWVALI = New DataTable
            sSQL = "Select * from TabWVALI "
            Query_Select_Template(sSQL, tbWVALI)

            iSQLTrans += 1
            ReDim Preserve sSQLTrans(iSQLTrans)
            sSQLTrans(iSQLTrans) = "Delete * from TabWVALI "
            For iCont = 0 To tbWVALI.Rows.Count - 1
                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)
                sSQLTrans(iSQLTrans) = "Insert into TabWVALI ("
                sSQLTrans(iSQLTrans) += "Cod_aliq, "
                sSQLTrans(iSQLTrans) += "Anno_Dec, "
                sSQLTrans(iSQLTrans) += "Mese_Dec, "
                sSQLTrans(iSQLTrans) += "V_Aliq) "
                sSQLTrans(iSQLTrans) += "Values "
                sSQLTrans(iSQLTrans) += "('" & tbWVALI.Rows(iCont)("Cod_Aliq")
                sSQLTrans(iSQLTrans) += "'," & tbWVALI.Rows(iCont)("Anno_Dec")
                sSQLTrans(iSQLTrans) += "," & tbWVALI.Rows(iCont)("Mese_Dec")
                sSQLTrans(iSQLTrans) += "," & Virgola(tbWVALI.Rows(iCont)("V_Aliq"))
                sSQLTrans(iSQLTrans) += ")"
            Next

            ' Tabella EVENTIGS
            iNumTabellaCorrente += 1
            Attesa("Aggiornamento tabelle di base (" & iNumTabellaCorrente & " di " & sNumeroTabelleAggiornate & ")")

            tbTAB_EVENTIGS = New DataTable
            sSQL = "Select * from TAB_EVENTIGS "
            Query_Select_Template(sSQL, tbTAB_EVENTIGS)

            iSQLTrans += 1
            ReDim Preserve sSQLTrans(iSQLTrans)
            sSQLTrans(iSQLTrans) = "Delete * from TAB_EVENTIGS "
            For iCont = 0 To tbTAB_EVENTIGS.Rows.Count - 1
                iSQLTrans += 1
                ReDim Preserve sSQLTrans(iSQLTrans)
                sSQLTrans(iSQLTrans) = "Insert into TAB_EVENTIGS ("
                sSQLTrans(iSQLTrans) += "Cod_evento, "
                sSQLTrans(iSQLTrans) += "Des_evento)"
                sSQLTrans(iSQLTrans) += "Values "
                sSQLTrans(iSQLTrans) += "('" & tbTAB_EVENTIGS.Rows(iCont)("Cod_evento")
                sSQLTrans(iSQLTrans) += "','" & Apice(tbTAB_EVENTIGS.Rows(iCont)("Des_evento"))
                sSQLTrans(iSQLTrans) += "')"
            Next


            ' All seven sections are now queued. Statements are only collected here; nothing runs
            ' until the caller executes the array.
            Return True

        Catch ex As Exception
            Throw ex
        End Try

    End Function
End Class
