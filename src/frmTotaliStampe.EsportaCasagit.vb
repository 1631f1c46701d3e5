' Writes a fixed-width export file for the selected period from the RETRIBUZIONI rows flagged with
' flDenCasagit = -1, using form state that this method reads and sets (sSQL, sw, bOkEsporta and
' the rif* period and company values). One type 10 header record carries company data, period
' indicators and totals from WRAG. A single ordered query then walks the employees, writing
' records 20 and 21 once per fiscal code, one record 30 per distinct Riga_retribuzione and one
' record 40 for each joined EVENTI row. Each record starts with a space and its two-digit type and
' ends with "#", and amounts are written as whole hundredths. A failed character check on records
' 10, 20 or 21, or any exception, stops the export, and the Finally block then closes the writer.
Imports System.IO

Partial Public Class frmTotaliStampe
	Inherits System.Windows.Forms.Form
	

    ''' <summary>
    ''' The locals keep state across loop iterations: oldCodFiscale and lRiga_retribuzione detect
    ''' when the employee or the pay line changes, and nNum numbers the employees in output order.
    ''' </summary>
    Private Sub EsportaCasagit()
        Dim i As Integer
        Dim CodFiscale As String
        Dim CodPosInps As String = ""
        Dim oldCodFiscale As String
        Dim lRiga_retribuzione As Long
        Dim sMeseCDA As String
        Dim sFLCasagit As String = ""
        Dim nNum As Integer
        Dim sTmp As String = ""
        Dim sRS As String
        Dim sDataN As String
        Dim sDataI As String
        Dim sDataF As String
        Dim sGiorni As String
        Dim sRateo13 As String
        Dim sRateoIndRed As String
        Dim sCompFR As String
        Dim sRateoPreav As String
        Dim sPreavDal As String
        Dim sPreavAl As String
        Dim sRetrFig As String
        Dim sOreEve As String
        Dim sTotGiorni As String

        oldCodFiscale = ""
        CodFiscale = ""
        lRiga_retribuzione = 0
        sMeseCDA = ""
        nNum = 0

        Try
            ' DoEvents lets the form process pending messages, so the wait indicator can repaint
            ' before the queries run.
            Application.DoEvents()
            Attesa("Esportazione Casagit")

            'INPGI

            Dim DtTselCoDenCasagit As New DataTable
            sSQL = "SELECT flDenCasagit "
            sSQL = sSQL & "FROM RETRIBUZIONI "
            sSQL = sSQL & "WHERE RETRIBUZIONI.ID_Periodo=" & rifIDPeriodo
            sSQL = sSQL & " AND RETRIBUZIONI.flDenCasagit = -1"
            Query_Select(sSQL, rifCodAzienda, DtTselCoDenCasagit)
            ' With no flagged rows the method leaves before the writer is created, so no export
            ' file is produced for the period.
            If DtTselCoDenCasagit.Rows.Count = 0 Then Exit Try
            AggiornaRiepilogoCasagit("", "")

            ' The StreamWriter(path) constructor creates the file or overwrites an existing one.
            ' rifFileExport is prefixed directly, with no separator added.
            sw = New StreamWriter(rifFileExport & "CASAGIT.DMI")
            oldCodFiscale = ""
            lRiga_retribuzione = 0

            Dim DtTselMeseAnno As New DataTable
            ' Lists the distinct competence year and month pairs, newest first, so Rows(0) is the
            ' latest month present among the flagged rows.
            sSQL = "SELECT RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp "
            sSQL = sSQL & "FROM(RETRIBUZIONI) "
            sSQL = sSQL & "WHERE(((RETRIBUZIONI.ID_Periodo) = " & rifIDPeriodo & ") And ((RETRIBUZIONI.flDenCasagit) = -1)) "
            sSQL = sSQL & "GROUP BY RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp "
            sSQL = sSQL & "ORDER BY RETRIBUZIONI.Anno_comp DESC , RETRIBUZIONI.Mese_comp DESC; "
            Query_Select(sSQL, rifCodAzienda, DtTselMeseAnno)
            If DtTselMeseAnno.Rows.Count = 0 Then Exit Try
            ' Picks the competence indicator. With several months where the latest is the last
            ' period month, the result is "02". A single month equal to the last period month
            ' gives "01". Any other mix gives "03". For example, flagged rows for the current
            ' month plus one earlier month give "02". With several months only Rows(0) is
            ' compared.
            If (DtTselMeseAnno.Rows.Count > 1) Then
                If (DtTselMeseAnno.Rows(0).Item("Mese_comp") = rifUltimoMese) And (DtTselMeseAnno.Rows(0).Item("Anno_comp") = rifUltimoAnno) Then
                    sMeseCDA = "02" 'Stipendio aggiuntivo
                Else
                    sMeseCDA = "03"
                End If
            ElseIf (DtTselMeseAnno.Rows.Count = 1) Then
                If (DtTselMeseAnno.Rows(0).Item("Mese_comp") = rifUltimoMese) And (DtTselMeseAnno.Rows(0).Item("Anno_comp") = rifUltimoAnno) Then
                    sMeseCDA = "01" 'Stipendio base
                Else
                    sMeseCDA = "03"
                End If
            End If

            Dim DtTStoricoAz As New DataTable
            sSQL = "SELECT flImportGP from STORICO_AZ where id_Periodo = " & rifIDPeriodo
            Query_Select(sSQL, rifCodAzienda, DtTStoricoAz)

            ' A zero flImportGP writes "m" into the declaration field and any other value writes
            ' "i".
            If DtTStoricoAz.Rows(0).Item("flImportGP") = 0 Then
                sFLCasagit = "m"
            Else
                sFLCasagit = "i"
            End If

            Dim DtTAziende As New DataTable
            sSQL = "SELECT * FROM AZIENDA"
            Query_Select(sSQL, rifCodAzienda, DtTAziende)

            ' Header record 10: a leading space, the type, a six-zero sequence field, then the
            ' company fields in fixed order.
            sTmp = " "
            'Id tipo record
            sTmp &= "10"
            sTmp &= "000000"
            'Partita Iva INPGI
            sRS = Trim(DtTAziende.Rows(0).Item("Cod_fiscale")) & Space(16)
            sTmp &= lPad(sRS, 16)
            'Partita Iva INPGI 2
            sTmp &= rifCodAzienda
            'Ragione Sociale azienda
            sRS = Trim(DtTAziende.Rows(0).Item("Ragione_sociale1")) & " " & Trim(DtTAziende.Rows(0).Item("Ragione_sociale2")) & Space(35)
            sTmp &= lPad(sRS, 35)
            'Identificativo applicazione
            sTmp &= lPad(AppVersion, 8)

            sTmp &= zPad(getCodContribuzione(rifUltimoMese, rifUltimoAnno, Nothing), 2) 'Codice contribuzione
            sTmp &= sFLCasagit 'Dichiarazione invio
            sRS = Trim(DtTAziende.Rows(0).Item("Indirizzo_PEC")) & Space(47)
            sTmp &= lPad(sRS, 47) 'PEC
            sTmp &= rifUltimoAnno 'Anno mese
            sTmp &= zPad(rifUltimoMese, 2)

            sTmp &= sMeseCDA 'Indicatore competenza CDA
            Dim dtTabaliq As New DataTable
            sSQL = "SELECT "
            sSQL &= "Imponibile "
            sSQL &= "FROM WRAG "
            sSQL &= "WHERE Cod_Aliq = 'COCON'"
            Query_Select(sSQL, rifCodAzienda, dtTabaliq)

            If dtTabaliq.Rows.Count > 0 Then
                ' Amounts become whole hundredths through CLng(value * 100). For example, 1234.56
                ' becomes 123456 and is written in an 11-character field. CLng rounds halves to
                ' the nearest even number. When no COCON row exists, the same field width is
                ' filled from "0".
                sTmp &= zPad(CLng(dtTabaliq.Rows(0).Item("Imponibile") * 100), 11) 'Imponibile contributivo
            Else
                sTmp &= zPad("0", 11) 'Imponibile contributivo
            End If

            ' The shared table is emptied so that the count test and Rows(0) below see only the
            ' rows of the next query.
            dtTabaliq.Clear()

            sSQL = "SELECT "
            sSQL &= "Debito "
            sSQL &= "FROM WRAG "
            sSQL &= "WHERE Cod_Aliq = 'COCON'"
            Query_Select(sSQL, rifCodAzienda, dtTabaliq)

            If dtTabaliq.Rows.Count > 0 Then
                ' Each Debito field below follows the same rule: the amount in hundredths in a
                ' 9-character field, or the zero fill when that Cod_Aliq has no WRAG row.
                sTmp &= zPad(CLng(dtTabaliq.Rows(0).Item("Debito") * 100), 9) 'Debito CON
            Else
                sTmp &= zPad("0", 9) 'Debito CON
            End If

            dtTabaliq.Clear()

            sSQL = "SELECT "
            sSQL &= "Debito "
            sSQL &= "FROM WRAG "
            sSQL &= "WHERE Cod_Aliq = 'COEDI'"
            Query_Select(sSQL, rifCodAzienda, dtTabaliq)

            If dtTabaliq.Rows.Count > 0 Then
                sTmp &= zPad(CLng(dtTabaliq.Rows(0).Item("Debito") * 100), 9) 'Debito EDI
            Else
                sTmp &= zPad("0", 9) 'Debito EDI
            End If

            dtTabaliq.Clear()

            sSQL = "SELECT "
            sSQL &= "Debito "
            sSQL &= "FROM WRAG "
            sSQL &= "WHERE Cod_Aliq = 'COQSE'"
            Query_Select(sSQL, rifCodAzienda, dtTabaliq)

            If dtTabaliq.Rows.Count > 0 Then
                sTmp &= zPad(CLng(dtTabaliq.Rows(0).Item("Debito") * 100), 9) 'Debito QSE
            Else
                sTmp &= zPad("0", 9) 'Debito QSE
            End If

            dtTabaliq.Clear()

            sSQL = "SELECT "
            sSQL &= "Debito "
            sSQL &= "FROM WRAG "
            sSQL &= "WHERE Cod_Aliq = 'COCNG'"
            Query_Select(sSQL, rifCodAzienda, dtTabaliq)

            If dtTabaliq.Rows.Count > 0 Then
                sTmp &= zPad(CLng(dtTabaliq.Rows(0).Item("Debito") * 100), 9) 'Debito CNG
            Else
                sTmp &= zPad("0", 9) 'Debito CNG
            End If

            sTmp &= "#"

            ' When getAscii126 returns True, the export is marked as failed and stops. The Finally
            ' block still closes the writer, so the lines already written stay in the file.
            If getAscii126(sTmp, "") = True Then
                bOkEsporta = False
                Exit Try
            End If
            sw.WriteLine(sTmp)


            'INPGI

            Dim DtTSelRetrib As New DataTable

            ' The EVENTI table is LEFT JOINed, so a pay row with several events appears once per
            ' event, and a pay row with none appears once with null event columns. The ORDER BY
            ' keeps each fiscal code's rows contiguous and in pay line order, which the change
            ' checks in the loop rely on.
            sSQL = "SELECT RETRIBUZIONI.Mese_paga, RETRIBUZIONI.Anno_paga, RETRIBUZIONI.Cod_qualifica, "
            sSQL = sSQL & "RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Anno_comp, "
            sSQL = sSQL & "RETRIBUZIONI.Retribuzione, RETRIBUZIONI.Riga_Retribuzione, "
            sSQL = sSQL & "RETRIBUZIONI.Cod_status, RETRIBUZIONI.Perc_PT, RETRIBUZIONI.Perc_Solid, "
            sSQL = sSQL & "RETRIBUZIONI.Categoria_prof, RETRIBUZIONI.flTipoArr, "
            sSQL = sSQL & "RETRIBUZIONI.Giorni_lavoro, "
            sSQL = sSQL & "RETRIBUZIONI.flCOCON, RETRIBUZIONI.COCON, "
            sSQL = sSQL & "RETRIBUZIONI.flCOEDI, RETRIBUZIONI.COEDI, "
            sSQL = sSQL & "RETRIBUZIONI.flCOQSE, RETRIBUZIONI.COQSE, "
            sSQL = sSQL & "RETRIBUZIONI.COCNG, "
            sSQL = sSQL & "RETRIBUZIONI.flRettP, DIPENDENTI.*, EVENTI.* "
            sSQL = sSQL & "FROM (RETRIBUZIONI INNER JOIN DIPENDENTI ON RETRIBUZIONI.id_Dipendente = DIPENDENTI.id_Dipendente) "
            sSQL = sSQL & "LEFT JOIN EVENTI ON RETRIBUZIONI.id_Retribuzione = EVENTI.id_Retribuzione "
            sSQL = sSQL & "WHERE (((RETRIBUZIONI.ID_Periodo)=" & rifIDPeriodo & ") AND ((RETRIBUZIONI.flDenCasagit) = -1 )) "
            sSQL = sSQL & "ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.Cod_fiscale, RETRIBUZIONI.Anno_comp,RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Riga_Retribuzione"

            Query_Select(sSQL, rifCodAzienda, DtTSelRetrib)

            For i = 0 To DtTSelRetrib.Rows.Count - 1

                Application.DoEvents()
                Attesa("Esportazione Casagit")

                CodFiscale = DtTSelRetrib.Rows(i).Item("Cod_fiscale")
                ' PadLeft only lengthens the value. For example, "123" becomes "00123", and a
                ' value longer than five characters is kept whole.
                CodPosInps = DtTSelRetrib.Rows(i).Item("pos_inpgi").ToString.PadLeft(5, "0"c)

                ' A new fiscal code starts a new employee. The pay line tracker is reset to 0 so
                ' that the employee's first row always writes a record 30, and nNum advances so
                ' that the third employee gets 3.
                If CodFiscale <> oldCodFiscale Then

                    oldCodFiscale = CodFiscale
                    lRiga_retribuzione = 0
                    nNum = nNum + 1

                    If DtTSelRetrib.Rows(i).IsNull("Data_nascita") = True Then
                        sDataN = strReplica("0", 8)
                    Else
                        sDataN = Format(DtTSelRetrib.Rows(i).Item("Data_nascita"), "yyyyMMdd")
                        ' The stored date is read as dd/mm/yyyy text and rearranged to yyyymmdd:
                        ' the last four characters give the year, characters 4-5 the month and the
                        ' first two the day.
                        sDataN = Strings.Right(DtTSelRetrib.Rows(i).Item("Data_nascita"), 4)
                        sDataN &= Mid(DtTSelRetrib.Rows(i).Item("Data_nascita"), 4, 2)
                        sDataN &= Strings.Left(DtTSelRetrib.Rows(i).Item("Data_nascita"), 2)
                    End If

                    ' Record 20 holds the employee's personal data. PadRight fills short values
                    ' with spaces but never cuts long ones, so an over-long value makes the line
                    ' longer.
                    sTmp = " "
                    sTmp &= "20" 'Costante

                    sTmp &= zPad(nNum, 6)
                    sTmp &= CodFiscale
                    sTmp &= CodPosInps 'Posizione INPGI

                    sTmp &= DtTSelRetrib.Rows(i).Item("Cognome").ToString.PadRight(25, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Nome").ToString.PadRight(25, " "c)

                    sTmp &= sDataN
                    sTmp &= DtTSelRetrib.Rows(i).Item("Loc_nascita").ToString.PadRight(30, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Prov_nascita").ToString.PadRight(2, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Sesso").ToString.PadRight(1, " "c)
                    sTmp &= strReplica("0", 10)                                     'Contratto / matricola / codice interno
                    sTmp &= strReplica(" ", 46)                                     'Filler
                    sTmp &= "#"
                    ' The second argument passes the trimmed surname and first name together with
                    ' this record.
                    If getAscii126(sTmp, Trim(DtTSelRetrib.Rows(i).Item("Cognome")) & " " & Trim(DtTSelRetrib.Rows(i).Item("Nome"))) = True Then
                        bOkEsporta = False
                        Exit Try
                    End If
                    sw.WriteLine(sTmp)

                    ' Record 21 holds the address with the same sequence number and fiscal code as
                    ' record 20. The postcode is zero-filled on the left to 9 characters.
                    sTmp = " "
                    sTmp &= "21" 'Costante

                    sTmp &= zPad(nNum, 6)
                    sTmp &= CodFiscale
                    sTmp &= DtTSelRetrib.Rows(i).Item("Indirizzo").ToString.PadRight(40, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Loc_residenza").ToString.PadRight(25, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Prov_residenza").ToString.PadRight(2, " "c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Cap_residenza").ToString.PadLeft(9, "0"c)
                    sTmp &= DtTSelRetrib.Rows(i).Item("Nazione_residenza").ToString.PadRight(25, " "c)
                    sTmp &= strReplica(" ", 51) 'Filler
                    sTmp &= "#"
                    If getAscii126(sTmp, Trim(DtTSelRetrib.Rows(i).Item("Cognome")) & " " & Trim(DtTSelRetrib.Rows(i).Item("Nome"))) = True Then
                        bOkEsporta = False
                        Exit Try
                    End If
                    sw.WriteLine(sTmp)

                End If

                ' Repeated rows come from the event join. A row with the same Riga_retribuzione as
                ' the previous one adds only its event and writes no second record 30.
                If DtTSelRetrib.Rows(i).Item("Riga_retribuzione") <> lRiga_retribuzione Then

                    lRiga_retribuzione = DtTSelRetrib.Rows(i).Item("Riga_retribuzione")
                    sTmp = " "
                    sTmp &= "30" 'Costante

                    sTmp &= zPad(nNum, 6)
                    sTmp &= CodFiscale

                    sTmp &= lPad(DtTSelRetrib.Rows(i).Item("Anno_paga"), 4)
                    sTmp &= zPad(DtTSelRetrib.Rows(i).Item("Mese_paga"), 2)
                    sTmp &= sMeseCDA 'Mensilita retributiva
                    sTmp &= zPad(CLng(DtTSelRetrib.Rows(i).Item("Retribuzione") * 100), 11)

                    ' The competence month is passed to isArretrato. When it returns True, the
                    ' field is "A" if flRettP is 0 and "P" otherwise. Every other case writes a
                    ' space.
                    If isArretrato(DtTSelRetrib.Rows(i).Item("Mese_comp"), DtTSelRetrib.Rows(i).Item("Anno_comp")) = True Then

                        If DtTSelRetrib.Rows(i).Item("flRettP") = 0 Then
                            sTmp &= "A"
                        Else
                            sTmp &= "P"
                        End If

                    Else

                        sTmp &= " " 'Competenza arretrati

                    End If

                    ' The stored flags use -1 for true, which is written as "1". Any other value
                    ' is written as "0".
                    sTmp &= IIf(DtTSelRetrib.Rows(i).Item("flCOCON") = -1, "1", "0")

                    sTmp &= zPad(CLng(DtTSelRetrib.Rows(i).Item("COCON") * 100), 9)

                    sTmp &= IIf(DtTSelRetrib.Rows(i).Item("flCOEDI") = -1, "1", "0")

                    sTmp &= zPad(CLng(DtTSelRetrib.Rows(i).Item("COEDI") * 100), 9)

                    sTmp &= IIf(DtTSelRetrib.Rows(i).Item("flCOQSE") = -1, "1", "0")

                    sTmp &= zPad(CLng(DtTSelRetrib.Rows(i).Item("COQSE") * 100), 9)

                    sTmp &= zPad(CLng(DtTSelRetrib.Rows(i).Item("COCNG") * 100), 9)

                    sTmp &= zPad(DtTSelRetrib.Rows(i).Item("Cod_qualifica"), 5) 'settFI
                    ' Categoria_prof is shifted by one, so a stored 0 is written as "1". The
                    ' number is appended without padding.
                    sTmp &= CInt(DtTSelRetrib.Rows(i).Item("Categoria_prof") + 1) 'Categoria professionale
                    sTmp &= zPad(DtTSelRetrib.Rows(i).Item("Giorni_lavoro"), 3) 'Giorni retribuiti
                    ' A zero percentage is written as six zeros. Any other value goes through zPad
                    ' with the same width.
                    sTmp &= IIf(DtTSelRetrib.Rows(i).Item("Perc_PT") = 0, strReplica("0", 6), zPad(DtTSelRetrib.Rows(i).Item("Perc_PT"), 6)) 'Percentuale part time
                    sTmp &= IIf(DtTSelRetrib.Rows(i).Item("Perc_Solid") = 0, strReplica("0", 6), zPad(DtTSelRetrib.Rows(i).Item("Perc_Solid"), 6)) 'Percentuale solidarieta
                    sTmp &= rPad(DtTSelRetrib.Rows(i).Item("Cod_status"), 3) 'Codice status

                    sTmp &= DtTSelRetrib.Rows(i).Item("flTipoArr") 'Flag tipo imponibile arretrati

                    sTmp &= strReplica(" ", 68)
                    sTmp &= "#"
                    sw.WriteLine(sTmp)
                End If

                ' Record 40 is written only for rows where the join found an event, since a null
                ' Codice_evento means no EVENTI row matched.
                If DtTSelRetrib.Rows(i).IsNull("Codice_evento") = False Then

                    ' A null start date, or an exactly empty one, gives eight zeros. Any other
                    ' value is rearranged from dd/mm/yyyy to yyyymmdd like the birth date.
                    If DtTSelRetrib.Rows(i).IsNull("Data_inizio") = True Then
                        sDataI = strReplica("0", 8)
                    Else
                        If DtTSelRetrib.Rows(i).Item("Data_inizio") = "" Then
                            sDataI = strReplica("0", 8)
                        Else
                            sDataI = Strings.Right(DtTSelRetrib.Rows(i).Item("Data_inizio"), 4)
                            sDataI &= Mid(DtTSelRetrib.Rows(i).Item("Data_inizio"), 4, 2)
                            sDataI &= Strings.Left(DtTSelRetrib.Rows(i).Item("Data_inizio"), 2)
                        End If
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Data_fine") = True Then
                        sDataF = strReplica("0", 8)
                    Else
                        If DtTSelRetrib.Rows(i).Item("Data_fine") = "" Then
                            sDataF = strReplica("0", 8)
                        Else
                            sDataF = Strings.Right(DtTSelRetrib.Rows(i).Item("Data_fine"), 4)
                            sDataF &= Mid(DtTSelRetrib.Rows(i).Item("Data_fine"), 4, 2)
                            sDataF &= Strings.Left(DtTSelRetrib.Rows(i).Item("Data_fine"), 2)
                        End If
                    End If

                    ' Missing counts and amounts each become a zero field of their own width: 3
                    ' characters for days and hours, 9 for amounts in hundredths.
                    If DtTSelRetrib.Rows(i).IsNull("Giorni_evento") = True Then
                        sGiorni = strReplica("0", 3)
                    Else
                        sGiorni = zPad(DtTSelRetrib.Rows(i).Item("Giorni_evento"), 3)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Ratei_13") = True Then
                        sRateo13 = strReplica("0", 9)
                    Else
                        sRateo13 = zPad(CLng(DtTSelRetrib.Rows(i).Item("Ratei_13") * 100), 9)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Ratei_ind_red") = True Then
                        sRateoIndRed = strReplica("0", 9)
                    Else
                        sRateoIndRed = zPad(CLng(DtTSelRetrib.Rows(i).Item("Ratei_ind_red") * 100), 9)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Comp_fine_rapp") = True Then
                        sCompFR = strReplica("0", 9)
                    Else
                        sCompFR = zPad(CLng(DtTSelRetrib.Rows(i).Item("Comp_fine_rapp") * 100), 9)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Ind_mancato_pre") = True Then
                        sRateoPreav = strReplica("0", 9)
                    Else
                        sRateoPreav = zPad(CLng(DtTSelRetrib.Rows(i).Item("Ind_mancato_pre") * 100), 9)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Preavviso_dal") = True Then
                        sPreavDal = strReplica("0", 8)
                    Else
                        ' Unlike the event dates, the notice dates are trimmed first, so all-blank
                        ' text also counts as missing.
                        If Trim(DtTSelRetrib.Rows(i).Item("Preavviso_dal")) = "" Then
                            sPreavDal = strReplica("0", 8)
                        Else
                            sPreavDal = Strings.Right(DtTSelRetrib.Rows(i).Item("Preavviso_dal"), 4)
                            sPreavDal &= Mid(DtTSelRetrib.Rows(i).Item("Preavviso_dal"), 4, 2)
                            sPreavDal &= Strings.Left(DtTSelRetrib.Rows(i).Item("Preavviso_dal"), 2)

                        End If
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Preavviso_al") = True Then
                        sPreavAl = strReplica("0", 8)
                    Else
                        If Trim(DtTSelRetrib.Rows(i).Item("Preavviso_al")) = "" Then
                            sPreavAl = strReplica("0", 8)
                        Else
                            sPreavAl = Strings.Right(DtTSelRetrib.Rows(i).Item("Preavviso_al"), 4)
                            sPreavAl &= Mid(DtTSelRetrib.Rows(i).Item("Preavviso_al"), 4, 2)
                            sPreavAl &= Strings.Left(DtTSelRetrib.Rows(i).Item("Preavviso_al"), 2)
                        End If
                    End If


                    If DtTSelRetrib.Rows(i).IsNull("Retr_figurativa") = True Then
                        sRetrFig = strReplica("0", 9)
                    Else
                        sRetrFig = zPad(CLng(DtTSelRetrib.Rows(i).Item("Retr_figurativa") * 100), 9)
                    End If

                    If DtTSelRetrib.Rows(i).IsNull("Ore_evento") = True Then
                        sOreEve = strReplica("0", 3)
                    Else
                        sOreEve = zPad(DtTSelRetrib.Rows(i).Item("Ore_evento"), 3)
                    End If

                    sTotGiorni = "0"

                    ' The days field is the sum of the event days and event hours. For example,
                    ' "005" and "002" give 7, written as "007".
                    sTotGiorni = zPad(CInt(sGiorni) + CInt(sOreEve), 3)
                    sTmp = " "
                    sTmp &= "40" 'Costante

                    sTmp &= zPad(nNum, 6)
                    sTmp &= CodFiscale
                    sTmp &= lPad(DtTSelRetrib.Rows(i).Item("Codice_evento"), 5)
                    sTmp &= sDataI
                    sTmp &= sDataF
                    sTmp &= sTotGiorni
                    sTmp &= sRateo13

                    sTmp &= sRateoIndRed
                    sTmp &= sCompFR

                    sTmp &= sRateoPreav
                    sTmp &= sPreavDal
                    sTmp &= sPreavAl
                    ' Notice days are counted only when both dates differ from the zero fill. The
                    ' count is inclusive: from the 1st to the 10th of a month, DateDiff gives 9,
                    ' plus 1 makes "010".
                    If sPreavDal <> "00000000" And sPreavAl <> "00000000" Then
                        sTmp &= zPad(CInt(DateDiff(DateInterval.Day, DateSerial(Strings.Left(sPreavDal, 4), Mid(sPreavDal, 5, 2), Strings.Right(sPreavDal, 2)), DateSerial(Strings.Left(sPreavAl, 4), Mid(sPreavAl, 5, 2), Strings.Right(sPreavAl, 2))) + 1), 3)
                    Else
                        sTmp &= "000" 'Giorni di preavviso
                    End If

                    ' The arrears flag follows the same isArretrato and flRettP rule as record 30.
                    If isArretrato(DtTSelRetrib.Rows(i).Item("Mese_comp"), DtTSelRetrib.Rows(i).Item("Anno_comp")) = True Then

                        If DtTSelRetrib.Rows(i).Item("flRettP") = 0 Then
                            sTmp &= "A"
                        Else
                            sTmp &= "P"
                        End If

                    Else

                        sTmp &= " " 'Retribuzione percepita / arretrati

                    End If

                    ' The record closes with the pay year, pay month and the period competence
                    ' indicator, then a blank filler.
                    sTmp &= lPad(DtTSelRetrib.Rows(i).Item("Anno_paga"), 4)
                    sTmp &= zPad(DtTSelRetrib.Rows(i).Item("Mese_paga"), 2)
                    sTmp &= sMeseCDA
                    sTmp &= strReplica(" ", 64)
                    sTmp &= "#"
                    sw.WriteLine(sTmp)

                End If

            Next

        Catch ex As Exception
            ' The error is logged under this form's name and method with the Err number and
            ' description, and then a message box is shown. The Finally block still runs.
            RegistraErrore(rifCodAzienda, Me.Name, "EsportaCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Called with an empty string, in contrast to the label passed while the export runs.
            Attesa("")

            ' Closing flushes buffered lines to the file. When the first check fails, sw is Nothing
            ' or the form's earlier writer, already closed.
            If sw IsNot Nothing Then sw.Close()
        End Try

    End Sub

End Class
