' Builds a fixed-width export for the separate-contribution scheme, tagged "GS", and writes each
' record through Scrivi. It first reads the competence months from WCOMP, newest first, and uses
' them to pick the send type. For each month it writes company header records 101 and 102, then
' the person records 201 and 202, 3xx, 4xx, 5xx and 6xx from the ordered WRDip join, and finally a
' 901 totals record. The shared form fields sSQL, rifIDPeriodo, rifCodAzienda,
' rifUltimoMese/rifUltimoAnno, Conta and bOkEsporta are read or set along the way. The function
' returns 1 when every month is written and 0 otherwise.
Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    Private Function EsportaGS() As Integer
        Dim sMsg As String
        Dim CodiceFiscale, CodFiscaleAnte As String
        Dim rsMesiComp, rsRecord, rsAzienda, rsMesi As DataTable
        Dim iTipoInvio As String
        Dim NumDipendente As Integer
        Dim sNumDipendente, Vuoto5, Vuoto6 As String
        Dim I, J As Integer
        Dim CodFiscaleInvio As String = ""
        Dim NumProgressivo As Long
        Dim sPeriodoCompPrec As String
        Dim tipoIntegrazione As String
        Dim rowIdP As Integer
        Dim iMesi As Integer
        Dim strRecordPrecedente As String = ""
        Dim flMultimese As Boolean
        Dim DataNascita As String

        flMultimese = False
        Try
            ' DoEvents lets the form repaint the wait message from Attesa while the export runs.
            Application.DoEvents()
            Attesa("Esportazione Gestione Separata")

            rowIdP = -1
            NumDipendente = 0
            Conta = 0
            iMesi = 0
            CodFiscaleAnte = ""
            Dim totCompensi As Double = 0
            Dim totImponibili As Double = 0
            NumProgressivo = 0
            ' Two blanks until the month query fixes the send type; the type is then passed
            ' unchanged to every Scrivi call for all months.
            iTipoInvio = "  "

            rsMesiComp = New DataTable

            ' Only months whose Compenso plus m_Infortuni is above zero count. The descending
            ' order puts the newest year and month in row 0, which the send-type test below
            ' depends on.
            sSQL = "SELECT WCOMP.Anno_comp, WCOMP.Mese_comp"
            sSQL = sSQL & " From WCOMP"
            sSQL = sSQL & " Where (WCOMP.Compenso + WCOMP.m_Infortuni) > 0 and WCOMP.ID_Periodo = " & rifIDPeriodo
            sSQL = sSQL & " GROUP BY WCOMP.Anno_comp, WCOMP.Mese_comp"
            sSQL = sSQL & " ORDER BY WCOMP.Anno_comp DESC , WCOMP.Mese_comp DESC "
            Query_Select(sSQL, rifCodAzienda, rsMesiComp)

            ' With no qualifying month a notice is shown and the function leaves with result 0, so
            ' nothing is written.
            If rsMesiComp.Rows.Count = 0 Then
                MessageBox.Show("Gestione separata: Non risultano compensi valorizzati ", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            Else
                ' The newest month is compared with rifUltimoMese/rifUltimoAnno. Several months
                ' with a matching newest month give "02", a single matching month gives "01", and
                ' a non-matching newest month gives "03" in both cases.
                If rsMesiComp.Rows.Count > 1 Then
                    If rsMesiComp.Rows(0)("Mese_comp") = rifUltimoMese And rsMesiComp.Rows(0)("Anno_comp") = rifUltimoAnno Then
                        iTipoInvio = "02"
                    Else
                        iTipoInvio = "03"
                    End If
                ElseIf rsMesiComp.Rows.Count = 1 Then
                    If rsMesiComp.Rows(0)("Mese_comp") = rifUltimoMese And rsMesiComp.Rows(0)("Anno_comp") = rifUltimoAnno Then
                        iTipoInvio = "01"
                    Else
                        iTipoInvio = "03"
                    End If
                End If

                ' Each competence month produces a complete block of header, person and total
                ' records. The counters are reset at the top so that nothing carries from the
                ' previous month except strRecordPrecedente.
                For I = 0 To rsMesiComp.Rows.Count - 1
                    Application.DoEvents()
                    Attesa("Esportazione Gestione Separata")
                    ' NumDipendente counts the months processed (1 for the first) and is passed to
                    ' every Scrivi call for that month's block.
                    NumDipendente = NumDipendente + 1
                    Conta = 0
                    iMesi = 0
                    CodFiscaleAnte = ""
                    totCompensi = 0
                    totImponibili = 0
                    NumProgressivo = 0

                    rsAzienda = New DataTable

                    sSQL = "SELECT flImportGS from STORICO_AZ where id_Periodo = " & rifIDPeriodo
                    Query_Select(sSQL, rifCodAzienda, rsAzienda)

                    ' flImportGS equal to 0 selects integration type "m", and any other value
                    ' selects "i". The letter is written into record 101.
                    If rsAzienda.Rows(0)("flImportGS") = 0 Then
                        tipoIntegrazione = "m"
                    Else
                        tipoIntegrazione = "i"
                    End If
                    rsAzienda.Clear()

                    ' The table is cleared and reused to read the company master row. Row 0
                    ' supplies the tax code, name, VAT number and address for records 101 and 102.
                    sSQL = "SELECT * FROM AZIENDA"
                    Query_Select(sSQL, rifCodAzienda, rsAzienda)

                    'RECORD DA 100 A 199 - DATI  FORMALI 
                    sMsg = "101" & Strings.Left(Trim(rsAzienda.Rows(0)("Cod_fiscale")) + Space(16), 16) & rifCodAzienda & Space(2) & Strings.Left(Trim(rsAzienda.Rows(0)("Ragione_sociale1")) + " " + Trim(rsAzienda.Rows(0)("Ragione_sociale2")) + Space(60), 60) & Space(4)
                    ' Contribution and contract codes are taken for the last month and year, not
                    ' for the month being written, and are kept to their last two digits. The
                    ' competence year and a two-digit month follow, so month 7 becomes "07".
                    sMsg = sMsg & AppVersion & "IPGI1" & Space(2) & "E" & Strings.Right("00" & getCodContribuzione(rifUltimoMese, rifUltimoAnno, Nothing), 2) & Strings.Right("00" & getCodContratto(rifUltimoMese, rifUltimoAnno, Nothing), 2) & tipoIntegrazione & "00"
                    sMsg = sMsg & rsMesiComp.Rows(I)("Anno_comp") & Strings.Right("00" & rsMesiComp.Rows(I)("Mese_comp"), 2)
                    sMsg = sMsg & Space(2) & "GS"
                    sMsg = sMsg & Strings.Left(Trim(rsAzienda.Rows(0)("P_IVA")) & Space(11), 11)
                    sMsg = sMsg & Space(8)

                    ' When getAscii126 returns True for the built record, the export stops with
                    ' bOkEsporta cleared. Company records pass an empty second argument, while
                    ' person records pass the surname and name.
                    If getAscii126(sMsg, "") Then
                        bOkEsporta = False
                        Exit Function
                    End If
                    ' A False result from Scrivi ends the export at once with result 0, without
                    ' writing the rest of the month.
                    If Not Scrivi(sMsg, rifUltimoAnno, rifUltimoMese, iTipoInvio, " ", " ", "GS", NumDipendente) Then
                        Exit Function
                    End If

                    'RECORD DA 100 A 199 - DATI FORMALI AZIENDA
                    sMsg = "102" & Strings.Left(rsAzienda.Rows(0)("Indirizzo").ToString().PadRight(30, " "c), 30) & rsAzienda.Rows(0)("Cap").ToString().PadLeft(5, "0"c) & Strings.Left(rsAzienda.Rows(0)("Localita").ToString().PadRight(25, " "c), 25)
                    ' Text fields are padded and then cut to their width, so a longer value does
                    ' not move the later fields. Cap is zero-filled on the left to five
                    ' characters.
                    sMsg = sMsg & rsAzienda.Rows(0)("Provincia").ToString().PadRight(2, " "c) & Strings.Left(rsAzienda.Rows(0)("referente_azienda").ToString().PadRight(30, " "c), 30) & rsAzienda.Rows(0)("Prefisso").ToString().PadLeft(4, " "c) & Strings.Left(rsAzienda.Rows(0)("Telefono").ToString().PadRight(9, " "c), 9)
                    ' Field widths 3, 30, 5, 25, 2, 30, 4, 9 and 33 add up to 141, the record
                    ' length used for the person and total records.
                    sMsg = sMsg & Space(33)

                    If getAscii126(sMsg, "") Then
                        bOkEsporta = False
                        Exit Function
                    End If
                    If Not Scrivi(sMsg, rifUltimoAnno, rifUltimoMese, iTipoInvio, " ", " ", "GS", NumDipendente) Then
                        Exit Function
                    End If

                    ' Receives the month as "MM/" plus the year, the same text later held in
                    ' sPeriodoCompPrec and compared with WRDip.Periodo.
                    PreparaTotaliGS(Strings.Right("00" & rsMesiComp.Rows(I)("Mese_comp"), 2) & "/" & rsMesiComp.Rows(I)("Anno_comp"))

                    rsRecord = New DataTable

                    ' The order by name and tax code keeps each person's rows together, which the
                    ' tax-code change test below relies on. Within a person, ordering by Riga,
                    ' tRec and RigaMesi groups the rows of one 3xx line.
                    sSQL = "SELECT DISTINCTROW DIPENDENTI.*, WRDip.*, STORICO_DIP.Nuovo, STORICO_DIP.Modificato, "
                    sSQL = sSQL & "DIPENDENTI.Cod_fiscale as Cod_fiscale,  WRDip.Cod_qualifica as Cod_qualifica "
                    sSQL = sSQL & "FROM (DIPENDENTI INNER JOIN WRDip ON DIPENDENTI.Cod_fiscale = WRDip.Cod_fiscale) "
                    sSQL = sSQL & "INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente "
                    sSQL = sSQL & "WHERE(((STORICO_DIP.ID_Periodo) = " & rifIDPeriodo & ")) "
                    sSQL = sSQL & " ORDER BY WRDip.Nominativo, WRDip.Cod_fiscale, WRDip.Riga, WRDip.tRec, WRDip.RigaMesi;"

                    Query_Select(sSQL, rifCodAzienda, rsRecord)

                    ' This query has no month filter, so the same WRDip rows are read again for
                    ' each competence month.
                    For J = 0 To rsRecord.Rows.Count - 1
                        Application.DoEvents()
                        Attesa("Esportazione Gestione Separata")

                        CodiceFiscale = rsRecord.Rows(J)("Cod_fiscale")
                        sNumDipendente = "00000"
                        Vuoto6 = Strings.Right(rsRecord.Rows(J)("Periodo"), 4)
                        Vuoto5 = Strings.Left(rsRecord.Rows(J)("Periodo"), 2)
                        ' A new tax code resets NumProgressivo to 0, so the first row of each
                        ' person always writes a 3xx record unless its riga is 0. It also triggers
                        ' the two registry records exactly once per person per month.
                        If CodiceFiscale <> CodFiscaleAnte Then
                            CodFiscaleAnte = CodiceFiscale
                            NumProgressivo = 0

                            ' A null birth date becomes eight zeros. Otherwise text in
                            ' "dd/mm/yyyy" layout is rearranged to "yyyymmdd": the last four
                            ' characters, then characters 4–5, then the first two.
                            If rsRecord.Rows(J).IsNull("Data_nascita") Then
                                DataNascita = strReplica("0", 8)
                            Else
                                DataNascita = Strings.Right(rsRecord.Rows(J)("Data_nascita"), 4)
                                DataNascita = DataNascita + Mid(rsRecord.Rows(J)("Data_nascita"), 4, 2)
                                DataNascita = DataNascita + Strings.Left(rsRecord.Rows(J)("Data_nascita"), 2)
                            End If

                            'RECORD DA 201 A 299 - ANAGRAFICA PERCIPIENTE
                            sMsg = "201" & CodiceFiscale & sNumDipendente & lPad(rsRecord.Rows(J)("Cognome"), 25) & lPad(rsRecord.Rows(J)("Nome"), 15) & DataNascita
                            sMsg = sMsg & lPad(rsRecord.Rows(J)("Loc_nascita"), 25) & lPad(rsRecord.Rows(J)("Prov_nascita"), 2) & rsRecord.Rows(J)("Sesso") & Space(10)
                            ' -1 is the stored True value, so Nuovo and Modificato each become a
                            ' one-character flag "1" or "0".
                            If rsRecord.Rows(J)("Nuovo") = -1 Then
                                sMsg = sMsg & "1"
                            Else
                                sMsg = sMsg & "0"
                            End If

                            If rsRecord.Rows(J)("Modificato") = -1 Then
                                sMsg = sMsg & "1"
                            Else
                                sMsg = sMsg & "0"
                            End If
                            ' With a 16-character tax code, the widths 3, 16, 5, 25, 15, 8, 25, 2,
                            ' 1, 10, 1, 1 and 29 total 141.
                            sMsg = sMsg & Space(29)

                            If getAscii126(sMsg, Trim(rsRecord.Rows(J)("Cognome")) & " " & Trim(rsRecord.Rows(J)("Nome"))) Then
                                bOkEsporta = False
                                Exit Function
                            End If
                            If Not Scrivi(sMsg, rifUltimoAnno, rifUltimoMese, iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If

                            'RECORD DA 202 A 299 - ANAGRAFICA PERCIPIENTE - INDIRIZZO RESIDENZA
                            sMsg = "202" & CodiceFiscale & sNumDipendente
                            sMsg = sMsg & lPad(rsRecord.Rows(J)("Indirizzo"), 40) & lPad(rsRecord.Rows(J)("Loc_residenza"), 25)
                            ' Widths 3, 16, 5, 40, 25, 2, 9, 25 and 16 again sum to 141 for a
                            ' 16-character tax code.
                            sMsg = sMsg & lPad(rsRecord.Rows(J)("Prov_residenza"), 2) & zPad(rsRecord.Rows(J)("Cap_residenza"), 9) & lPad(rsRecord.Rows(J)("Nazione_Residenza"), 25) & Space(16)

                            If getAscii126(sMsg, Trim(rsRecord.Rows(J)("Cognome")) & " " & Trim(rsRecord.Rows(J)("Nome"))) Then
                                bOkEsporta = False
                                Exit Function
                            End If
                            If Not Scrivi(sMsg, rifUltimoAnno, rifUltimoMese, iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If
                        End If

                        'RECORD DA 300 A 399 - MESI DI COMPETENZA PER PERCIPIENTE E QUALIFICA
                        If rsRecord.Rows(J)("riga") <> NumProgressivo Then
                            ' Only the first row of each riga value writes a 3xx record. Later
                            ' rows with the same riga, which differ in tRec or RigaMesi, skip
                            ' straight to the 4xx–6xx checks.
                            NumProgressivo = rsRecord.Rows(J)("riga")

                            ' The record type is "3" plus the two-digit riga, so riga 1 gives
                            ' "301". Periodo is split into its last four characters (year) and
                            ' first two (month).
                            sMsg = "3" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale & sNumDipendente & Strings.Right(rsRecord.Rows(J)("Periodo"), 4) & Strings.Left(rsRecord.Rows(J)("Periodo"), 2)
                            ' Amounts are multiplied by 100 and converted with CLng to whole
                            ' hundredths, so 12.34 is written as 1234 before padding to nine
                            ' positions.
                            sMsg = sMsg & zPad(rsRecord.Rows(J)("Cod_qualifica"), 4) & zPad(CLng(rsRecord.Rows(J)("Compenso") * 100), 9) & zPad(CLng(rsRecord.Rows(J)("Imponibile") * 100), 9)
                            ' An insured row writes the ASS pair, two zero fields and flag "1";
                            ' any other row writes the NAS and AGG pairs and flag "0". Both
                            ' branches add 37 characters, so later fields keep their positions.
                            If rsRecord.Rows(J)("Assicurato") = -1 Then
                                sMsg = sMsg & zPad(CLng(rsRecord.Rows(J)("vALASS_D") * 100), 9) & zPad(CLng(rsRecord.Rows(J)("vALASS_A") * 100), 9) & "000000000" & "000000000" & "1"
                            Else
                                sMsg = sMsg & zPad(CLng(rsRecord.Rows(J)("vALNAS_D") * 100), 9) & zPad(CLng(rsRecord.Rows(J)("vALNAS_A") * 100), 9) & zPad(CLng(rsRecord.Rows(J)("vALAGG_D") * 100), 9) & zPad(CLng(rsRecord.Rows(J)("vALAGG_A") * 100), 9) & "0"
                            End If

                            sMsg = sMsg & zPad(rsRecord.Rows(J)("Cod_arp"), 3) & zPad(rsRecord.Rows(J)("nMesi"), 4)
                            sMsg = sMsg & "0"
                            sMsg = sMsg & zPad(rsRecord.Rows(J)("m_Infortuni"), 2)
                            sMsg = sMsg & zPad(CLng(rsRecord.Rows(J)("c_Infortuni") * 100), 9)
                            ' Padding with spaces and cutting to 141 fixes the record length
                            ' whatever the field widths before it produce.
                            sMsg = Strings.Left(sMsg & Space(126), 141)

                            ' Person-level records pass the row's own year and month to Scrivi,
                            ' while header records pass the last year and month.
                            If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If
                        End If

                        'RECORD DA 400 A 499 - FAP CONTO CITTADINO CONTO FUTURO
                        If rsRecord.Rows(J)("tRec") = "C" Then
                            ' A "C" row writes its StringaMesi text after the tax code, cut or
                            ' padded to 141. It sets strRecordPrecedente so that a later "R" row
                            ' knows a 5xx record is still owed.
                            sMsg = "4" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale & Trim(rsRecord.Rows(J)("StringaMesi"))
                            sMsg = Strings.Left(sMsg & Space(141), 141)

                            If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If
                            strRecordPrecedente = "C"
                        End If

                        'RECORD DA 500 A 599 - DATI COMPLEMENTARE INTEGRATIVA
                        flMultimese = False
                        If rsRecord.Rows(J)("tRec") = "I" Then
                            CodFiscaleInvio = getCodFiscale()
                            sMsg = "5" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale
                            ' StringaMesi is padded to 106 characters. Together with 3 type
                            ' characters, the 16-character tax code and the 16-character sender
                            ' code, this gives 141.
                            sMsg = sMsg & Trim(rsRecord.Rows(J)("StringaMesi")) & Space(106 - Trim(rsRecord.Rows(J)("StringaMesi")).Length)
                            sMsg = sMsg & lPad(CodFiscaleInvio, 16)

                            If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If
                            strRecordPrecedente = "I"
                        ElseIf rsRecord.Rows(J)("tRec") <> "R" Then
                            ' For rows that are neither "I" nor "R", a blank-month 5xx is written
                            ' only on the person's last row. That row is either the last row of
                            ' the table or a row followed by a different tax code, so each such
                            ' person gets one closing 5xx.
                            If J = rsRecord.Rows.Count - 1 Then
                                flMultimese = True
                            Else
                                If rsRecord.Rows(J)("Cod_fiscale") <> rsRecord.Rows(J + 1)("Cod_fiscale") Then
                                    flMultimese = True
                                End If
                            End If

                            ' The blank-month 5xx keeps the 141-character layout by putting 106
                            ' spaces where the month string would go.
                            If flMultimese Then
                                CodFiscaleInvio = getCodFiscale()
                                sMsg = "5" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale
                                sMsg = sMsg & Space(106)
                                sMsg = sMsg & lPad(CodFiscaleInvio, 16)

                                If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                    Exit Function
                                End If
                                strRecordPrecedente = "I"
                            End If
                        End If

                        ' An "R" row first writes a blank 5xx when the last C/I record written was
                        ' a "C". It then always writes a 6xx record with its month string.
                        If rsRecord.Rows(J)("tRec") = "R" Then
                            ' Setting strRecordPrecedente to "I" here means a second "R" row in a
                            ' row does not write another blank 5xx.
                            If strRecordPrecedente = "C" Then
                                CodFiscaleInvio = getCodFiscale()
                                sMsg = "5" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale
                                sMsg = sMsg & Space(106)
                                sMsg = sMsg & lPad(CodFiscaleInvio, 16)

                                If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                    Exit Function
                                End If
                                strRecordPrecedente = "I"
                            End If

                            'RECORD DA 600 A 699 - DATI COMPLEMENTARE (da produrre solo in caso di recupero)
                            sMsg = "6" & zPad(rsRecord.Rows(J)("riga"), 2) & CodiceFiscale & Trim(rsRecord.Rows(J)("StringaMesi"))
                            ' Like the 4xx record, the 6xx record is forced to exactly 141
                            ' characters.
                            sMsg = Strings.Left(sMsg & Space(141), 141)

                            If Not Scrivi(sMsg, Strings.Right(rsRecord.Rows(J)("Periodo"), 4), Strings.Left(rsRecord.Rows(J)("Periodo"), 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                                Exit Function
                            End If
                        End If
                    Next

                    'RECORD 9 - DATI DI DETTAGLIO CALCOLO PER IL CONTROLLO DEI TOTALI MENSILI
                    rsMesi = New DataTable

                    ' Record 901 holds four pairs of values, one each for the ASS, NAS and AGG
                    ' amounts and for c_Infortuni. Each pair is a nine-digit count of distinct tax
                    ' codes and a twelve-digit sum in hundredths, taken only from rows with
                    ' RigaMesi = 1 in this period.
                    sMsg = "901"
                    sPeriodoCompPrec = Strings.Right("00" & rsMesiComp.Rows(I)("Mese_comp"), 2) & "/" & rsMesiComp.Rows(I)("Anno_comp")

                    sSQL = "SELECT DISTINCTROW WRDip.Cod_fiscale "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALASS_D + WRDip.vALASS_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    iMesi = rsMesi.Rows.Count

                    ' The count is zero-filled on the left to nine digits, so 3 persons become
                    ' "000000003".
                    sMsg = sMsg & Strings.Right(strReplica("0", 9) & iMesi, 9)
                    rsMesi.Clear()
                    sSQL = "SELECT Sum(WRDip.vALASS_D + WRDip.vALASS_A)AS Somma "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALASS_D + WRDip.vALASS_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    ' With no matching rows SUM returns null, which is treated as 0. Otherwise the
                    ' sum is written in hundredths, so 1500.50 becomes "000000150050".
                    If rsMesi.Rows(0).IsNull("Somma") Then
                        totCompensi = 0
                    Else
                        totCompensi = rsMesi.Rows(0)("Somma")
                    End If
                    ' totCompensi is reused for all four sums, and each sum is appended before the
                    ' next query overwrites it.
                    sMsg = sMsg & Strings.Right(strReplica("0", 12) & CLng(totCompensi * 100), 12)
                    rsMesi.Clear()

                    sSQL = "SELECT DISTINCTROW WRDip.Cod_fiscale "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALNAS_D + WRDip.vALNAS_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    iMesi = rsMesi.Rows.Count
                    sMsg = sMsg & Strings.Right(strReplica("0", 9) & iMesi, 9)
                    rsMesi.Clear()
                    sSQL = "SELECT Sum(WRDip.vALNAS_D + WRDip.vALNAS_A)AS Somma "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALNAS_D + WRDip.vALNAS_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    If rsMesi.Rows(0).IsNull("Somma") Then
                        totCompensi = 0
                    Else
                        totCompensi = rsMesi.Rows(0)("Somma")
                    End If
                    sMsg = sMsg & Strings.Right(strReplica("0", 12) & CLng(totCompensi * 100), 12)
                    rsMesi.Clear()

                    sSQL = "SELECT DISTINCTROW WRDip.Cod_fiscale "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALAGG_D + WRDip.vALAGG_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    iMesi = rsMesi.Rows.Count
                    sMsg = sMsg & Strings.Right(strReplica("0", 9) & iMesi, 9)
                    rsMesi.Clear()
                    sSQL = "SELECT Sum(WRDip.vALAGG_D+WRDip.vALAGG_A) AS Somma "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.vALAGG_D + WRDip.vALAGG_A > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    If rsMesi.Rows(0).IsNull("Somma") Then
                        totCompensi = 0
                    Else
                        totCompensi = rsMesi.Rows(0)("Somma")
                    End If
                    sMsg = sMsg & Strings.Right(strReplica("0", 12) & CLng(totCompensi * 100), 12)
                    rsMesi.Clear()
                    sSQL = "SELECT DISTINCTROW WRDip.Cod_fiscale "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.c_Infortuni > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)
                    iMesi = rsMesi.Rows.Count
                    sMsg = sMsg & Strings.Right(strReplica("0", 9) & iMesi, 9)

                    rsMesi.Clear()
                    sSQL = "SELECT Sum(WRDip.c_Infortuni) AS Somma "
                    sSQL = sSQL & "From WRDip "
                    sSQL = sSQL & "WHERE WRDip.c_Infortuni > 0 AND WRDip.RigaMesi = 1 AND WRDip.Periodo= '" + sPeriodoCompPrec & "';"
                    Query_Select(sSQL, rifCodAzienda, rsMesi)

                    If rsMesi.Rows(0).IsNull("Somma") Then
                        totCompensi = 0
                    Else
                        totCompensi = rsMesi.Rows(0)("Somma")
                    End If
                    sMsg = sMsg & Strings.Right(strReplica("0", 12) & CLng(totCompensi * 100), 12)

                    ' The 3 type characters, four 9-digit counts, four 12-digit sums and 54 spaces
                    ' total 141.
                    sMsg = sMsg & Space(54)
                    ' The totals record is written under the competence month itself, taken from
                    ' the last four and first two characters of sPeriodoCompPrec.
                    If Not Scrivi(sMsg, Strings.Right(sPeriodoCompPrec, 4), Strings.Left(sPeriodoCompPrec, 2), iTipoInvio, " ", " ", "GS", NumDipendente) Then
                        Exit Function
                    End If
                Next
            End If
            ' 1 is returned only after every competence month has written its full block.
            EsportaGS = 1
            Exit Function
        Catch ex As Exception
            ' Any exception is logged through RegistraErrore with the form name and this routine's
            ' name, a generic error is shown, and the result is 0.
            RegistraErrore(rifCodAzienda, Me.Name, "EsportaGS", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            EsportaGS = 0
        Finally
            ' Attesa("") clears the wait message on every exit path, including the early Exit
            ' Function calls inside the Try block.
            Attesa("")
        End Try
    End Function
End Class
