' Rebuilds the WRDip work table from the compensation rows of the current period (rifIDPeriodo).
' It covers employees whose STORICO_DIP entry is active and flagged flCoCoCo, either for one
' payment month or for the whole period. For each compensation it writes rows told apart by tRec:
' 'C' rows carry the amounts, the WCONTR contributions and the WMESIC coverage months; 'I' rows
' list the WMESII injury months; 'R' rows describe the worker's EVENTI_GS events. Long month lists
' are split twelve per row and long event lists three per row, numbered through RigaMesi. All rows
' of one compensation share its idCompenso and an ordAnnoMese key, so WRDip can be regrouped and
' ordered. Every query and insert passes through Query_Select or Query_Execute with rifCodAzienda,
' and any exception ends the run, is logged and is shown in a message box.
Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pPeriodo must be either "TOTALI", in any letter case, or text whose first two characters are
    ''' the month and whose last four are the year; the separator between them is never checked. If
    ''' those ends are not numeric, CInt throws and the Catch below ends the run. sSQL, rifIDPeriodo
    ''' and rifCodAzienda come from the enclosing class, so they must be set before the call, and
    ''' sSQL is overwritten here.
    ''' </summary>
    Private Sub PreparaTotaliGS(ByVal pPeriodo As String)
        Try

            Dim i As Integer
            Dim j As Integer
            Dim r As Integer
            Dim jj As Integer
            ' kInizio counts the rows already written in the current chunked section, and kInizio
            ' + 1 becomes RigaMesi. rInizio is the next source row while months are chunked. kr
            ' counts months inside a chunk, but in the events section it is the source row index.
            ' kMyr and kZ are the outer loop and the in-block counter for events.
            Dim kInizio As Integer
            Dim rInizio As Integer
            Dim kr As Integer
            Dim kMyr As Integer
            Dim kZ As Integer

            ' Each table is filled by Query_Select and only read afterwards. TbContributi,
            ' TBMesiCOP and TBMesiINF are replaced with a new DataTable for each compensation, so
            ' rows from the previous one never mix in.
            Dim TbCompensi As DataTable
            Dim TbContributi As DataTable
            Dim TBMesiCOP As DataTable
            Dim TBMesiINF As DataTable

            ' vPeriodo is the heading stored in the Titolo column of the 'C' rows. Titolo is set
            ' in both branches below, so it is never left unassigned.
            Dim vPeriodo As String

            ' Main query: one row per WCOMP compensation, joined to the employee's name and tax
            ' code and to that employee's STORICO_DIP entry for the same period.
            TbCompensi = New DataTable
            sSQL = "SELECT DIPENDENTI.Cod_fiscale, "
            sSQL = sSQL & "WCOMP.Riga, "
            sSQL = sSQL & "DIPENDENTI.Cognome, "
            sSQL = sSQL & "DIPENDENTI.Nome, "
            sSQL = sSQL & "WCOMP.id_Compenso, "
            sSQL = sSQL & "WCOMP.Mese_comp, "
            sSQL = sSQL & "WCOMP.Anno_comp, "
            sSQL = sSQL & "WCOMP.Compenso, "
            sSQL = sSQL & "WCOMP.Imponibile, "
            sSQL = sSQL & "WCOMP.flAssicurato, "
            sSQL = sSQL & "WCOMP.Cod_ARP, "
            sSQL = sSQL & "WCOMP.Cod_qualifica, "
            sSQL = sSQL & "WCOMP.nMesi, "
            sSQL = sSQL & "WCOMP.m_Infortuni, "
            sSQL = sSQL & "STORICO_DIP.Attivo "
            ' STORICO_DIP is matched on both ID_Periodo and id_Dipendente, so a compensation whose
            ' employee has no history row for its period is dropped by the inner join.
            sSQL = sSQL & "FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente) "
            sSQL = sSQL & "INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) AND "
            sSQL = sSQL & "(WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente) AND (DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente)"
            ' In the Access/Jet SQL used here, a Yes/No field stores -1 for true, so only active
            ' flCoCoCo workers pass. The sum test keeps a row with Compenso 0 and m_Infortuni 2.
            ' If either column is Null the sum is Null and the row is excluded. The WHERE's
            ' outermost parenthesis is left open here and closed in one of the branches below.
            sSQL = sSQL & "WHERE (((WCOMP.Compenso + WCOMP.m_Infortuni) > 0) And (([STORICO_DIP].[flCoCoCo]) = -1) And (([STORICO_DIP].[Attivo]) = -1) "
            ' rifIDPeriodo is spliced in as a number, so it must hold a numeric period id.
            sSQL = sSQL & "And (([STORICO_DIP].[id_Periodo]) = " & rifIDPeriodo & ") "

            ' Any value other than "TOTALI" is read as a single payment month and narrows the
            ' rows. "TOTALI" takes every qualifying compensation of the period.
            If UCase(pPeriodo) <> "TOTALI" Then
                ' Right(pPeriodo, 4) supplies the year and Left(pPeriodo, 2) the month. A value of
                ' the form "07/YYYY" filters Mese_comp = 7, because CInt drops the leading zero.
                ' The "))" at the end of the month line closes the WHERE.
                sSQL = sSQL & "And (([WCOMP].[Anno_comp]) = " & CInt(Microsoft.VisualBasic.Right(pPeriodo, 4)) & ") "
                sSQL = sSQL & "And (([WCOMP].[Mese_comp]) = " & CInt(Microsoft.VisualBasic.Left(pPeriodo, 2)) & ")) "
                ' The single quotes in pPeriodo are doubled because this text is later placed
                ' inside a single-quoted literal in the INSERT.
                vPeriodo = "DETTAGLIO DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & Replace(pPeriodo, "'", "''")
            Else
                ' With no month filter, this lone ")" closes the parenthesis opened after WHERE.
                ' Without it the statement would not parse.
                sSQL = sSQL & ")"
                vPeriodo = "DETTAGLIO DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA"
            End If
            ' Ordering by surname, name, year and month sets the order in which the WRDip rows are
            ' inserted.
            sSQL = sSQL & "ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, WCOMP.Anno_comp, WCOMP.Mese_comp "

            ' The rows read from TbCompensi below are what Query_Select loads into it for this
            ' SQL.
            Call Query_Select(sSQL, rifCodAzienda, TbCompensi)

            Dim vNominativo As String = ""
            Dim vCodFiscale As String = ""
            Dim vRecid As Integer = 0
            Dim vPeriodoRif As String = ""
            Dim vALASS_D As Double = 0
            Dim vALAGG_D As Double = 0
            Dim vALNAS_D As Double = 0
            Dim vALASS_A As Double = 0
            Dim vALAGG_A As Double = 0
            Dim vALNAS_A As Double = 0
            Dim vCompenso As Double = 0
            Dim vImponibile As Double = 0
            Dim vAssicurato As Integer = 0
            Dim vCodArp As Integer = 0
            Dim vCodQualifica As Integer = 0
            Dim vnMesi As Integer = 0
            Dim vRigaMesi As String = ""
            Dim vRigaCompenso As String = ""
            Dim vMeseComp As Integer = 0
            Dim vAnnoComp As Integer = 0
            Dim vIDCompenso As Long = 0
            Dim vM_Infortuni As Integer = 0
            Dim vC_Infortuni As Double = 0
            Dim vRecSTD As Double = 0


            ' WRDip is emptied before it is refilled, so each call replaces the previous content
            ' completely. Because rows are inserted one at a time, a failure part-way leaves the
            ' rows written so far.
            sSQL = "Delete * from WRDip"
            Call Query_Execute(sSQL, rifCodAzienda, True)

            ' Each compensation row yields at least one 'C' row, because the three branches below
            ' cover more than 12, 1 to 12 and 0 coverage months. It then yields zero or more 'I'
            ' rows and zero or more 'R' rows.
            For r = 0 To TbCompensi.Rows.Count - 1
                ' Everything is reset per compensation because the contribution loop assigns only
                ' the codes WCONTR actually returns. Without the reset, a compensation lacking,
                ' for example, ALNAS would inherit the previous row's ALNAS amounts.
                vNominativo = ""
                vCodFiscale = ""
                vRecid = 0
                vPeriodoRif = ""
                vALASS_D = 0
                vALAGG_D = 0
                vALNAS_D = 0
                vALASS_A = 0
                vALAGG_A = 0
                vALNAS_A = 0
                vCompenso = 0
                vImponibile = 0
                vAssicurato = 0
                vnMesi = 0
                vRigaMesi = ""
                vRigaCompenso = ""
                vCodArp = 0
                vCodQualifica = 0
                vMeseComp = 0
                vAnnoComp = 0
                vIDCompenso = 0
                vM_Infortuni = 0
                vC_Infortuni = 0
                vRecSTD = 0

                ' The name is built as "Cognome Nome" with both parts trimmed. Double quotes are
                ' doubled because the INSERT encloses this value in double quotes, so a name
                ' containing " becomes "".
                vNominativo = Replace(Trim(TbCompensi.Rows(r).Item("Cognome")) & " " & Trim(TbCompensi.Rows(r).Item("nome")), Chr(34), Chr(34) & Chr(34))
                ' Single quotes are doubled because the tax code is written inside '...' in the
                ' INSERT.
                vCodFiscale = Replace(CStr(TbCompensi.Rows(r).Item("Cod_fiscale")), "'", "''")
                vRecid = TbCompensi.Rows(r).Item("Riga")
                ' The month is zero-padded by prefixing "00" and keeping the last two characters.
                ' Mese_comp 3 gives "003", then "03", so the period reads "03/" followed by the
                ' year.
                vPeriodoRif = Microsoft.VisualBasic.Right(("00" & TbCompensi.Rows(r).Item("Mese_comp")), 2) & "/" & TbCompensi.Rows(r).Item("Anno_comp")
                vCompenso = TbCompensi.Rows(r).Item("Compenso")
                vImponibile = TbCompensi.Rows(r).Item("Imponibile")
                vAssicurato = TbCompensi.Rows(r).Item("flAssicurato")
                ' Cod_arp is the only column tested for Null; 0 replaces it. A DBNull in Compenso,
                ' Imponibile, nMesi or the other typed columns would fail the implicit conversion
                ' and fall into the Catch.
                If TbCompensi.Rows(r).IsNull("Cod_arp") Then
                    vCodArp = 0
                Else
                    vCodArp = TbCompensi.Rows(r).Item("Cod_arp")
                End If
                vCodQualifica = TbCompensi.Rows(r).Item("Cod_qualifica")
                vnMesi = TbCompensi.Rows(r).Item("nMesi")
                vMeseComp = TbCompensi.Rows(r).Item("Mese_comp")
                vAnnoComp = TbCompensi.Rows(r).Item("Anno_comp")
                vIDCompenso = TbCompensi.Rows(r).Item("id_Compenso")
                vM_Infortuni = TbCompensi.Rows(r).Item("m_Infortuni")


                '**************** RICERCO I DATI ECONOMICI NELLA WCONTR *********************
                TbContributi = New DataTable
                ' WCONTR holds one row per contribution code of this compensation. CntDIP feeds
                ' the _D variables and CntAZI the _A variables.
                sSQL = "Select Cod_aliq, "
                sSQL = sSQL & "CntDIP, "
                sSQL = sSQL & "CntAZI "
                sSQL = sSQL & "from "
                sSQL = sSQL & "WCONTR "
                sSQL = sSQL & "where id_Compenso = " & vIDCompenso

                Call Query_Select(sSQL, rifCodAzienda, TbContributi)

                ' Codes other than ALASS, ALAGG, ALNAS and INFOR are ignored. If a code appears
                ' twice, the last row read wins. Codes that are absent keep the 0 set at the top
                ' of the loop.
                For jj = 0 To TbContributi.Rows.Count - 1
                    Select Case TbContributi.Rows(jj).Item("Cod_aliq")
                        Case "ALASS"
                            vALASS_D = TbContributi.Rows(jj).Item("CntDIP")
                            vALASS_A = TbContributi.Rows(jj).Item("CntAZI")
                        Case "ALAGG"
                            vALAGG_D = TbContributi.Rows(jj).Item("CntDIP")
                            vALAGG_A = TbContributi.Rows(jj).Item("CntAZI")
                        Case "ALNAS"
                            vALNAS_D = TbContributi.Rows(jj).Item("CntDIP")
                            vALNAS_A = TbContributi.Rows(jj).Item("CntAZI")
                        Case "INFOR"
                            ' For INFOR only CntAZI is used; it becomes c_Infortuni on the 'C'
                            ' rows.
                            vC_Infortuni = TbContributi.Rows(jj).Item("CntAZI")
                    End Select
                Next

                '*************** ESTRAGGO I PERIODI DI COMPETENZA **************
                TBMesiCOP = New DataTable
                ' Coverage months are sorted by year and then by month, so the month list and its
                ' split into chunks follow chronological order.
                sSQL = "Select Mese_cop, "
                sSQL = sSQL & "Anno_cop "
                sSQL = sSQL & "from "
                sSQL = sSQL & "WMESIC "
                sSQL = sSQL & "where id_Compenso = " & vIDCompenso
                sSQL = sSQL & " order by Anno_cop, Mese_cop"

                Call Query_Select(sSQL, rifCodAzienda, TBMesiCOP)

                ' These counters are reset before each compensation's chunking, so RigaMesi
                ' restarts at 1 for every compensation.
                vRigaMesi = ""
                kInizio = 0
                rInizio = 0
                kr = 0
                ' More than 12 months are split into rows of at most 12. For 30 months, the outer
                ' pass runs with i = 0, 1 and 2, producing chunks of 12, 12 and 6 written with
                ' RigaMesi 1, 2 and 3.
                If TBMesiCOP.Rows.Count > 12 Then
                    For i = 0 To TBMesiCOP.Rows.Count - 1
                        kr = 1
                        Do
                            ' Each month adds an 8-character "MM/YYYY " item, so a full chunk of
                            ' 12 is 96 characters before the trailing space is cut.
                            vRigaMesi = vRigaMesi & Microsoft.VisualBasic.Right(("00" & TBMesiCOP.Rows(rInizio).Item("Mese_cop")), 2) & "/" & TBMesiCOP.Rows(rInizio).Item("Anno_cop") & " "
                            rInizio = rInizio + 1
                            ' When the last month has been read, i is set to Rows.Count so that
                            ' Next ends the outer loop. Otherwise the next pass would read
                            ' Rows(rInizio) one past the end. With exactly 24 months this stops
                            ' after the second chunk.
                            If rInizio = TBMesiCOP.Rows.Count Then
                                i = TBMesiCOP.Rows.Count
                                Exit Do
                            End If
                            kr = kr + 1
                            ' kr starts at 1 and goes past 12 after the twelfth month is appended,
                            ' which is what limits a chunk to 12.
                            If kr > 12 Then
                                Exit Do
                            End If
                        Loop

                        ' The trailing space is removed. The item just written always ends with
                        ' one, so Len is at least 8 here.
                        vRigaMesi = Microsoft.VisualBasic.Left(vRigaMesi, Len(vRigaMesi) - 1)
                        '*********************** Scriviamo Il Record *********************
                        sSQL = "Insert into WRDip ("
                        sSQL = sSQL & "Nominativo, "
                        sSQL = sSQL & "Cod_fiscale, "
                        sSQL = sSQL & "Riga, "
                        sSQL = sSQL & "Periodo, "
                        sSQL = sSQL & "vALASS_D, "
                        sSQL = sSQL & "vALAGG_D, "
                        sSQL = sSQL & "vALNAS_D, "
                        sSQL = sSQL & "vALASS_A, "
                        sSQL = sSQL & "vALAGG_A, "
                        sSQL = sSQL & "vALNAS_A, "
                        sSQL = sSQL & "Compenso, "
                        sSQL = sSQL & "Imponibile, "
                        sSQL = sSQL & "Assicurato, "
                        sSQL = sSQL & "Cod_ARP, "
                        sSQL = sSQL & "Cod_Qualifica, "
                        sSQL = sSQL & "RigaMesi, "
                        sSQL = sSQL & "nMesi, "
                        sSQL = sSQL & "StringaMesi, "
                        sSQL = sSQL & "Titolo, "
                        sSQL = sSQL & "m_Infortuni, "
                        sSQL = sSQL & "c_Infortuni, "
                        sSQL = sSQL & "ordAnnoMese, "
                        sSQL = sSQL & "tRec, "
                        sSQL = sSQL & "idCompenso) "
                        sSQL = sSQL & "Values ("
                        ' The name is wrapped in double quotes and the tax code in single quotes.
                        ' Both values were escaped above for exactly these delimiters.
                        sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                        sSQL = sSQL & vCodFiscale & "', "
                        sSQL = sSQL & vRecid & ", '"
                        sSQL = sSQL & vPeriodoRif & "', "
                        ' Every Double amount passes through Virgola before it is put into the SQL
                        ' text. Integers and Longs are concatenated directly.
                        sSQL = sSQL & Virgola(vALASS_D) & ", "
                        sSQL = sSQL & Virgola(vALAGG_D) & ", "
                        sSQL = sSQL & Virgola(vALNAS_D) & ", "
                        sSQL = sSQL & Virgola(vALASS_A) & ", "
                        sSQL = sSQL & Virgola(vALAGG_A) & ", "
                        sSQL = sSQL & Virgola(vALNAS_A) & ", "
                        sSQL = sSQL & Virgola(vCompenso) & ", "
                        sSQL = sSQL & Virgola(vImponibile) & ", "
                        sSQL = sSQL & vAssicurato & ", "
                        sSQL = sSQL & vCodArp & ", "
                        sSQL = sSQL & vCodQualifica & ", "
                        ' In VB, + binds tighter than &, so kInizio + 1 is added before
                        ' concatenation; the chunk number (1, 2, 3…) becomes RigaMesi rather than
                        ' the text "01".
                        sSQL = sSQL & kInizio + 1 & ", "
                        sSQL = sSQL & vnMesi & ", '"
                        sSQL = sSQL & vRigaMesi & "', '"
                        sSQL = sSQL & vPeriodo & "', "
                        sSQL = sSQL & vM_Infortuni & ", "
                        sSQL = sSQL & Virgola(vC_Infortuni) & ", "
                        ' The competence year followed by the two-digit month is read as one Long.
                        ' Month 7 ends in "07", so the numbers order chronologically; a
                        ' single-digit month without padding would not.
                        sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", "
                        ' 'C' marks the row that carries the compensation amounts and the coverage
                        ' months.
                        sSQL = sSQL & "'C', "
                        sSQL = sSQL & vIDCompenso & ")"

                        Call Query_Execute(sSQL, rifCodAzienda, True)
                        ' kInizio advances only after a successful insert, so the next chunk
                        ' receives the following RigaMesi.
                        kInizio = kInizio + 1
                        vRigaMesi = ""

                    Next

                ElseIf TBMesiCOP.Rows.Count >= 1 Then
                    ' 1 to 12 months fit in one row, which always gets RigaMesi 1.
                    For i = 0 To TBMesiCOP.Rows.Count - 1
                        vRigaMesi = vRigaMesi & Microsoft.VisualBasic.Right(("00" & TBMesiCOP.Rows(i).Item("Mese_cop")), 2) & "/" & TBMesiCOP.Rows(i).Item("Anno_cop") & " "
                    Next
                    '******************** TOLGO L'ULTIMO SPAZIO ******************
                    vRigaMesi = Microsoft.VisualBasic.Left(vRigaMesi, Len(vRigaMesi) - 1)

                    '*********************** Scriviamo Il Record *********************
                    sSQL = "Insert into WRDip ("
                    sSQL = sSQL & "Nominativo, "
                    sSQL = sSQL & "Cod_fiscale, "
                    sSQL = sSQL & "Riga, "
                    sSQL = sSQL & "Periodo, "
                    sSQL = sSQL & "vALASS_D, "
                    sSQL = sSQL & "vALAGG_D, "
                    sSQL = sSQL & "vALNAS_D, "
                    sSQL = sSQL & "vALASS_A, "
                    sSQL = sSQL & "vALAGG_A, "
                    sSQL = sSQL & "vALNAS_A, "
                    sSQL = sSQL & "Compenso, "
                    sSQL = sSQL & "Imponibile, "
                    sSQL = sSQL & "Assicurato, "
                    sSQL = sSQL & "Cod_ARP, "
                    sSQL = sSQL & "Cod_Qualifica, "
                    sSQL = sSQL & "RigaMesi, "
                    sSQL = sSQL & "nMesi, "
                    sSQL = sSQL & "StringaMesi, "
                    sSQL = sSQL & "Titolo, "
                    sSQL = sSQL & "m_Infortuni, "
                    sSQL = sSQL & "c_Infortuni, "
                    sSQL = sSQL & "ordAnnoMese, "
                    sSQL = sSQL & "tRec, "
                    sSQL = sSQL & "idCompenso) "
                    sSQL = sSQL & "Values ("
                    sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                    sSQL = sSQL & vCodFiscale & "', "
                    sSQL = sSQL & vRecid & ", '"
                    sSQL = sSQL & vPeriodoRif & "', "
                    sSQL = sSQL & Virgola(vALASS_D) & ", "
                    sSQL = sSQL & Virgola(vALAGG_D) & ", "
                    sSQL = sSQL & Virgola(vALNAS_D) & ", "
                    sSQL = sSQL & Virgola(vALASS_A) & ", "
                    sSQL = sSQL & Virgola(vALAGG_A) & ", "
                    sSQL = sSQL & Virgola(vALNAS_A) & ", "
                    sSQL = sSQL & Virgola(vCompenso) & ", "
                    sSQL = sSQL & Virgola(vImponibile) & ", "
                    sSQL = sSQL & vAssicurato & ", "
                    sSQL = sSQL & vCodArp & ", "
                    sSQL = sSQL & vCodQualifica & ", "
                    sSQL = sSQL & "1, "
                    sSQL = sSQL & vnMesi & ", '"
                    sSQL = sSQL & vRigaMesi & "', '"
                    sSQL = sSQL & vPeriodo & "', "
                    sSQL = sSQL & vM_Infortuni & ", "
                    sSQL = sSQL & Virgola(vC_Infortuni) & ", "
                    sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", "
                    sSQL = sSQL & "'C', "
                    sSQL = sSQL & vIDCompenso & ")"

                    Call Query_Execute(sSQL, rifCodAzienda, True)

                ElseIf TBMesiCOP.Rows.Count = 0 Then
                    ' With no coverage months, StringaMesi is a single space, and a 'C' row is
                    ' still written so the compensation's amounts appear.
                    vRigaMesi = " "
                    '*********************** Scriviamo Il Record *********************

                    sSQL = "Insert into WRDip ("
                    sSQL = sSQL & "Nominativo, "
                    sSQL = sSQL & "Cod_fiscale, "
                    sSQL = sSQL & "Riga, "
                    sSQL = sSQL & "Periodo, "
                    sSQL = sSQL & "vALASS_D, "
                    sSQL = sSQL & "vALAGG_D, "
                    sSQL = sSQL & "vALNAS_D, "
                    sSQL = sSQL & "vALASS_A, "
                    sSQL = sSQL & "vALAGG_A, "
                    sSQL = sSQL & "vALNAS_A, "
                    sSQL = sSQL & "Compenso, "
                    sSQL = sSQL & "Imponibile, "
                    sSQL = sSQL & "Assicurato, "
                    sSQL = sSQL & "Cod_ARP, "
                    sSQL = sSQL & "Cod_Qualifica, "
                    sSQL = sSQL & "RigaMesi, "
                    sSQL = sSQL & "nMesi, "
                    sSQL = sSQL & "StringaMesi, "
                    sSQL = sSQL & "Titolo, "
                    sSQL = sSQL & "m_Infortuni, "
                    sSQL = sSQL & "c_Infortuni, "
                    sSQL = sSQL & "ordAnnoMese, "
                    sSQL = sSQL & "tRec, "
                    sSQL = sSQL & "idCompenso) "
                    sSQL = sSQL & "Values ("
                    sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                    sSQL = sSQL & vCodFiscale & "', "
                    sSQL = sSQL & vRecid & ", '"
                    sSQL = sSQL & vPeriodoRif & "', "
                    sSQL = sSQL & Virgola(vALASS_D) & ", "
                    sSQL = sSQL & Virgola(vALAGG_D) & ", "
                    sSQL = sSQL & Virgola(vALNAS_D) & ", "
                    sSQL = sSQL & Virgola(vALASS_A) & ", "
                    sSQL = sSQL & Virgola(vALAGG_A) & ", "
                    sSQL = sSQL & Virgola(vALNAS_A) & ", "
                    sSQL = sSQL & Virgola(vCompenso) & ", "
                    sSQL = sSQL & Virgola(vImponibile) & ", "
                    sSQL = sSQL & vAssicurato & ", "
                    sSQL = sSQL & vCodArp & ", "
                    sSQL = sSQL & vCodQualifica & ", "
                    sSQL = sSQL & "1, "
                    sSQL = sSQL & vnMesi & ", '"
                    sSQL = sSQL & vRigaMesi & "', '"
                    sSQL = sSQL & vPeriodo & "', "
                    sSQL = sSQL & vM_Infortuni & ", "
                    sSQL = sSQL & Virgola(vC_Infortuni) & ", "
                    sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", "
                    sSQL = sSQL & "'C', "
                    sSQL = sSQL & vIDCompenso & ")"
                    Call Query_Execute(sSQL, rifCodAzienda, True)

                End If


                '************* RICERCO I PERIODI DI COMPETENZA DELL'INFORTUNIO *****************
                TBMesiINF = New DataTable
                ' Injury months are read and sorted the same way as the coverage months, also
                ' keyed by id_Compenso.
                sSQL = "Select Mese_inf, "
                sSQL = sSQL & "Anno_inf "
                sSQL = sSQL & "from "
                sSQL = sSQL & "WMESII "
                sSQL = sSQL & "where id_Compenso = " & vIDCompenso
                sSQL = sSQL & " order by Anno_inf, Mese_inf"

                Call Query_Select(sSQL, rifCodAzienda, TBMesiINF)

                vRigaMesi = ""
                kInizio = 0
                rInizio = 0
                kr = 0
                ' The same chunking by 12 applies. When there are no injury months, neither branch
                ' runs and no 'I' row is written.
                If TBMesiINF.Rows.Count > 12 Then
                    For j = 0 To TBMesiINF.Rows.Count - 1
                        kr = 1
                        Do
                            vRigaMesi = vRigaMesi & Microsoft.VisualBasic.Right(("00" & TBMesiINF.Rows(rInizio).Item("Mese_inf")), 2) & "/" & TBMesiINF.Rows(rInizio).Item("Anno_inf") & " "
                            rInizio = rInizio + 1
                            If rInizio = TBMesiINF.Rows.Count Then
                                j = TBMesiINF.Rows.Count
                                Exit Do
                            End If
                            kr = kr + 1
                            If kr > 12 Then
                                Exit Do
                            End If
                        Loop

                        vRigaMesi = Microsoft.VisualBasic.Left(vRigaMesi, Len(vRigaMesi) - 1)
                        '*********************** Scriviamo Il Record *********************
                        sSQL = "Insert into WRDip ("
                        sSQL = sSQL & "Nominativo, "
                        sSQL = sSQL & "Cod_fiscale, "
                        sSQL = sSQL & "Riga, "
                        sSQL = sSQL & "Periodo, "
                        sSQL = sSQL & "vALASS_D, "
                        sSQL = sSQL & "vALAGG_D, "
                        sSQL = sSQL & "vALNAS_D, "
                        sSQL = sSQL & "vALASS_A, "
                        sSQL = sSQL & "vALAGG_A, "
                        sSQL = sSQL & "vALNAS_A, "
                        sSQL = sSQL & "Compenso, "
                        sSQL = sSQL & "Imponibile, "
                        sSQL = sSQL & "Assicurato, "
                        sSQL = sSQL & "Cod_ARP, "
                        sSQL = sSQL & "Cod_Qualifica, "
                        sSQL = sSQL & "RigaMesi, "
                        sSQL = sSQL & "nMesi, "
                        sSQL = sSQL & "StringaMesi, "
                        sSQL = sSQL & "Titolo, "
                        sSQL = sSQL & "m_Infortuni, "
                        sSQL = sSQL & "c_Infortuni, "
                        sSQL = sSQL & "ordAnnoMese, "
                        sSQL = sSQL & "tRec, "
                        sSQL = sSQL & "idCompenso) "
                        sSQL = sSQL & "Values ("
                        sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                        sSQL = sSQL & vCodFiscale & "', "
                        sSQL = sSQL & vRecid & ", '"
                        sSQL = sSQL & vPeriodoRif & "', "
                        ' The amount, code and flag columns are written as 0, so within a
                        ' compensation only its 'C' row carries figures; a sum over WRDip counts
                        ' them once.
                        sSQL = sSQL & "0, "    ' 'vALASS_D
                        sSQL = sSQL & "0, "    '"vALAGG_D, "
                        sSQL = sSQL & "0, "    '"vALNAS_D, "
                        sSQL = sSQL & "0, "    '"vALASS_A, "
                        sSQL = sSQL & "0, "    '"vALAGG_A, "
                        sSQL = sSQL & "0, "    '"vALNAS_A, "
                        sSQL = sSQL & "0, "    '"Compenso, "
                        sSQL = sSQL & "0, "    '"Imponibile, "
                        sSQL = sSQL & "0, "    '"Assicurato, "
                        sSQL = sSQL & "0, "    '"Cod_ARP, "
                        sSQL = sSQL & "0, "    '"Cod_Qualifica, "
                        ' The chunk number goes into RigaMesi, as in the 'C' chunks; kInizio was
                        ' reset to 0 before this section.
                        sSQL = sSQL & kInizio + 1 & ", "   '"RigaMesi, "
                        sSQL = sSQL & "0, "            '"nMesi, "
                        ' The injury month list goes into StringaMesi, and the literal adds one
                        ' space after it.
                        sSQL = sSQL & "'" & vRigaMesi & " ', " '"StringaMesi, "
                        sSQL = sSQL & "' ', "    '"Titolo, "
                        sSQL = sSQL & "0, "      '"m_Infortuni, "
                        sSQL = sSQL & "0, "  '" c_Infortuni, "
                        sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", " '"ordAnnoMese, "
                        ' 'I' tags the row as an injury-month row. It keeps the compensation's
                        ' idCompenso and ordAnnoMese, so it groups and sorts with its 'C' row.
                        sSQL = sSQL & "'I', "    '"tRec, "
                        sSQL = sSQL & vIDCompenso & ")"
                        Call Query_Execute(sSQL, rifCodAzienda, True)
                        kInizio = kInizio + 1
                        vRigaMesi = ""

                    Next

                ElseIf TBMesiINF.Rows.Count >= 1 Then
                    ' 1 to 12 injury months are joined into one 'I' row with RigaMesi 1.
                    For j = 0 To TBMesiINF.Rows.Count - 1
                        vRigaMesi = vRigaMesi & Microsoft.VisualBasic.Right(("00" & TBMesiINF.Rows(j).Item("Mese_inf")), 2) & "/" & TBMesiINF.Rows(j).Item("Anno_inf") & " "
                    Next
                    '******************** TOLGO L'ULTIMO SPAZIO ******************
                    vRigaMesi = Microsoft.VisualBasic.Left(vRigaMesi, Len(vRigaMesi) - 1)
                    '*********************** Scriviamo Il Record *********************
                    sSQL = "Insert into WRDip ("
                    sSQL = sSQL & "Nominativo, "
                    sSQL = sSQL & "Cod_fiscale, "
                    sSQL = sSQL & "Riga, "
                    sSQL = sSQL & "Periodo, "
                    sSQL = sSQL & "vALASS_D, "
                    sSQL = sSQL & "vALAGG_D, "
                    sSQL = sSQL & "vALNAS_D, "
                    sSQL = sSQL & "vALASS_A, "
                    sSQL = sSQL & "vALAGG_A, "
                    sSQL = sSQL & "vALNAS_A, "
                    sSQL = sSQL & "Compenso, "
                    sSQL = sSQL & "Imponibile, "
                    sSQL = sSQL & "Assicurato, "
                    sSQL = sSQL & "Cod_ARP, "
                    sSQL = sSQL & "Cod_Qualifica, "
                    sSQL = sSQL & "RigaMesi, "
                    sSQL = sSQL & "nMesi, "
                    sSQL = sSQL & "StringaMesi, "
                    sSQL = sSQL & "Titolo, "
                    sSQL = sSQL & "m_Infortuni, "
                    sSQL = sSQL & "c_Infortuni, "
                    sSQL = sSQL & "ordAnnoMese, "
                    sSQL = sSQL & "tRec, "
                    sSQL = sSQL & "idCompenso) "
                    sSQL = sSQL & "Values ("
                    sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                    sSQL = sSQL & vCodFiscale & "', "
                    sSQL = sSQL & vRecid & ", '"
                    sSQL = sSQL & vPeriodoRif & "', "
                    sSQL = sSQL & "0, "    ' 'vALASS_D
                    sSQL = sSQL & "0, "    '"vALAGG_D, "
                    sSQL = sSQL & "0, "    '"vALNAS_D, "
                    sSQL = sSQL & "0, "    '"vALASS_A, "
                    sSQL = sSQL & "0, "    '"vALAGG_A, "
                    sSQL = sSQL & "0, "    '"vALNAS_A, "
                    sSQL = sSQL & "0, "    '"Compenso, "
                    sSQL = sSQL & "0, "    '"Imponibile, "
                    sSQL = sSQL & "0, "    '"Assicurato, "
                    sSQL = sSQL & "0, "    '"Cod_ARP, "
                    sSQL = sSQL & "0, "    '"Cod_Qualifica, "
                    sSQL = sSQL & "1" & ", "   '"RigaMesi, "
                    sSQL = sSQL & "0, "            '"nMesi, "
                    sSQL = sSQL & "'" & vRigaMesi & " ', " '"StringaMesi, "
                    sSQL = sSQL & "' ', "    '"Titolo, "
                    sSQL = sSQL & "0, "      '"m_Infortuni, "
                    sSQL = sSQL & "0, "  '" c_Infortuni, "
                    sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", " '"ordAnnoMese, "
                    sSQL = sSQL & "'I', "    '"tRec, "
                    sSQL = sSQL & vIDCompenso & ")"
                    Call Query_Execute(sSQL, rifCodAzienda, True)
                End If

                '************* ADESSO RICERCHIAMO I DATI SUGLI EVENTI_GS (CO.CO.CO. C/O DOMICILIO, PENSIONAMENTO) DEL DIPENDENTE **********************
                Dim TBEventi_GS As New DataTable
                Dim vData_Evento As Long = 0

                ' The events are read for the id that getIdCoCoCo returns for this compensation,
                ' matched against EVENTI_GS.id_Dipendente; they are not filtered by period.
                sSQL = "SELECT EVENTI_GS.id_Evento, EVENTI_GS.TipoImpiego, EVENTI_GS.Data_inizio_c, EVENTI_GS.Data_fine_c, EVENTI_GS.Data_fine_a, EVENTI_GS.Cod_evento "
                sSQL = sSQL & "FROM (EVENTI_GS) "
                sSQL = sSQL & "WHERE (((EVENTI_GS.[id_Dipendente]) = " & getIdCoCoCo(vIDCompenso) & ")) "
                ' CDate converts Data_inizio_c, so the events sort by date value rather than as
                ' text.
                sSQL = sSQL & "ORDER BY CDate(Data_inizio_c);"

                Call Query_Select(sSQL, rifCodAzienda, TBEventi_GS)

                ' kr is reused as the event row index here, so it must start again at 0 for each
                ' compensation.
                kInizio = 0
                vRigaCompenso = ""
                kMyr = 0
                kr = 0
                kZ = 0
                ' More than 3 events are split into rows of at most 3. With 7 events, the blocks
                ' hold 3, 3 and 1 events with RigaMesi 1, 2 and 3. Exactly 3 events take the
                ' single-row branch.
                If TBEventi_GS.Rows.Count > 3 Then
                    For kMyr = 0 To TBEventi_GS.Rows.Count - 1
                        kZ = 0
                        Do
                            ' Each event is appended as TipoImpiego, start date, end date, a
                            ' second date slot and Cod_evento, with no separators. The text is
                            ' recovered by position, so the padding below keeps the segments
                            ' aligned when dates are 10 characters wide.
                            vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("TipoImpiego")
                            vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("Data_inizio_c")
                            ' An empty Data_fine_c is replaced by 10 spaces so that the following
                            ' fields stay at the same offset.
                            If TBEventi_GS.Rows(kr).Item("Data_fine_c").ToString.Trim = "" Then
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                            Else
                                vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("Data_fine_c")
                            End If
                            ' For type "I" the second date slot is always blank. Cod_evento is
                            ' appended only when Data_fine_c is present; otherwise 10 + 3 spaces
                            ' fill both slots.
                            If TBEventi_GS.Rows(kr).Item("TipoImpiego") = "I" Then
                                If TBEventi_GS.Rows(kr).Item("Data_fine_c").ToString.Trim = "" Then
                                    vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                    vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(3)
                                Else
                                    vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                    vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("Cod_evento")
                                End If
                            Else
                                ' For other types the second slot is Data_fine_a. Without it, 13
                                ' spaces replace both the date and Cod_evento.
                                If TBEventi_GS.Rows(kr).Item("Data_fine_a").ToString.Trim = "" Then
                                    vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                    vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(3)
                                Else
                                    vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("Data_fine_a")
                                    vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kr).Item("Cod_evento")
                                End If
                            End If
                            ' When the last event has been appended, kMyr is set to Rows.Count so
                            ' that Next ends the outer loop instead of reading past the end.
                            kr = kr + 1
                            If kr = TBEventi_GS.Rows.Count Then
                                kMyr = TBEventi_GS.Rows.Count
                                Exit Do
                            End If
                            kZ = kZ + 1
                            ' kZ reaches 3 after the third event of a block, which caps a block at
                            ' 3 events.
                            If kZ > 2 Then
                                Exit Do
                            End If
                        Loop


                        If kMyr = TBEventi_GS.Rows.Count Then
                            vData_Evento = TBEventi_GS.Rows(kMyr - 1).Item("id_Evento")
                        Else
                            vData_Evento = TBEventi_GS.Rows(kMyr).Item("id_Evento")
                        End If

                        sSQL = "Insert into WRDip ("
                        sSQL = sSQL & "Nominativo, "
                        sSQL = sSQL & "Cod_fiscale, "
                        sSQL = sSQL & "Riga, "
                        sSQL = sSQL & "Periodo, "
                        sSQL = sSQL & "vALASS_D, "
                        sSQL = sSQL & "vALAGG_D, "
                        sSQL = sSQL & "vALNAS_D, "
                        sSQL = sSQL & "vALASS_A, "
                        sSQL = sSQL & "vALAGG_A, "
                        sSQL = sSQL & "vALNAS_A, "
                        sSQL = sSQL & "Compenso, "
                        sSQL = sSQL & "Imponibile, "
                        sSQL = sSQL & "Assicurato, "
                        sSQL = sSQL & "Cod_ARP, "
                        sSQL = sSQL & "Cod_Qualifica, "
                        sSQL = sSQL & "RigaMesi, "
                        sSQL = sSQL & "nMesi, "
                        sSQL = sSQL & "StringaMesi, "
                        sSQL = sSQL & "Titolo, "
                        sSQL = sSQL & "m_Infortuni, "
                        sSQL = sSQL & "c_Infortuni, "
                        sSQL = sSQL & "ordAnnoMese, "
                        sSQL = sSQL & "tRec, "
                        sSQL = sSQL & "idCompenso) "
                        sSQL = sSQL & "Values ("
                        sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                        sSQL = sSQL & vCodFiscale & "', "
                        sSQL = sSQL & vRecid & ", '"
                        sSQL = sSQL & vPeriodoRif & "', "
                        sSQL = sSQL & "0, "    ' 'vALASS_D
                        sSQL = sSQL & "0, "    '"vALAGG_D, "
                        sSQL = sSQL & "0, "    '"vALNAS_D, "
                        sSQL = sSQL & "0, "    '"vALASS_A, "
                        sSQL = sSQL & "0, "    '"vALAGG_A, "
                        sSQL = sSQL & "0, "    '"vALNAS_A, "
                        sSQL = sSQL & "0, "    '"Compenso, "
                        sSQL = sSQL & "0, "    '"Imponibile, "
                        sSQL = sSQL & "0, "    '"Assicurato, "
                        sSQL = sSQL & "0, "    '"Cod_ARP, "
                        sSQL = sSQL & "0, "    '"Cod_Qualifica, "
                        ' As with the month chunks, kInizio + 1 numbers the event blocks from 1
                        ' for each compensation.
                        sSQL = sSQL & kInizio + 1 & ", "   '"RigaMesi, "
                        sSQL = sSQL & "0, "            '"nMesi, "
                        ' Single quotes in the event text are doubled because it is placed inside
                        ' '...'.
                        sSQL = sSQL & "'" & Replace(vRigaCompenso, "'", "''") & "', "  '"StringaMesi, "
                        sSQL = sSQL & "' ', "    '"Titolo, "
                        sSQL = sSQL & "0, "      '"m_Infortuni, "
                        sSQL = sSQL & "0, "  '" c_Infortuni, "
                        sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", " '"ordAnnoMese, "
                        ' 'R' tags rows that carry event text only. Like the 'I' rows, all their
                        ' amounts are 0.
                        sSQL = sSQL & "'R',"    ' " tRec"
                        sSQL = sSQL & vIDCompenso & ") "
                        Call Query_Execute(sSQL, rifCodAzienda, True)

                        kInizio = kInizio + 1
                        vRigaCompenso = ""
                    Next

                ElseIf TBEventi_GS.Rows.Count >= 1 Then
                    ' One to three events are concatenated with the same layout as above and
                    ' written as one row.
                    For kZ = 0 To TBEventi_GS.Rows.Count - 1
                        vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("TipoImpiego")
                        vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("Data_inizio_c")
                        If TBEventi_GS.Rows(kZ).Item("Data_fine_c").ToString.Trim = "" Then
                            vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                        Else
                            vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("Data_fine_c")
                        End If
                        If TBEventi_GS.Rows(kZ).Item("TipoImpiego") = "I" Then
                            If TBEventi_GS.Rows(kZ).Item("Data_fine_c").ToString.Trim = "" Then
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(3)
                            Else
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("Cod_evento")
                            End If
                        Else
                            If TBEventi_GS.Rows(kZ).Item("Data_fine_a").ToString.Trim = "" Then
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(10)
                                vRigaCompenso = vRigaCompenso & Microsoft.VisualBasic.Space(3)
                            Else
                                vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("Data_fine_a")
                                vRigaCompenso = vRigaCompenso & TBEventi_GS.Rows(kZ).Item("Cod_evento")
                            End If
                        End If
                    Next


                    If kMyr = TBEventi_GS.Rows.Count Then
                        vData_Evento = TBEventi_GS.Rows(kMyr - 1).Item("id_Evento")
                    Else
                        vData_Evento = TBEventi_GS.Rows(kMyr).Item("id_Evento")
                    End If
                    sSQL = "Insert into WRDip ("
                    sSQL = sSQL & "Nominativo, "
                    sSQL = sSQL & "Cod_fiscale, "
                    sSQL = sSQL & "Riga, "
                    sSQL = sSQL & "Periodo, "
                    sSQL = sSQL & "vALASS_D, "
                    sSQL = sSQL & "vALAGG_D, "
                    sSQL = sSQL & "vALNAS_D, "
                    sSQL = sSQL & "vALASS_A, "
                    sSQL = sSQL & "vALAGG_A, "
                    sSQL = sSQL & "vALNAS_A, "
                    sSQL = sSQL & "Compenso, "
                    sSQL = sSQL & "Imponibile, "
                    sSQL = sSQL & "Assicurato, "
                    sSQL = sSQL & "Cod_ARP, "
                    sSQL = sSQL & "Cod_Qualifica, "
                    sSQL = sSQL & "RigaMesi, "
                    sSQL = sSQL & "nMesi, "
                    sSQL = sSQL & "StringaMesi, "
                    sSQL = sSQL & "Titolo, "
                    sSQL = sSQL & "m_Infortuni, "
                    sSQL = sSQL & "c_Infortuni, "
                    sSQL = sSQL & "ordAnnoMese, "
                    sSQL = sSQL & "tRec, "
                    sSQL = sSQL & "idCompenso) "
                    sSQL = sSQL & "Values ("
                    sSQL = sSQL & "" & Chr(34) & vNominativo & Chr(34) & ", '"
                    sSQL = sSQL & vCodFiscale & "', "
                    sSQL = sSQL & vRecid & ", '"
                    sSQL = sSQL & vPeriodoRif & "', "
                    sSQL = sSQL & "0, "    ' 'vALASS_D
                    sSQL = sSQL & "0, "    '"vALAGG_D, "
                    sSQL = sSQL & "0, "    '"vALNAS_D, "
                    sSQL = sSQL & "0, "    '"vALASS_A, "
                    sSQL = sSQL & "0, "    '"vALAGG_A, "
                    sSQL = sSQL & "0, "    '"vALNAS_A, "
                    sSQL = sSQL & "0, "    '"Compenso, "
                    sSQL = sSQL & "0, "    '"Imponibile, "
                    sSQL = sSQL & "0, "    '"Assicurato, "
                    sSQL = sSQL & "0, "    '"Cod_ARP, "
                    sSQL = sSQL & "0, "    '"Cod_Qualifica, "
                    ' A single block always gets RigaMesi 1. A space is also appended after the
                    ' event text in StringaMesi.
                    sSQL = sSQL & "1" & ", "   '"RigaMesi, "
                    sSQL = sSQL & "0, "            '"nMesi, "
                    sSQL = sSQL & "'" & Replace(vRigaCompenso, "'", "''") & " ', "  '"StringaMesi, "
                    sSQL = sSQL & "' ', "    '"Titolo, "
                    sSQL = sSQL & "0, "      '"m_Infortuni, "
                    sSQL = sSQL & "0, "  '" c_Infortuni, "
                    sSQL = sSQL & CLng(vAnnoComp & Microsoft.VisualBasic.Right(("00" & vMeseComp), 2)) & ", " '"ordAnnoMese, "
                    sSQL = sSQL & "'R', "    ' " tRec"
                    sSQL = sSQL & vIDCompenso & ") "
                    Call Query_Execute(sSQL, rifCodAzienda, True)
                End If
            Next
        Catch ex As Exception
            ' The error is recorded through RegistraErrore with the form name and this procedure's
            ' name. The Err object is filled when the exception is caught, so its number and
            ' description describe that exception.
            Call RegistraErrore(rifCodAzienda, Name, "PreparaTotaliGS", Err.Number, Err.Description)
            ' A generic message is shown and the procedure returns. Rows already inserted stay in
            ' WRDip, and the remaining compensations are not processed.
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
