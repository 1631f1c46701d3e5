Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills WRDip with one or more rows per payment of each active collaborator in the current
    ''' period. pPeriodo is "TOTALI" (in any case) for the whole filing. Otherwise its first two
    ''' characters are read as the month and its last four as the year, so "03/2015" selects month 3
    ''' of 2015.
    ''' </summary>
    Private Sub PreparaTotaliGSOld(ByVal pPeriodo As String)
        ' intC walks the rows of tbTotComp; every other working variable below is reset on each
        ' pass and describes only the payment at row intC.
        Dim intC As Integer
        Dim intD As Integer
        Dim intF As Integer
        Dim intA As Integer
        Dim intMeseComp As Integer
        Dim intAnnoComp As Integer
        ' dblT holds the payment's Compenso and dblTI its Imponibile. When the months are split
        ' over several lines, both are zeroed after the first line is written.
        Dim dblT As Double
        Dim dblTI As Double
        Dim lngIDCompenso As Long
        Dim lngRiga As Integer
        Dim intIndice As Integer
        Dim intCicloComp As Integer
        Dim strNominativo As String
        Dim strCodFisc As String
        Dim strPeriodo As String
        Dim strStringaMesi As String
        Dim strTitolo As String
        Dim dblValore As Double
        ' dblT1 to dblT3 take the CntDIP share of the ALASS, ALAGG and ALNAS rows, and dblTI1 to
        ' dblTI3 take the CntAZI share of the same codes. They stay 0 when a code has no row in
        ' WCONTR.
        Dim dblT1 As Double
        Dim dblT2 As Double
        Dim dblT3 As Double
        Dim dblTI1 As Double
        Dim dblTI2 As Double
        Dim dblTI3 As Double
        ' dblCi takes CntAZI of the INFOR row and is written as c_Infortuni on 'C' rows only.
        Dim dblCi As Double
        Dim intMInf As Integer
        Dim intIndice1 As Integer
        Dim tbTotComp As System.Data.DataTable
        Dim intMesiInAnnoMese As Integer
        Dim strRigaMesiDip As String
        Dim strPeriodoI As String
        ' For each month list, the T index counts months within one output line, the DB index
        ' points at the next month row to read, and the A index only drives the repetition. The
        ' I-suffixed copies serve the WMESII months.
        Dim idxT_Mesi As Integer
        Dim idxDB_Mesi As Integer
        Dim idxA_Mesi As Integer
        Dim idxT_MesiI As Integer
        Dim idxDB_MesiI As Integer
        Dim idxA_MesiI As Integer
        Dim tbAliqAZIDIP As System.Data.DataTable
        Dim tbMesiC As System.Data.DataTable
        Dim tbMesiI As System.Data.DataTable

        Try

            ' The table is created empty here and filled by Query_Select below. Each row is one
            ' payment together with the employee's name and tax code.
            tbTotComp = New DataTable

            'siamo in gestione stampe
            sSQL = "SELECT DIPENDENTI.Cod_fiscale, "
            sSQL += "WCOMP.Riga, "
            sSQL += "DIPENDENTI.Cognome, "
            sSQL += "DIPENDENTI.Nome, " 'MOD 15072015
            sSQL += "WCOMP.id_Compenso, "
            sSQL += "WCOMP.Mese_comp, "
            sSQL += "WCOMP.Anno_comp, "
            sSQL += "WCOMP.Compenso, "
            sSQL += "WCOMP.Imponibile, "
            sSQL += "WCOMP.flAssicurato, "
            sSQL += "WCOMP.Cod_ARP, "
            sSQL += "WCOMP.Cod_qualifica, "
            sSQL += "WCOMP.nMesi, "
            sSQL += "WCOMP.m_Infortuni, "
            sSQL += "STORICO_DIP.Attivo "
            ' With inner joins, a payment with no matching DIPENDENTI row, or no STORICO_DIP row
            ' for its period, is left out of the result.
            sSQL += "FROM (DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente) "
            ' STORICO_DIP is matched on both period and employee, so the flCoCoCo and Attivo flags
            ' tested in the WHERE clause are those of the payment's own period.
            sSQL += "INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) AND "
            ' This fragment ends on a closing parenthesis with no trailing space, and the next one
            ' starts with WHERE. Keep the two joined in that form when editing.
            sSQL += "(WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente) AND (DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente)"
            ' The parenthesis opened right after WHERE is closed by the month filter in one branch
            ' and by the lone ")" in the other, so any new condition must keep that balance. Only
            ' payments whose Compenso plus m_Infortuni is above zero are read.
            sSQL += "WHERE(((WCOMP.Compenso + WCOMP.m_Infortuni) > 0) And (([STORICO_DIP].[flCoCoCo]) = -1) And (([STORICO_DIP].[Attivo]) = -1) "
            ' rifIDPeriodo is concatenated as a number. It restricts STORICO_DIP, and through the
            ' join WCOMP, to that single period.
            sSQL = sSQL & "And (([STORICO_DIP].[id_Periodo]) = " & rifIDPeriodo & ") "
            ' The comparison ignores case, so "Totali" also selects the whole filing.
            If UCase(pPeriodo) <> "TOTALI" Then
                'MOD 18112013
                sSQL = sSQL & "And (([WCOMP].[Anno_comp]) = " & CInt(Strings.Right(pPeriodo, 4)) & ") "
                ' Only the first two and the last four characters are read, so the separator
                ' between them is ignored. A month written as one digit, such as "3/2015", gives
                ' "3/" to CInt and ends in the Catch.
                sSQL = sSQL & "And (([WCOMP].[Mese_comp]) = " & CInt(Strings.Left(pPeriodo, 2)) & ")) "
                'MOD 15072015 - PER IL RINTRACCIO DEL PERIODO
                'MOD 03022015
                strPeriodoI = "DETTAGLIO DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - periodo di pagamento: " & Replace(pPeriodo, "'", "''")
            Else
                sSQL = sSQL & ")"
                ' No month or year filter is added in this branch. Every qualifying payment of the
                ' period is read, whatever its competence month.
                strPeriodoI = "DETTAGLIO DI COMPENSI E CONTRIBUTI DEI GIORNALISTI PARASUBORDINATI - riferimento: INTERA DENUNCIA"
            End If
            'MOD 15072015
            sSQL &= "ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, WCOMP.Anno_comp, WCOMP.Mese_comp;"

            ' Rows arrive sorted by surname, name, year and month. The inserts below follow that
            ' order, one payment at a time.
            Call Query_Select(sSQL, rifCodAzienda, tbTotComp)

            strNominativo = ""
            strCodFisc = ""
            lngRiga = 0
            strPeriodo = ""
            dblT1 = 0
            dblT2 = 0
            dblT3 = 0
            dblTI1 = 0
            dblTI2 = 0
            dblTI3 = 0
            dblT = 0
            dblTI = 0
            intA = 0
            intD = 0
            intF = 0
            strRigaMesiDip = ""
            strStringaMesi = ""
            strTitolo = ""
            intMesiInAnnoMese = 0
            intMeseComp = 0
            intAnnoComp = 0
            lngIDCompenso = 0
            intMInf = 0
            dblValore = 0
            dblCi = 0
            'SVUOTO TABELLA
            sSQL = "Delete * from WRDip"
            ' WRDip is emptied before any insert, so after a run it holds only the rows built
            ' here. Calling the routine twice does not duplicate them.
            Call Query_Execute(sSQL, rifCodAzienda, True)
            ' Each row of tbTotComp is one payment; its id_Compenso is used below to read its
            ' contributions and its months.
            For intC = 0 To tbTotComp.Rows.Count - 1
                'trasferisco i dati incorrenti e azzero
                strNominativo = ""
                strCodFisc = ""
                lngRiga = 0
                strPeriodo = ""
                dblT1 = 0
                dblT2 = 0
                dblT3 = 0
                dblTI1 = 0
                dblTI2 = 0
                dblTI3 = 0
                dblT = 0
                dblTI = 0
                intA = 0
                intD = 0
                intF = 0
                intMesiInAnnoMese = 0
                strRigaMesiDip = ""
                strStringaMesi = ""
                strTitolo = ""
                intMeseComp = 0
                intAnnoComp = 0
                lngIDCompenso = 0
                intMInf = 0
                dblValore = 0
                dblCi = 0

                ' Double quotes are doubled because the name is written between double quotes in
                ' the insert. The tax code below goes between single quotes, so its apostrophes
                ' are doubled instead.
                strNominativo = Replace(Trim(tbTotComp.Rows(intC).Item("Cognome")) & " " & Trim(tbTotComp.Rows(intC).Item("nome")), """", """""")
                ' A tax code without apostrophes passes through unchanged.
                strCodFisc = Replace(CStr(tbTotComp.Rows(intC).Item("Cod_fiscale")), "'", "''")

                ' Riga is copied as it is into each WRDip row of this payment, both 'C' and 'I'.
                lngRiga = CInt(tbTotComp.Rows(intC).Item("Riga"))

                ' The month is padded to two digits: Mese_comp 3 with Anno_comp 2015 gives
                ' "03/2015".
                strPeriodo = Strings.Right("00" & tbTotComp.Rows(intC).Item("Mese_comp"), 2) & "/" & tbTotComp.Rows(intC).Item("Anno_comp")
                dblT = CDbl(tbTotComp.Rows(intC).Item("Compenso"))
                dblTI = CDbl(tbTotComp.Rows(intC).Item("Imponibile"))
                ' flAssicurato, Cod_arp and Cod_qualifica are written only on 'C' rows; 'I' rows
                ' carry 0 for them.
                intA = CInt(tbTotComp.Rows(intC).Item("flAssicurato"))

                ' A missing Cod_arp is stored as 0.
                If tbTotComp.Rows(intC).IsNull("Cod_arp") = True Then
                    intD = 0
                Else
                    intD = CInt(tbTotComp.Rows(intC).Item("Cod_arp"))
                End If

                intF = CInt(tbTotComp.Rows(intC).Item("Cod_qualifica"))

                ' nMesi comes straight from WCOMP and is not compared with the number of month
                ' rows read below. It is written on 'C' rows, and 'I' rows write 0.
                intMesiInAnnoMese = CInt(tbTotComp.Rows(intC).Item("nMesi"))
                intMeseComp = CInt(tbTotComp.Rows(intC).Item("Mese_comp"))
                intAnnoComp = CInt(tbTotComp.Rows(intC).Item("Anno_comp"))
                ' id_Compenso is the key for the three follow-up reads: contributions from WCONTR,
                ' months from WMESIC and months from WMESII.
                lngIDCompenso = CLng(tbTotComp.Rows(intC).Item("id_Compenso"))

                intMInf = CInt(tbTotComp.Rows(intC).Item("m_Infortuni"))

                'apro i contributi per ogni riga di compenso
                tbAliqAZIDIP = New DataTable

                sSQL = "Select Cod_aliq, "
                sSQL += "CntDIP, "
                sSQL += "CntAZI "
                sSQL += "from "
                sSQL += "WCONTR "
                sSQL = sSQL & "where id_Compenso = " & lngIDCompenso

                ' A fresh table is created for every payment, so rows from one payment never mix
                ' with those of the next.
                Call Query_Select(sSQL, rifCodAzienda, tbAliqAZIDIP)

                'carico totali comp contributi dipendente e azienda 
                For intCicloComp = 0 To tbAliqAZIDIP.Rows.Count - 1
                    ' Codes other than these four are ignored, and if a code appears twice the
                    ' last row wins. For INFOR only the company share is kept.
                    Select Case tbAliqAZIDIP.Rows(intCicloComp).Item("Cod_aliq") 'APERTURA CICLO
                        Case "ALASS" 'CASSA
                            dblT1 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntDIP"))
                            dblTI1 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntAZI"))
                        Case "ALAGG" 'FONDO SUP. CASSA
                            dblT2 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntDIP"))
                            dblTI2 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntAZI"))
                        Case "ALNAS" 'NASPI
                            dblT3 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntDIP"))
                            dblTI3 = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntAZI"))
                        Case "INFOR" 'INFORTUNI
                            ' With several rows for one code, each assignment overwrites the
                            ' previous one rather than adding to it.
                            dblCi = CDbl(tbAliqAZIDIP.Rows(intCicloComp).Item("CntAZI"))
                    End Select
                Next

                'apro i mesi denunciati, servono come riferimento
                tbMesiC = New DataTable

                ' Sorted by year, then month, so the printed list is chronological.
                sSQL = "Select Mese_cop, "
                sSQL += "Anno_cop "
                sSQL += "from "
                sSQL += "WMESIC "
                sSQL = sSQL & "where id_Compenso = " & lngIDCompenso
                sSQL += " order by Anno_cop, Mese_cop"

                Call Query_Select(sSQL, rifCodAzienda, tbMesiC)

                'carico stringa mesi (Se > 13 spezzo le righe OSS. NO STRINGA!!!!!)
                strRigaMesiDip = ""
                ' intIndice counts the 12-month lines already written for this payment, so
                ' RigaMesi numbers them from 1.
                intIndice = 0
                ' idxDB_Mesi keeps advancing across lines, so the second line starts at the 13th
                ' month. For example, with 25 months it starts at row 12, and the third line at
                ' row 24.
                idxDB_Mesi = 0
                idxT_Mesi = 0
                'invio le righe dettaglio x 12 mesi e poi per il rimanente per cui i totali dovranno essere a zero.
                If tbMesiC.Rows.Count > 12 Then
                    ' idxA_Mesi only drives the repetition; the month actually read is idxDB_Mesi.
                    ' Once the last month has been read, idxA_Mesi is set to the row count, so the
                    ' outer loop ends after this line is inserted. Example: 25 months give lines
                    ' of 12, 12 and 1, with RigaMesi 1, 2 and 3.
                    For idxA_Mesi = 0 To tbMesiC.Rows.Count - 1
                        'trasf delle prime 12 righe
                        For idxT_Mesi = 1 To 12
                            ' Each month is padded to two digits and followed by a space, so 3 and
                            ' 2015 add "03/2015 ". Twelve months make a line of 95 characters once
                            ' the last space is dropped.
                            strRigaMesiDip &= Strings.Right("00" & tbMesiC.Rows(idxDB_Mesi).Item("Mese_cop"), 2) & "/" & tbMesiC.Rows(idxDB_Mesi).Item("Anno_cop") & " "
                            idxDB_Mesi += 1

                            If idxDB_Mesi = tbMesiC.Rows.Count Then
                                idxA_Mesi = tbMesiC.Rows.Count
                                Exit For
                            End If
                        Next

                        'toglie ultimo spazio
                        strRigaMesiDip = Strings.Left(strRigaMesiDip, Len(strRigaMesiDip) - 1)

                        'MOD 20052014
                        sSQL = "Insert into WRDip ("
                        sSQL &= "Nominativo, "
                        sSQL &= "Cod_fiscale, "
                        sSQL &= "Riga, "
                        sSQL &= "Periodo, "
                        sSQL &= "vALASS_D, "
                        sSQL &= "vALAGG_D, "
                        sSQL &= "vALNAS_D, "
                        sSQL &= "vALASS_A, "
                        sSQL &= "vALAGG_A, "
                        sSQL &= "vALNAS_A, "
                        sSQL &= "Compenso, "
                        sSQL &= "Imponibile, "
                        sSQL &= "Assicurato, "
                        sSQL &= "Cod_ARP, "
                        sSQL &= "Cod_Qualifica, "
                        sSQL &= "RigaMesi, "
                        sSQL &= "nMesi, "
                        sSQL &= "StringaMesi, "
                        sSQL &= "Titolo, "
                        sSQL &= "m_Infortuni, "
                        sSQL &= "c_Infortuni, "
                        sSQL &= "ordAnnoMese, "
                        'MOD 24032014
                        sSQL &= "tRec, "
                        sSQL &= "idCompenso) "
                        sSQL &= "Values ("
                        ' The name goes between double quotes and the tax code between single
                        ' quotes, matching how each was escaped above.
                        sSQL &= """" & strNominativo & """, '"
                        sSQL &= strCodFisc & "', "
                        sSQL &= lngRiga & ", '"
                        sSQL &= strPeriodo & "', "
                        sSQL &= Virgola(dblT1) & ", "
                        sSQL &= Virgola(dblT2) & ", "
                        sSQL &= Virgola(dblT3) & ", "
                        sSQL &= Virgola(dblTI1) & ", "
                        sSQL &= Virgola(dblTI2) & ", "
                        sSQL &= Virgola(dblTI3) & ", "
                        sSQL &= Virgola(dblT) & ", "
                        sSQL &= Virgola(dblTI) & ", "
                        sSQL &= intA & ", "
                        sSQL &= intD & ", "
                        sSQL &= intF & ", "
                        ' The first line of a split list gets RigaMesi 1, the next 2, and so on;
                        ' intIndice is raised only after the insert.
                        sSQL &= intIndice + 1 & ", "
                        sSQL &= intMesiInAnnoMese & ", '"
                        sSQL &= strRigaMesiDip & "', '"
                        sSQL &= strPeriodoI & "', "
                        sSQL &= intMInf & ", "
                        sSQL &= Virgola(dblCi) & ", "
                        ' ordAnnoMese joins the year with the two-digit month, so year 2015 and
                        ' month 3 give 201503, which sorts chronologically as a number. tRec is
                        ' 'C' for rows listing WMESIC months and 'I' for rows listing WMESII
                        ' months.
                        sSQL &= CLng(intAnnoComp & Strings.Right("00" & intMeseComp, 2)) & ", 'C', "
                        sSQL &= lngIDCompenso & ")"

                        ' One insert runs per 12 months. With exactly 24 months, two lines are
                        ' written and the loop ends when idxDB_Mesi reaches 24.
                        Call Query_Execute(sSQL, rifCodAzienda, True)

                        intIndice += 1
                        strRigaMesiDip = ""
                        ' Only the first line carries the payment and contribution totals; the
                        ' lines after it write them as zero.
                        dblT1 = 0
                        dblT2 = 0
                        dblT3 = 0
                        dblTI1 = 0
                        dblTI2 = 0
                        dblTI3 = 0
                        dblT = 0
                        dblTI = 0
                        dblCi = 0
                    Next
                ElseIf tbMesiC.Rows.Count >= 1 Then
                    ' With 1 to 12 months, all of them fit on a single line. Here idxA_Mesi reads
                    ' the rows directly and RigaMesi is fixed at 1.
                    For idxA_Mesi = 0 To tbMesiC.Rows.Count - 1
                        strRigaMesiDip &= Strings.Right("00" & tbMesiC.Rows(idxA_Mesi).Item("Mese_cop"), 2) & "/" & tbMesiC.Rows(idxA_Mesi).Item("Anno_cop") & " "
                    Next
                    'toglie ultimo spazio
                    strRigaMesiDip = Strings.Left(strRigaMesiDip, Len(strRigaMesiDip) - 1)

                    'MOD 20052014
                    sSQL = "Insert into WRDip ("
                    sSQL &= "Nominativo, "
                    sSQL &= "Cod_fiscale, "
                    sSQL &= "Riga, "
                    sSQL &= "Periodo, "
                    sSQL &= "vALASS_D, "
                    sSQL &= "vALAGG_D, "
                    sSQL &= "vALNAS_D, "
                    sSQL &= "vALASS_A, "
                    sSQL &= "vALAGG_A, "
                    sSQL &= "vALNAS_A, "
                    sSQL &= "Compenso, "
                    sSQL &= "Imponibile, "
                    sSQL &= "Assicurato, "
                    sSQL &= "Cod_ARP, "
                    sSQL &= "Cod_Qualifica, "
                    sSQL &= "RigaMesi, "
                    sSQL &= "nMesi, "
                    sSQL &= "StringaMesi, "
                    sSQL &= "Titolo, "
                    sSQL &= "m_Infortuni, "
                    sSQL &= "c_Infortuni, "
                    sSQL &= "ordAnnoMese, "
                    'MOD 24032014
                    sSQL &= "tRec, "
                    sSQL &= "idCompenso) "
                    sSQL &= "Values ("
                    sSQL &= """" & strNominativo & """, '"
                    sSQL &= strCodFisc & "', "
                    sSQL &= lngRiga & ", '"
                    sSQL &= strPeriodo & "', "
                    sSQL &= Virgola(dblT1) & ", "
                    sSQL &= Virgola(dblT2) & ", "
                    sSQL &= Virgola(dblT3) & ", "
                    sSQL &= Virgola(dblTI1) & ", "
                    sSQL &= Virgola(dblTI2) & ", "
                    sSQL &= Virgola(dblTI3) & ", "
                    sSQL &= Virgola(dblT) & ", "
                    sSQL &= Virgola(dblTI) & ", "
                    sSQL &= intA & ", "
                    sSQL &= intD & ", "
                    sSQL &= intF & ", "
                    ' RigaMesi is the literal 1 because this payment produces a single 'C' line.
                    sSQL &= "1, "
                    sSQL &= intMesiInAnnoMese & ", '"
                    sSQL &= strRigaMesiDip & "', '"
                    sSQL &= strPeriodoI & "', "
                    sSQL &= intMInf & ", "
                    sSQL &= Virgola(dblCi) & ", "
                    sSQL &= CLng(intAnnoComp & Strings.Right("00" & intMeseComp, 2)) & ", 'C', "
                    sSQL &= lngIDCompenso & ")"

                    ' In this branch the totals are still the values read for the payment, since
                    ' nothing zeroes them before this single insert.
                    Call Query_Execute(sSQL, rifCodAzienda, True)
                ElseIf tbMesiC.Rows.Count = 0 Then
                    'MOD 18112013
                    strRigaMesiDip = " "
                    'MOD 06052014
                    sSQL = "Insert into WRDip ("
                    ' With no WMESIC months the payment still gets one 'C' row carrying all its
                    ' totals. Its StringaMesi is the single space set just above, not an empty
                    ' string.
                    sSQL &= "Nominativo, "
                    sSQL &= "Cod_fiscale, "
                    sSQL &= "Riga, "
                    sSQL &= "Periodo, "
                    sSQL &= "vALASS_D, "
                    sSQL &= "vALAGG_D, "
                    sSQL &= "vALNAS_D, "
                    sSQL &= "vALASS_A, "
                    sSQL &= "vALAGG_A, "
                    sSQL &= "vALNAS_A, "
                    sSQL &= "Compenso, "
                    sSQL &= "Imponibile, "
                    sSQL &= "Assicurato, "
                    sSQL &= "Cod_ARP, "
                    sSQL &= "Cod_Qualifica, "
                    sSQL &= "RigaMesi, "
                    sSQL &= "nMesi, "
                    sSQL &= "StringaMesi, "
                    sSQL &= "Titolo, "
                    sSQL &= "m_Infortuni, "
                    sSQL &= "c_Infortuni, "
                    sSQL &= "ordAnnoMese, "
                    'MOD 24032014
                    sSQL &= "tRec, "
                    sSQL &= "idCompenso) "
                    sSQL &= "Values ("
                    sSQL &= """" & strNominativo & """, '"
                    sSQL &= strCodFisc & "', "
                    sSQL &= lngRiga & ", '"
                    sSQL &= strPeriodo & "', "
                    sSQL &= Virgola(dblT1) & ", "
                    sSQL &= Virgola(dblT2) & ", "
                    sSQL &= Virgola(dblT3) & ", "
                    sSQL &= Virgola(dblTI1) & ", "
                    sSQL &= Virgola(dblTI2) & ", "
                    sSQL &= Virgola(dblTI3) & ", "
                    sSQL &= Virgola(dblT) & ", "
                    sSQL &= Virgola(dblTI) & ", "
                    sSQL &= intA & ", "
                    sSQL &= intD & ", "
                    sSQL &= intF & ", "
                    sSQL &= "1, "
                    sSQL &= intMesiInAnnoMese & ", '"
                    sSQL &= strRigaMesiDip & "', '"
                    sSQL &= strPeriodoI & "', "
                    sSQL &= intMInf & ", "
                    sSQL &= Virgola(dblCi) & ", "
                    sSQL &= CLng(intAnnoComp & Strings.Right("00" & intMeseComp, 2)) & ", 'C', "
                    sSQL &= lngIDCompenso & ")"

                    ' Whichever of the three branches ran, each payment now has at least one 'C'
                    ' row.
                    Call Query_Execute(sSQL, rifCodAzienda, True)
                End If

                'cont int IAP

                'apro i mesi Int. X.
                tbMesiI = New DataTable

                ' WMESII months are read in the same year-then-month order and become 'I' rows
                ' that follow the 'C' rows of the same payment.
                sSQL = "Select Mese_inf, "
                sSQL += "Anno_inf "
                sSQL += "from "
                sSQL += "WMESII "
                sSQL = sSQL & "where id_Compenso = " & lngIDCompenso
                sSQL += " order by Anno_inf, Mese_inf"

                Call Query_Select(sSQL, rifCodAzienda, tbMesiI)

                'carico stringa mesi (Se > 13 spezzo le righe OSS. NO STRINGA!!!!!)
                strStringaMesi = ""
                ' intIndice1 is separate from intIndice, so RigaMesi on 'I' rows starts again from
                ' 1 whatever the number of 'C' lines.
                intIndice1 = 0
                idxDB_MesiI = 0
                idxT_MesiI = 0
                'invio le righe dettaglio x 12 mesi e poi per il rimanente per cui i totali dovranno essere a zero.
                If tbMesiI.Rows.Count > 12 Then
                    ' The split works as for WMESIC: blocks of 12 months, with the last block
                    ' holding the remainder, for example 14 months give lines of 12 and 2.
                    For idxA_MesiI = 0 To tbMesiI.Rows.Count - 1
                        'trasf delle prime 12 righe
                        For idxT_MesiI = 1 To 12
                            strStringaMesi &= Strings.Right("00" & tbMesiI.Rows(idxDB_MesiI).Item("Mese_inf"), 2) & "/" & tbMesiI.Rows(idxDB_MesiI).Item("Anno_inf") & " "
                            idxDB_MesiI += 1

                            If idxDB_MesiI = tbMesiI.Rows.Count Then
                                idxA_MesiI = tbMesiI.Rows.Count
                                Exit For
                            End If
                        Next

                        'toglie ultimo spazio
                        strStringaMesi = Strings.Left(strStringaMesi, Len(strStringaMesi) - 1)

                        'MOD 20052014
                        sSQL = "Insert into WRDip ("
                        sSQL &= "Nominativo, "
                        sSQL &= "Cod_fiscale, "
                        sSQL &= "Riga, "
                        sSQL &= "Periodo, "
                        sSQL &= "vALASS_D, "
                        sSQL &= "vALAGG_D, "
                        sSQL &= "vALNAS_D, "
                        sSQL &= "vALASS_A, "
                        sSQL &= "vALAGG_A, "
                        sSQL &= "vALNAS_A, "
                        sSQL &= "Compenso, "
                        sSQL &= "Imponibile, "
                        sSQL &= "Assicurato, "
                        sSQL &= "Cod_ARP, "
                        sSQL &= "Cod_Qualifica, "
                        sSQL &= "RigaMesi, "
                        sSQL &= "nMesi, "
                        sSQL &= "StringaMesi, "
                        sSQL &= "Titolo, "
                        sSQL &= "m_Infortuni, "
                        sSQL &= "c_Infortuni, "
                        sSQL &= "ordAnnoMese, "
                        'MOD 24032014
                        sSQL &= "tRec, "
                        sSQL &= "idCompenso) "
                        sSQL &= "Values ("
                        sSQL &= """" & strNominativo & """, '"
                        sSQL &= strCodFisc & "', "
                        sSQL &= lngRiga & ", '"
                        sSQL &= strPeriodo & "', "
                        ' 'I' rows carry no amounts. The eleven zeros cover the six contribution
                        ' shares, Compenso, Imponibile, Assicurato, Cod_ARP and Cod_Qualifica, so
                        ' sums over WRDip count each payment's totals only on its 'C' rows.
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        sSQL &= intIndice1 + 1 & ", "
                        sSQL &= "0, '"
                        ' A space is written back after the month list, so "03/2015" is stored as
                        ' "03/2015 ". The list is also written on 'I' rows as it is, whereas the
                        ' 'C' rows get it with no trailing space.
                        sSQL &= strStringaMesi & " ', "
                        ' On 'I' rows Titolo is a single space, and nMesi, m_Infortuni and
                        ' c_Infortuni are 0.
                        sSQL &= "' ', "
                        sSQL &= "0, "
                        sSQL &= "0, "
                        ' ordAnnoMese uses the payment's competence month, not the WMESII months,
                        ' so these rows sort alongside their payment's 'C' rows and tRec tells
                        ' them apart.
                        sSQL &= CLng(intAnnoComp & Strings.Right("00" & intMeseComp, 2)) & ", 'I', "
                        sSQL &= lngIDCompenso & ")"

                        Call Query_Execute(sSQL, rifCodAzienda, True)

                        intIndice1 += 1
                        strStringaMesi = ""
                    Next
                ElseIf tbMesiI.Rows.Count >= 1 Then
                    For idxA_MesiI = 0 To tbMesiI.Rows.Count - 1
                        strStringaMesi &= Strings.Right("00" & tbMesiI.Rows(idxA_MesiI).Item("Mese_inf"), 2) & "/" & tbMesiI.Rows(idxA_MesiI).Item("Anno_inf") & " "
                    Next
                    'toglie ultimo spazio
                    strStringaMesi = Strings.Left(strStringaMesi, Len(strStringaMesi) - 1)

                    'MOD 20052014
                    sSQL = "Insert into WRDip ("
                    sSQL &= "Nominativo, "
                    sSQL &= "Cod_fiscale, "
                    sSQL &= "Riga, "
                    sSQL &= "Periodo, "
                    sSQL &= "vALASS_D, "
                    sSQL &= "vALAGG_D, "
                    sSQL &= "vALNAS_D, "
                    sSQL &= "vALASS_A, "
                    sSQL &= "vALAGG_A, "
                    sSQL &= "vALNAS_A, "
                    sSQL &= "Compenso, "
                    sSQL &= "Imponibile, "
                    sSQL &= "Assicurato, "
                    sSQL &= "Cod_ARP, "
                    sSQL &= "Cod_Qualifica, "
                    sSQL &= "RigaMesi, "
                    sSQL &= "nMesi, "
                    sSQL &= "StringaMesi, "
                    sSQL &= "Titolo, "
                    sSQL &= "m_Infortuni, "
                    sSQL &= "c_Infortuni, "
                    sSQL &= "ordAnnoMese, "
                    'MOD 24032014
                    sSQL &= "tRec, "
                    sSQL &= "idCompenso) "
                    sSQL &= "Values ("
                    sSQL &= """" & strNominativo & """, '"
                    sSQL &= strCodFisc & "', "
                    sSQL &= lngRiga & ", '"
                    sSQL &= strPeriodo & "', "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= "1, "
                    sSQL &= "0, '"
                    sSQL &= strStringaMesi & " ', "
                    sSQL &= "' ', "
                    sSQL &= "0, "
                    sSQL &= "0, "
                    sSQL &= CLng(intAnnoComp & Strings.Right("00" & intMeseComp, 2)) & ", 'I', "
                    sSQL &= lngIDCompenso & ")"

                    ' Each insert runs on its own, so a failure partway through leaves in WRDip
                    ' the rows already written for earlier payments.
                    Call Query_Execute(sSQL, rifCodAzienda, True)
                End If
            Next

        Catch ex As Exception
            ' Any failure in any step, including a pPeriodo whose month or year is not numeric,
            ' ends the whole run here. The error is logged and shown, not rethrown.
            Call RegistraErrore(rifCodAzienda, Me.Name, "PreparaTotaliGS", Err.Number, Err.Description)
            ' The message is shown only after the error is logged with the company code and the
            ' form name. The user gets a generic text, and the details stay in the log.
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
