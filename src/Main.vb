''' <summary>
''' Shared helpers and application-wide state for a payroll-style desktop tool. The rif* globals,
''' especially rifCodAzienda and rifIDPeriodo, must be set before most helpers run, since they
''' choose the company passed to every Query_Select call and the period filter in the SQL.
''' ControlliPreStampe runs a series of numbered consistency checks whose Tipo codes
''' GetErrorePreStampe turns into messages; Attesa reports progress on frmMDI between them. The
''' lookup functions build SQL text, run it through Query_Select or Connection_Select and read the
''' first row, logging any failure with RegistraErrore before rethrowing it or returning a fallback
''' value.
''' </summary>
Module Main
    Public AppVersion As String
    'CONTROLLI DB
    Public objErroriPreStampe As New System.Data.DataTable
    Public sSelezioneElenco As String = ""
    'VARIABILI DI FUNZIONI GENERALI/RIUTILIZZABILI
    Public Const sNomeApplicazioneMessaggi As String = "NORLEBEX"
    Public Const sOperazioneOK As String = "Operazione effettuata correttamente"
    Public Const sErrorMessage As String = "Si è verificato un errore interno. Contattare il supporto Syneza."
    ''' <summary>
    ''' Company code handed to every Query_Select, Query_Execute and RegistraErrore call in the
    ''' module, so it must be set before any query runs.
    ''' </summary>
    Public rifCodAzienda As String = ""
    Public rifRagSocAzienda As String
    Public rifUltimoMese As String
    Public rifUltimoAnno As String
    ''' <summary>
    ''' Current period id; most queries here filter WCOMP, STORICO_DIP or STORICO_AZ on it.
    ''' </summary>
    Public rifIDPeriodo As Long
    Public rifTipoRAI As String
    Public rifFileExport As String
    Public rifFileStampaPDF As String
    Public rifTitoloStampa As String
    Public rifDecontribuzioneSud As Boolean
    Public rifStampaL17820 As Boolean
    Public rifGiornalistaL17820 As String
    ''' <summary>
    ''' Shared SQL buffer written by most helpers here; ControlliPreStampe and getCodContribuzione
    ''' declare a local sSQL that hides it, so only the other helpers overwrite this one.
    ''' </summary>
    Public sSQL As String

    ' **************************************************************
    ' Descrizione: Ritorna il calcolo degli anni di età passati 
    '              la data di nascita e la dataRif in cui conteggiare.
    ' Ritorna: Integer (Anni)
    ' **************************************************************
    Public Function getAnniEta(ByVal dDataNascita As Date, ByVal dDataRif As Date) As Integer
        Try
            Dim iAnni As Integer = 0
            Dim iMesi As Integer = 0
            ' Counts whole calendar months between the two dates and drops one if the reference
            ' day has not yet reached the birth day. For example, a birth date of 15/06/2000 and a
            ' reference date of 10/06/2024 give 12*24+0 = 288, which becomes 287 because 10 < 15,
            ' and Floor(287/12) = 23.
            iMesi = 12 * (dDataRif.Year - dDataNascita.Year) + (dDataRif.Month - dDataNascita.Month)
            If dDataRif.Day < dDataNascita.Day Then iMesi -= 1
            iAnni = Math.Floor(iMesi / 12)
            Return iAnni
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getAnniEta", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs numbered checks over the period's data and passes the same table objdt to each check's
    ''' Query_Select, then returns it. Each check selects Nominativo, Tipo, Riga, MatricolaAz and
    ''' Nota, and Tipo carries the check number that GetErrorePreStampe maps to text. Checks 6 and 7
    ''' run only when the last month is February 2020 or later, and check 7 also rebuilds
    ''' CONTRATTI_GS and writes id_periodo on EVENTI_GS, so calling this function changes data.
    ''' </summary>
    Public Function ControlliPreStampe(ByVal lIDPeriodo As Long) As System.Data.DataTable
        Dim iRec As Integer = 0
        Dim objdt As New System.Data.DataTable
        Dim sSQL As String = ""
        Dim sControlliPreStampe As String = ""
        Dim sTipoControllo As String = ""
        ' The number is converted to the string "1", which is then concatenated into both the
        ' status text and the Tipo literal of each SELECT.
        sTipoControllo = 1

        'CONTROLLI PRE STAMPA
        Try
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            ' Check 1 lists payments with a positive Compenso that have no WMESIC row, that is, no
            ' worked months. The inner query is wrapped so the outer query can sort by the
            ' Nominativo alias.
            sSQL = "SELECT tabella.* from ("
            sSQL &= " SELECT ID_Compenso AS ID_Retribuzione, trim(Cognome) + ' ' + trim(Nome) as Nominativo, WCOMP.Riga, " & "  '" & sTipoControllo & "' as Tipo, "
            sSQL &= " DIPENDENTI.MatricolaAz, '' as Nota "
            sSQL &= " from WCOMP, dipendenti "
            sSQL &= " where WCOMP.id_dipendente = dipendenti.id_dipendente "
            sSQL &= " and id_periodo=" & lIDPeriodo
            sSQL &= " and Compenso > 0 "
            sSQL &= " and (select count(id_compenso) from WMESIC where WMESIC.id_Compenso=WCOMP.id_Compenso)=0 "
            sSQL &= ") tabella order by Nominativo "
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            sTipoControllo = 2
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            sSQL = "SELECT tabella.* from ("
            sSQL &= "SELECT WCOMP.id_Compenso as ID_Retribuzione, trim(DIPENDENTI.Cognome) & ' ' & trim( DIPENDENTI.Nome) as Nominativo, WCOMP.Riga as Riga, '" & sTipoControllo & "' AS Tipo, "
            sSQL &= "DIPENDENTI.MatricolaAz, '' as Nota "
            sSQL &= "FROM WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente "
            ' Check 2 flags payments whose m_Infortuni value differs from the number of WMESII
            ' rows linked to the payment.
            sSQL &= "WHERE (((WCOMP.m_Infortuni)<>(Select count(id_Compenso) from WMESII where id_Compenso = WCOMP.id_Compenso)) AND ((WCOMP.ID_Periodo)=" & rifIDPeriodo & "))"
            sSQL &= ") tabella order by Nominativo "
            Call Query_Select(sSQL, rifCodAzienda, objdt)


            sTipoControllo = 3
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            sSQL = "SELECT tabella.* from ("
            sSQL &= "SELECT WCOMP.id_Compenso AS ID_Retribuzione, Trim(DIPENDENTI.Cognome) & ' ' & Trim(DIPENDENTI.Nome) AS Nominativo, WCOMP.Riga AS Riga, '" & sTipoControllo & "' AS Tipo, "
            sSQL &= "DIPENDENTI.MatricolaAz, '' as Nota "
            sSQL &= "FROM (WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente) INNER JOIN WMESII ON WCOMP.id_Compenso = WMESII.id_Compenso "
            ' Check 3 packs year and month as yyyymm, so year 2019 and month 10 give 2019*100+10 =
            ' 201910, which is below 201911 and gets reported.
            sSQL &= "WHERE(WCOMP.ID_Periodo = " & rifIDPeriodo & " And CLng(((WMESII.Anno_inf * 100) + WMESII.Mese_inf)) < 201911)"
            sSQL &= ") tabella order by Nominativo "
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            sTipoControllo = 4
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            sSQL = "SELECT tabella.* from ("
            sSQL &= "SELECT WCOMP.id_Compenso AS ID_Retribuzione, trim(DIPENDENTI.Cognome) & ' ' & trim( DIPENDENTI.Nome) AS Nominativo, WCOMP.Riga AS Riga, '" & sTipoControllo & "' AS Tipo, "
            sSQL &= "DIPENDENTI.MatricolaAz, '' as Nota "
            sSQL &= "FROM WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente "
            ' Check 4 is the reverse of check 1: Compenso is zero, yet WMESIC rows exist for the
            ' payment.
            sSQL &= "WHERE WCOMP.Compenso = 0 and (select count(id_Compenso) from WMESIC  where id_Compenso = WCOMP.id_Compenso AND WCOMP.ID_Periodo=" & rifIDPeriodo & ") > 0"
            sSQL &= ") tabella order by Nominativo "
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            sTipoControllo = 5
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            sSQL = "SELECT tabella.* from ("
            sSQL &= "SELECT WCOMP.id_Compenso AS ID_Retribuzione, Trim(DIPENDENTI.Cognome) & ' ' & Trim(DIPENDENTI.Nome) AS Nominativo, WCOMP.Riga AS Riga, '" & sTipoControllo & "' AS Tipo, "
            sSQL &= "DIPENDENTI.MatricolaAz, '' as Nota "
            sSQL &= "FROM WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente "
            ' Check 5 reports payments with a competence month after 201910, a Compenso of at
            ' least 3000 and m_Infortuni equal to zero.
            sSQL &= "WHERE cLng(((WCOMP.Anno_Comp*100) + WCOMP.Mese_Comp)) > 201910 AND "
            sSQL &= "WCOMP.Compenso >= 3000 AND WCOMP.m_Infortuni=0 AND WCOMP.ID_Periodo=" & rifIDPeriodo
            sSQL &= ") tabella order by Nominativo "
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            'EVENTI CONTRATTO
            If CLng(rifUltimoAnno * 100 + rifUltimoMese) >= 202002 Then
                sTipoControllo = 6
                Call Attesa("Controllo di congruenza " & sTipoControllo)
                sSQL = "SELECT tabella.* from ("
                sSQL &= "SELECT WCOMP.id_Compenso AS ID_Retribuzione, Trim(DIPENDENTI.Cognome) & ' ' & Trim(DIPENDENTI.Nome) AS Nominativo, WCOMP.Riga AS Riga, '" & sTipoControllo & "' AS Tipo, "
                sSQL &= "DIPENDENTI.MatricolaAz, '' as Nota "
                sSQL &= "FROM (WCOMP LEFT JOIN EVENTI_GS ON WCOMP.id_Dipendente = EVENTI_GS.id_Dipendente) INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente "
                ' Check 6 uses the LEFT JOIN and the test EVENTI_GS.id_Dipendente Is Null to find
                ' employees paid something from 202001 onward who have no EVENTI_GS row at all.
                sSQL &= "WHERE (((Anno_Comp * 100 + Mese_Comp) > 202001) AND ((WCOMP.Compenso+WCOMP.Imponibile)>0) AND ((EVENTI_GS.id_Dipendente) Is Null) AND ((WCOMP.ID_Periodo)=" & rifIDPeriodo & "))"
                sSQL &= ") tabella order by Nominativo "
                Call Query_Select(sSQL, rifCodAzienda, objdt)
                'Pulizia Conteggi
                sTipoControllo = 7
                Call Attesa("Controllo di congruenza " & sTipoControllo)
                ' CONTRATTI_GS works as a scratch table: every row is dropped and then rebuilt
                ' from EVENTI_GS below. Other users of that table see it empty or partly filled
                ' while this runs.
                sSQL = "Delete * from CONTRATTI_GS"
                Call Query_Execute(sSQL, rifCodAzienda, True)
                ' Null end dates become empty strings so the <> '' tests in the INSERT below treat
                ' them as no end date rather than as Null.
                sSQL = "Update EVENTI_GS set Data_fine_a = '' where Data_fine_a Is Null"
                Call Query_Execute(sSQL, rifCodAzienda, True)
                'Calcolo Conteggi
                sSQL = "INSERT INTO CONTRATTI_GS ( id_dipendente, id_evento, TipoImpiego, data_inizio, data_fine ) "
                sSQL &= "SELECT EVENTI_GS.Id_Dipendente, "
                sSQL &= "EVENTI_GS.Id_evento, "
                ' A contract is typed 'D' when either end date, a or c, is present, and 'I'
                ' otherwise; Data_fine_a takes priority over Data_fine_c.
                sSQL &= "IIf(Data_fine_a <> '',"
                sSQL &= "'D', "
                sSQL &= "IIf(Data_fine_c <> '',"
                sSQL &= "'D','I')"
                sSQL &= ") AS TipoImpiego, "
                ' Takes characters 4-5 and the last four characters, assuming dd/mm/yyyy text, and
                ' snaps the date to the first of the month: "15/03/2020" becomes "01/03/2020".
                ' Contracts with no end date get an empty Data_fine.
                sSQL &= "('01/' + mid(EVENTI_GS.Data_inizio_c,4,2) + '/' + right(EVENTI_GS.Data_inizio_c,4)) as Data_inizio, "
                sSQL &= "IIf(Data_fine_a <> '',"
                sSQL &= "('01/' + mid(EVENTI_GS.Data_fine_a,4,2) + '/' + right(EVENTI_GS.Data_fine_a,4)), "
                sSQL &= "IIf(Data_fine_c <> '',"
                sSQL &= "('01/' + mid(EVENTI_GS.Data_fine_c,4,2) + '/' + right(EVENTI_GS.Data_fine_c,4)),'')"
                sSQL &= ") AS Data_fine "
                sSQL &= "FROM EVENTI_GS "
                sSQL &= "WHERE EVENTI_GS.Cod_evento <> 'A01'"
                Call Query_Execute(sSQL, rifCodAzienda, True)


                'load ID_dipendente da conteggio e periodo dichiarato
                Dim objDTConteggi As New DataTable
                ' One row per covered month (WMESIC) from 201911 onward for the current period,
                ' ordered by employee and month. Each row is matched against the rebuilt contracts
                ' below.
                sSQL = "SELECT WCOMP.id_Compenso, WCOMP.id_Dipendente, WMESIC.Mese_cop, WMESIC.Anno_cop, WCOMP.Riga, DIPENDENTI.Cognome, DIPENDENTI.Nome "
                sSQL &= "FROM (WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente) INNER JOIN WMESIC ON WCOMP.id_Compenso = WMESIC.id_Compenso "
                sSQL &= "WHERE  cLng(((WMESIC.Anno_cop * 100) + WMESIC.Mese_cop)) >= 201911 AND WCOMP.ID_Periodo = " & rifIDPeriodo & " ORDER BY WCOMP.id_Dipendente, WMESIC.Anno_cop, WMESIC.Mese_cop;"
                Call Query_Select(sSQL, rifCodAzienda, objDTConteggi)

                For iRec = 0 To objDTConteggi.Rows.Count - 1
                    Dim objdtContratto As New DataTable
                    'Cerca contratto determinato per lo stesso periodo, se esiste aggiorna il periodo
                    sSQL = "SELECT CONTRATTI_GS.Id_Dipendente, CONTRATTI_GS.Id_evento "
                    sSQL &= "FROM CONTRATTI_GS "
                    sSQL &= "WHERE ("
                    ' Builds the first day of the covered month: Mese_cop 3 gives Right("003", 2)
                    ' = "03", so with Anno_cop 2020 the result is cDate('01/03/2020'). A
                    ' fixed-term contract must start on or before that day and end on or after it.
                    sSQL &= "cDate(Data_inizio) <= cDate('01/" & Microsoft.VisualBasic.Right("00" & objDTConteggi.Rows(iRec).Item("Mese_cop"), 2) & "/" & objDTConteggi.Rows(iRec).Item("Anno_cop") & "') "
                    sSQL &= "AND "
                    sSQL &= "cDate(Data_fine) >= cDate('01/" & Microsoft.VisualBasic.Right("00" & objDTConteggi.Rows(iRec).Item("Mese_cop"), 2) & "/" & objDTConteggi.Rows(iRec).Item("Anno_cop") & "') "
                    sSQL &= ") AND TipoImpiego = 'D' AND "
                    sSQL &= "Id_Dipendente = " & objDTConteggi.Rows(iRec).Item("Id_Dipendente")
                    Dim bTrovatoEventConti As Boolean
                    Call Query_Select(sSQL, rifCodAzienda, objdtContratto)
                    ' With no match the search moves on to open-ended contracts. With several
                    ' matches the month counts as covered but no event is updated. With exactly
                    ' one match that event is stamped with the current period.
                    If objdtContratto.Rows.Count = 0 Then
                        bTrovatoEventConti = False
                    ElseIf objdtContratto.Rows.Count > 1 Then
                        bTrovatoEventConti = True
                    Else
                        bTrovatoEventConti = True
                        'aggiorna il periodo sull'evento
                        sSQL = "Update Eventi_GS set id_periodo = " & rifIDPeriodo
                        sSQL &= " where Id_evento = " & objdtContratto.Rows(0).Item("id_evento")
                        Call Query_Execute(sSQL, rifCodAzienda, True)
                    End If
                    If bTrovatoEventConti = False Then
                        'Cerca contratto indeterminato
                        objdtContratto.Clear()
                        sSQL = "SELECT CONTRATTI_GS.Id_Dipendente, CONTRATTI_GS.Id_evento "
                        sSQL &= "FROM CONTRATTI_GS "
                        sSQL &= "WHERE ("
                        ' An open-ended contract only needs to have started on or before the first
                        ' of the covered month, because it has no end date.
                        sSQL &= "cDate(Data_inizio) <= cDate('01/" & Microsoft.VisualBasic.Right("00" & objDTConteggi.Rows(iRec).Item("Mese_cop"), 2) & "/" & objDTConteggi.Rows(iRec).Item("Anno_cop") & "') "
                        sSQL &= ") AND TipoImpiego = 'I' AND "
                        sSQL &= "Id_Dipendente = " & objDTConteggi.Rows(iRec).Item("Id_Dipendente")
                        Call Query_Select(sSQL, rifCodAzienda, objdtContratto)
                        If objdtContratto.Rows.Count = 0 Then
                            'a questo punto comando non trovato contratto valido
                            sSQL = "SELECT tabella.* from ("
                            ' Builds a one-row result out of values read from objDTConteggi.
                            ' Apostrophes are removed from the names because the names are inlined
                            ' as an SQL string literal. Nota holds the uncovered month as mm/yyyy,
                            ' and MatricolaAz is the constant 0.
                            sSQL &= "SELECT " & objDTConteggi.Rows(iRec)("id_Compenso") & " AS ID_Retribuzione, '" & Trim(Replace(objDTConteggi.Rows(iRec)("Cognome"), "'", "")) & " " & Trim(Replace(objDTConteggi.Rows(iRec)("Nome"), "'", "")) & "' AS Nominativo, " & objDTConteggi.Rows(iRec)("Riga") & " AS Riga, '" & sTipoControllo & "' AS Tipo, "
                            sSQL &= "0 as MatricolaAz, '" & Microsoft.VisualBasic.Right("00" & objDTConteggi.Rows(iRec).Item("Mese_cop"), 2) & "/" & objDTConteggi.Rows(iRec).Item("Anno_cop") & "' as Nota "
                            sSQL &= "FROM WCOMP INNER JOIN DIPENDENTI ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente "
                            sSQL &= "WHERE (((WCOMP.ID_Compenso)=" & objDTConteggi.Rows(iRec)("id_Compenso") & "))"
                            sSQL &= ") tabella order by Nominativo "
                            Call Query_Select(sSQL, rifCodAzienda, objdt)
                        ElseIf objdtContratto.Rows.Count > 1 Then
                        Else
                            'aggiorna il periodo sull'evento
                            sSQL = "Update Eventi_GS set id_periodo = " & rifIDPeriodo
                            sSQL &= " where Id_evento = " & objdtContratto.Rows(0).Item("id_evento")
                            Call Query_Execute(sSQL, rifCodAzienda, True)
                        End If


                    End If

                Next iRec
            End If
            'CONTROLLO DATA FINE 78-C
            sTipoControllo = 9
            Call Attesa("Controllo di congruenza " & sTipoControllo)
            sSQL = "SELECT tabella.* from ("
            ' Check 9 reads EVENTI_GS directly, not CONTRATTI_GS, and reports fixed-term events
            ' whose Data_fine_c is empty. It has no ID_Retribuzione column and uses 0 as Riga.
            sSQL &= "SELECT Trim(DIPENDENTI.Cognome) & ' ' & Trim(DIPENDENTI.Nome) AS Nominativo, '" & sTipoControllo & "' AS Tipo, 0 as Riga, DIPENDENTI.MatricolaAz, '' AS Nota, "
            sSQL &= "EVENTI_GS.TipoImpiego, EVENTI_GS.Data_fine_c "
            sSQL &= "FROM EVENTI_GS INNER JOIN DIPENDENTI ON EVENTI_GS.Id_Dipendente = DIPENDENTI.id_Dipendente "
            sSQL &= "WHERE (((EVENTI_GS.TipoImpiego)='D') AND ((EVENTI_GS.Data_fine_c)='')) "
            sSQL &= ") AS tabella ORDER BY Nominativo;"
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            ' Leaves the status bar busy with the next phase's message; Attesa is not reset here.
            Call Attesa("Preparazione conteggi totali")
            Return objdt

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "ControlliPreStampe", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the trimmed "Cognome Nome" of the employee, or a placeholder text when no row
    ''' matches. The id is concatenated unquoted, so it must be numeric.
    ''' </summary>
    Public Function getNominativo(ByVal pIdDipendente) As String

        Try

            Dim objdt As New System.Data.DataTable

            sSQL = "Select trim(Cognome) + ' ' + trim(Nome) as Nominativo from Dipendenti "
            sSQL &= " where id_Dipendente = " & pIdDipendente
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            If objdt.Rows.Count = 0 Then
                Return "*** Giornalista non trovato ***"
            Else
                Return objdt.Rows(0).Item("Nominativo")
            End If

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getNominativo", Err.Number, Err.Description)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Looks the employee up by fiscal code. Doubling any apostrophe keeps the value inside the
    ''' quoted literal, and &amp; "" turns Nothing into an empty string.
    ''' </summary>
    Public Function getCognomeNome(ByVal Cod_fiscale) As String

        Try

            Dim objdt As New System.Data.DataTable

            sSQL = "Select trim(Cognome) + ' ' + trim(Nome) as Nominativo from Dipendenti "
            sSQL &= " where Cod_fiscale = '" & Replace(Cod_fiscale & "", "'", "''") & "'"
            Call Query_Select(sSQL, rifCodAzienda, objdt)

            If objdt.Rows.Count = 0 Then
                Return "*** Giornalista non trovato ***"
            Else
                Return objdt.Rows(0).Item("Nominativo")
            End If

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getCognomeNome", Err.Number, Err.Description)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Maps the Tipo codes produced by ControlliPreStampe to display text; unknown codes fall back
    ''' to a generic message. Errors are logged and an empty string is returned instead of being
    ''' rethrown.
    ''' </summary>
    Public Function GetErrorePreStampe(ByVal pIdMessaggio As Integer) As String
        Try
            Select Case pIdMessaggio
            Case 1
                Return "Con compensi senza periodi lavorati"
            Case 2
                Return "Con n. periodi assicurati diverso dal n. mesi infortuni"
            Case 3
                Return "Con periodi assicurati precedenti 11/2019"
            Case 4
                Return "Con periodi lavorati senza il compenso"
            Case 5
                Return "Per valori del Compenso non inferiori a 3.000 euro è obbligatoria la dichiarazione del Contributo infortuni"
            Case 6
                Return "Con Compenso senza indicazione del Contratto di collaborazione"
            Case 7
                Return "Con periodo lavorato senza indicazione del Contratto di collaborazione"
            Case 8
                Return "Con più Contratti di collaborazione per lo stesso periodo"
            Case 9
                Return "Con Contratto a Tempo determinato senza Data fine"
            Case Else
                Return "Errore non definito"
            End Select
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "GetErrorePreStampe", Err.Number, Err.Description)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads STORICO_DIP.Attivo for the employee in the current period. When no row exists, Rows(0)
    ''' throws, and the Catch logs the error and returns 0, so a missing history row and an error
    ''' both look like inactive.
    ''' </summary>
    Public Function IsAttivo(ByVal pIdDipendente As Long) As Integer
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "Select STORICO_DIP.Attivo "
            sSQL &= "FROM(STORICO_DIP) "
            sSQL &= "WHERE (((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ") "
            sSQL &= "AND ((STORICO_DIP.id_Dipendente)= " & pIdDipendente & "));"
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            Return objdt.Rows(0).Item("Attivo")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "IsAttivo", Err.Number, Err.Description)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' An empty message restores the default cursor, shows " Pronto" and hides the progress bar.
    ''' Any other text sets the wait cursor and a "work in progress" status. DoEvents lets the form
    ''' repaint while the calling long synchronous queries keep the UI thread busy.
    ''' </summary>
    Public Sub Attesa(Optional ByVal Messaggio As String = "")
        If Messaggio = "" Then
            frmMDI.Cursor = Cursors.Default
            frmMDI.ToolStripStatusLabel1.Text = " Pronto"
            frmMDI.ToolStripProgressBar1.Visible = False
        Else
            frmMDI.Cursor = Cursors.WaitCursor
            frmMDI.ToolStripStatusLabel1.Text = " Attendere, " & Messaggio & " in corso..."
        End If
        Application.DoEvents()

    End Sub
    Public Function getTotRecCompensi(ByVal pIdDipendente As Long) As Integer
        Try
            Dim objdt As New System.Data.DataTable
            ' Count always returns a single row, so Rows(0) is safe here; a failure still logs and
            ' returns 0.
            sSQL = "SELECT Count(WCOMP.id_Compenso) AS Conteggio "
            sSQL &= "FROM WCOMP INNER JOIN STORICO_AZ ON WCOMP.ID_Periodo = STORICO_AZ.ID_Periodo "
            sSQL &= "WHERE (((WCOMP.id_Dipendente)=" & pIdDipendente & ") "
            sSQL &= "AND ((STORICO_AZ.ID_Periodo)=" & rifIDPeriodo & "));"
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            Return objdt.Rows(0).Item("Conteggio")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getTotRecCompensi", Err.Number, Err.Description)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Left-aligns the text within a fixed width, padding with trailing spaces or truncating. For
    ''' example, lPad("AB", 5) gives "AB   " and lPad("ABCDEFG", 3) gives "ABC". &amp; "" makes
    ''' Nothing behave as an empty string.
    ''' </summary>
    Public Function lPad(ByRef pCampo As String, ByVal pLung As Integer) As String
        Return Microsoft.VisualBasic.Left(Trim(pCampo & "") & Space(pLung), pLung)
    End Function
    ''' <summary>
    ''' Right-aligns the text, padding with leading spaces. rPad("AB", 5) gives "   AB"; longer
    ''' input keeps its rightmost characters, so rPad("ABCDEFG", 3) gives "EFG".
    ''' </summary>
    Public Function rPad(ByRef pCampo As String, ByVal pLung As Integer) As String
        Return Microsoft.VisualBasic.Right(Space(pLung) & Trim(pCampo & ""), pLung)
    End Function
    ''' <summary>
    ''' Puts the output of Generic.strReplica("0", pLung) in front of the trimmed value and keeps
    ''' the rightmost pLung characters, the same layout as rPad.
    ''' </summary>
    Public Function zPad(ByRef pCampo As String, ByVal pLung As Integer) As String
        Return Microsoft.VisualBasic.Right(Generic.strReplica("0", pLung) & Trim(pCampo & ""), pLung)
    End Function

    ''' <summary>
    ''' Reads Cod_contribuzione for the given month and year. With no connection it goes through
    ''' Query_Select for rifCodAzienda; otherwise it uses the caller's open OleDb connection, so it
    ''' can run against that connection. Rows(0) throws when no row matches, and that error is
    ''' logged and rethrown.
    ''' </summary>
    Public Function getCodContribuzione(ByVal pMese As Integer, ByVal pAnno As Integer, Optional ByVal objConnection As System.Data.OleDb.OleDbConnection = Nothing) As Integer
        Dim sSQL As String = ""
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT Cod_contribuzione from STORICO_AZ "
            sSQL &= " WHERE "
            sSQL &= " Mese_rif = " & pMese
            sSQL &= " and "
            sSQL &= " Anno_rif = " & pAnno
            If objConnection Is Nothing Then
                Call Query_Select(sSQL, rifCodAzienda, objdt)
            Else
                Call Connection_Select(sSQL, objConnection, objdt)
            End If

            Return objdt.Rows(0).Item("Cod_contribuzione")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getCodContribuzione", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as getCodContribuzione, but for Cod_contratto; it writes to the module-level
    ''' sSQL instead of a local one.
    ''' </summary>
    Public Function getCodContratto(ByVal pMese As Integer, ByVal pAnno As Integer, Optional ByVal objConnection As System.Data.OleDb.OleDbConnection = Nothing) As Integer
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT Cod_contratto from STORICO_AZ "
            sSQL &= " WHERE "
            sSQL &= " Mese_rif = " & pMese
            sSQL &= " and "
            sSQL &= " Anno_rif = " & pAnno
            If objConnection Is Nothing Then
                Call Query_Select(sSQL, rifCodAzienda, objdt)
            Else
                Call Connection_Select(sSQL, objConnection, objdt)
            End If

            Return objdt.Rows(0).Item("Cod_contratto")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getCodContratto", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the employee id that owns the payment, or 0 when no row matches. On error it logs,
    ''' shows sErrorMessage in a message box and falls off the end, which returns the default value
    ''' 0 for Long.
    ''' </summary>
    Public Function getIdCoCoCo(ByVal idCompenso As Long) As Long
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "Select DIPENDENTI.id_Dipendente "
            sSQL &= "FROM DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente "
            sSQL &= "WHERE WCOMP.id_Compenso = " & idCompenso
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            If objdt.Rows.Count > 0 Then Return objdt.Rows(0).Item("id_Dipendente")
            Return 0
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getIdCoCoCo", Err.Number, Err.Description)
            MessageBox.Show(sErrorMessage, sNomeApplicazioneMessaggi, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' Reads P_IVA from the first AZIENDA row with no filter; an empty table makes Rows(0) throw,
    ''' and that error is logged and rethrown.
    ''' </summary>
    Public Function getPIVA() As String
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT P_IVA from AZIENDA "
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            Return objdt.Rows(0).Item("P_IVA")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getPIVA", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as getPIVA, but for Cod_fiscale.
    ''' </summary>
    Public Function getCodFiscale() As String
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT Cod_fiscale from AZIENDA "
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            Return objdt.Rows(0).Item("Cod_fiscale")
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getCodFiscale", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function

    Public Function getRagioneSociale(ByVal vCodAzienda As String) As String
        Try
            Dim objdt As New System.Data.DataTable
            ' Filtered by the given company code with apostrophes doubled. The result is trimmed,
            ' and a Null value becomes an empty string through ToString.
            sSQL = "SELECT Ragione_sociale1 from AZIENDA where Cod_azienda = '" & Replace(vCodAzienda & "", "'", "''") & "'"
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            Return objdt.Rows(0).Item("Ragione_sociale1").ToString.Trim
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getRagioneSociale", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function

    Function isValidMail(ByVal addr As String) As Boolean
        Dim validRegex = CreateObject("VBScript.RegExp")
        validRegex.IgnoreCase = True
        validRegex.Global = True
        validRegex.Pattern = "^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$"
        Return validRegex.Test(addr)
    End Function


    Public Function getSesso(ByVal vId_Dipendente As Long) As String
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT Sesso from Dipendenti where id_Dipendente = " & vId_Dipendente
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            ' Returned upper-cased so callers can compare it with upper-case values; a Null value
            ' becomes an empty string.
            Return objdt.Rows(0).Item("Sesso").ToString.ToUpper
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getSesso", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    Public Function getDataNascita(ByVal vId_Dipendente As Long) As String
        Try
            Dim objdt As New System.Data.DataTable
            sSQL = "SELECT Data_nascita from Dipendenti where id_Dipendente = " & vId_Dipendente
            Call Query_Select(sSQL, rifCodAzienda, objdt)
            ' Returns the stored value as text rather than as a Date, so its format depends on the
            ' column type and the current culture; a Null value gives an empty string.
            Return objdt.Rows(0).Item("Data_nascita").ToString
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, "Main", "getDataNascita", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
End Module
