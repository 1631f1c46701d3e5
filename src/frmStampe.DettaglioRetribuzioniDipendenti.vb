' Builds an HTML report of the selected company's employee pay records for the current period and
' shows it in the WBAnteprima browser control on the form. A single query joins employees, their
' period history, pay records, job titles and events. It returns one row per event, or one row for
' a pay record with no events, sorted so that rows of the same employee and of the same pay record
' sit next to each other. DettaglioRetribuzioniDipendenti walks those rows once. It compares each
' row's ids with the previous ones and uses a few flags to decide when to open and close nested
' HTML tables for each employee, each employee's pay list and each pay record's events. It relies
' on form fields set elsewhere: rifCodAzienda, rifRagSocAzienda, rifIDPeriodo and sPeriodo.
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Text
Imports System.Xml.XPath
Imports ePDFCreator

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "Stampe"

#Region "Stampe aziendali"

#Region "Stampe contabili"

    ''' <summary>
    ''' sPeriodoStampa is only printed as the italic subtitle; the rows are filtered by the form's
    ''' sPeriodo and rifIDPeriodo instead. Any exception inside, from the query or from a
    ''' conversion, is logged and reported with a message box. The HTML is assigned to the preview
    ''' only at the end, so a failure leaves the preview as it was.
    ''' </summary>
    Private Sub DettaglioRetribuzioniDipendenti(ByVal sPeriodoStampa As String)
        Try
            Dim I As Integer
            Dim lIdDip As Long
            Dim lIdRet As Long
            Dim DtRis As DataTable
            Dim sSql As String
            Dim sNomeDip As String
            Dim bMesePaga As Boolean
            Dim bMeseComp As Boolean
            Dim sSegno As String
            Dim bStampaEventi As Boolean

            'HTML
            Dim sTestoHtml As StringBuilder
            ' The whole page is built up in memory and handed to the browser control in one
            ' assignment at the end.
            sTestoHtml = New StringBuilder

            ' The outer table opened here holds one row per heading line and one row per employee;
            ' it stays open until the final append.
            sTestoHtml.Append("<html><title>DASM - Denuncia Aziendale Dipendenti</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione.
            sTestoHtml.Append(GetIntestazioneStampeINPGI())

            'Aggiungo la prima parte.
            sTestoHtml.Append("<tr><td><br /></td></tr>")
            sTestoHtml.Append("<tr>")
            ' Heading rows: the company name with its code in brackets, then the printed period
            ' text in italics, then the section title and a rule.
            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            sTestoHtml.Append("</td>")
            sTestoHtml.Append("</tr>")
            sTestoHtml.Append("<tr>")
            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            sTestoHtml.Append("</td>")
            sTestoHtml.Append("</tr>")
            sTestoHtml.Append("<tr><td><br /></td></tr>")
            sTestoHtml.Append("<tr>")
            sTestoHtml.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Retribuzioni</b>")
            sTestoHtml.Append("</td>")
            sTestoHtml.Append("</tr>")
            sTestoHtml.Append("<tr>")
            sTestoHtml.Append("<td><hr />")
            sTestoHtml.Append("</td>")
            sTestoHtml.Append("</tr>")

            DtRis = New DataTable
            ' Rows come out at event level. A pay record with three events gives three rows that
            ' repeat the same pay columns, and one with no events gives a single row whose EVENTI
            ' and TAB_EVENTI columns are Null. The WHERE keeps only history rows with flDipendente
            ' = -1 that have a pay record, so every row carries an ID_Retribuzione. Computed
            ' columns such as AltriContributi are sums in SQL; if any part is Null the whole sum
            ' is Null and is printed later as 0.00.
            sSql = "SELECT DISTINCTROW STORICO_DIP.Attivo, RETRIBUZIONI.Anno_paga, RETRIBUZIONI.Mese_paga, " & _
                   " RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Retribuzione, RETRIBUZIONI.ImponibileIVS, RETRIBUZIONI.PERC_PT, RETRIBUZIONI.PERC_SOLID, " & _
                   " RETRIBUZIONI.COD_Status, Retribuzioni.Anno_Paga, Retribuzioni.Mese_Paga, Retribuzioni.Anno_Comp, Retribuzioni.Mese_Comp, " & _
                   " RETRIBUZIONI.Contr_Infortuni, RETRIBUZIONI.Tot_Ali_08, RETRIBUZIONI.Segno, " & _
                   " RETRIBUZIONI.Tot_Ali_05 as FondoGaranzia, (RETRIBUZIONI.Tot_Ali_11 + RETRIBUZIONI.AddleFI) as FondoIntegrativo, " & _
                   " Retribuzioni.Fondo_perequativo, (Retribuzioni.Tot_IVS_Dipen + Retribuzioni.Tot_Ali_09) as IVS_Dipen, Retribuzioni.Contr_aggiuntivo, " & _
                   " ([marca_settimanale]+[Tot_Ali_01]+[Tot_Ali_02]+[Tot_Ali_03]+[Tot_Ali_04]+[Tot_Ali_06]+[Tot_Ali_07]+[Tot_Ali_10]+[Tot_Ali_12]+[Tot_Ali_13]+[Tot_Ali_14]+[Tot_Ali_15]+[AddleDIS]) as AltriContributi, " & _
                   " RETRIBUZIONI.idRegioneDl104, RETRIBUZIONI.SgravioDl104, " & _
                   " RETRIBUZIONI.id_Retribuzione, RETRIBUZIONI.Giorni_lavoro, EVENTI.Data_inizio, EVENTI.Id_Evento, EVENTI.Codice_evento, " & _
                   " (Giorni_evento + Ore_evento) as Qta, Ore_evento_2 as Qta_2, Ratei_13, Ratei_ind_red, Comp_fine_rapp, Ind_mancato_pre, Retr_figurativa, " & _
                   " EVENTI.Data_fine, DIPENDENTI.id_Dipendente, TAB_QUALIFICA.Des_Qualifica, TAB_EVENTI.Des_evento, " & _
                   " STORICO_DIP.id_Dipendente, DIPENDENTI.Cod_Fiscale, DIPENDENTI.Cognome, DIPENDENTI.Nome, STORICO_DIP.ID_Periodo, " & _
                   " STORICO_DIP.Sgravio190_Dal, STORICO_DIP.Sgravio190_Al, RETRIBUZIONI.Sgravio190, RETRIBUZIONI.Conguaglio190, RETRIBUZIONI.Residuo190, RETRIBUZIONI.Giorni190, RETRIBUZIONI.idSgravio, RETRIBUZIONI.Quali12, " & _
                   " STORICO_DIP.flMassimaleAnnuo, RETRIBUZIONI.flAssSostituzione " & _
                   " FROM (DIPENDENTI INNER JOIN (TAB_QUALIFICA RIGHT JOIN (STORICO_DIP LEFT JOIN RETRIBUZIONI ON " & _
                   " (STORICO_DIP.ID_Periodo = RETRIBUZIONI.ID_Periodo) AND " & _
                   " (STORICO_DIP.id_Dipendente = RETRIBUZIONI.id_Dipendente)) ON " & _
                   " TAB_QUALIFICA.Cod_Qualifica = RETRIBUZIONI.Cod_qualifica) ON " & _
                   " DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente) LEFT JOIN " & _
                   " (TAB_EVENTI RIGHT JOIN EVENTI ON TAB_EVENTI.Cod_evento = EVENTI.Codice_evento) " & _
                   " ON RETRIBUZIONI.id_Retribuzione = EVENTI.id_Retribuzione " & _
                   " WHERE STORICO_DIP.flDipendente = -1 AND RETRIBUZIONI.ID_RETRIBUZIONE IS NOT NULL "

            ' Restricts the rows to the current period id held in rifIDPeriodo.
            sSql = sSql & " And STORICO_DIP.ID_Periodo = " & rifIDPeriodo

            ' sPeriodo is expected as 'month/year': for '3/2021' the split gives Mese_Comp = 3 and
            ' Anno_Comp = 2021. The word TOTALI, in any letter case, skips this filter and lists
            ' every competence month of the period. Text that is not numeric makes CInt throw,
            ' which lands in the Catch.
            If UCase(sPeriodo) <> "TOTALI" Then
                sSql = sSql & " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/")(0))
                sSql = sSql & " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/")(1))
            End If

            ' The loop finds where an employee and a pay record start and end by comparing each
            ' row with its neighbours. This only works because this ORDER BY keeps each employee's
            ' rows (by id, also when two share a name), and each pay record's event rows, next to
            ' each other.
            sSql &= " ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.id_Dipendente, RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Riga_Retribuzione;"
            ' Query_Select runs the query for the company in rifCodAzienda with DtRis as the
            ' target table; the loop below reads only from DtRis.
            Query_Select(sSql, rifCodAzienda, DtRis)

            ' Zero means no employee or pay record has been seen yet. The first row therefore
            ' always counts as a change, and no separator is written before the first employee.
            lIdDip = 0
            lIdRet = 0

            ' Nesting kept by the loop: outer page table, then an employee row with its own table,
            ' then one row holding the pay table (opened on the employee's first row, flag
            ' bMeseComp). Each pay record adds its heading and values rows to that table, and may
            ' add one row holding an events table (flag bStampaEventi). Tables are closed by
            ' looking ahead at row I + 1.
            For I = 0 To (DtRis.Rows.Count - 1)
                Dim Row As DataRow = DtRis.Rows(I)
                ' bMesePaga is true only on the first row of a new employee, so the pay table
                ' opens once per employee.
                bMesePaga = False

                ' On a new employee all per-employee flags restart. The qualified column name
                ' picks the DIPENDENTI id out of the two id_Dipendente columns the query returns.
                If lIdDip <> Row("Dipendenti.ID_Dipendente") Then
                    bMeseComp = False
                    bStampaEventi = False
                    bMesePaga = True

                    ' Before every employee except the first, closes the previous employee's inner
                    ' table and its row, then adds a horizontal rule as a separator.
                    If lIdDip <> 0 Then
                        'SEPARATORE.
                        sTestoHtml.Append("</table>")
                        sTestoHtml.Append("</td>")
                        sTestoHtml.Append("</tr>")
                        sTestoHtml.Append("<tr>")
                        sTestoHtml.Append("<td><hr />")
                        sTestoHtml.Append("</td>")
                        sTestoHtml.Append("</tr>")
                    End If

                    ' Trailing spaces are trimmed from surname and name before they are joined
                    ' with one space.
                    lIdDip = Row("Dipendenti.ID_Dipendente")
                    sNomeDip = RTrim(Row("Cognome")) + " " + RTrim(Row("Nome"))

                    'RIFERIMENTO DIPENDENTE.
                    sTestoHtml.Append("<tr>")
                    sTestoHtml.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
                    sTestoHtml.Append("<table border='0' style='width: 100%;'>")
                    sTestoHtml.Append("<tr>")
                    sTestoHtml.Append("<td style='text-align: left; width:40%; font-family: Arial; font-size: 12'><b>" & sNomeDip & "</b></td>")
                    sTestoHtml.Append("<td style='text-align: left; width:40%; font-family: Arial; font-size: 11'>" & Row("Cod_Fiscale") & "</td>")
                    ' Only flMassimaleAnnuo = -1 prints the 'Sistema contributivo' note; any other
                    ' value leaves the cell empty.
                    sTestoHtml.Append("<td style='text-align: left; width:20%; font-family: Arial; font-size: 11'>" & IIf(Row("flMassimaleAnnuo") = -1, "Sistema contributivo", "") & "</td>")
                    sTestoHtml.Append("</tr>")
                End If

                ' bStampaEvento marks the first row of a new pay record, where an events table may
                ' need to be opened. sSegno is cleared on every row and set only on that first
                ' row, so later event rows of the same pay record carry no sign prefix.
                Dim bStampaEvento As Boolean = False
                sSegno = ""

                ' Given the WHERE clause this test passes on every row; it keeps the id comparison
                ' below from reading a Null id.
                If Row.IsNull("ID_Retribuzione") = False Then

                    ' A pay record's heading and values are written once, on its first row; the
                    ' following rows of the same record only add events. lIdRet is not reset when
                    ' the employee changes.
                    If lIdRet <> Row("ID_Retribuzione") Then
                        bStampaEvento = True
                        bStampaEventi = False
                        lIdRet = Row("ID_Retribuzione")

                        ' On the employee's first pay record, opens the row and table that hold
                        ' all of this employee's pay records. bMeseComp then stays true for the
                        ' employee's remaining rows.
                        If bMesePaga Then
                            bMeseComp = True
                            sTestoHtml.Append("<tr>")
                            sTestoHtml.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>")
                            sTestoHtml.Append("<table border='0' style='width: 100%;'>")
                        End If

                        'Scrittura testa di retribuzione.
                        sTestoHtml.Append("<tr>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Qualifica</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Part Time</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Riduz. orario</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Status</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Mensilità</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Competenza</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Giorni</b></td>")

                        ' flMassimaleAnnuo = 0 shows the plain taxable amount. Any other value
                        ' adds ImponibileIVS in brackets, both in this heading and in the value
                        ' cell below.
                        If Row("flMassimaleAnnuo") = 0 Then
                            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Imponibile</b></td>")
                        Else
                            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Imponibile (Imp. IVS)</b></td>")
                        End If

                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Infortuni</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Assegni familiari</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Altri contributi</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Fondo di garanzia</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Fondo Integrativo + Add. le</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 11'><b>I.V.S.+Amm. Soc.</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 11'><b>Fondo Pereq.</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 11'><b>Contributo Ag.vo 1%</b></td>")
                        sTestoHtml.Append("</tr>")

                        ' Segno = 1 marks the record as negative, so days and amounts get a '-'
                        ' prefix; any other value prefixes a single space.
                        sSegno = IIf(Row("Segno") = 1, "-", " ")

                        sTestoHtml.Append("<tr>")
                        ' The description is padded to 30 characters; a longer one is kept whole, and
                        ' a code with no match in TAB_QUALIFICA (Null) prints an empty cell.
                        sTestoHtml.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" + RTrim(Row("Des_Qualifica") & "").PadRight(30) + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Row("Perc_pt") & "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Row("Perc_solid") & "</td>")

                        ' Status codes 190 and 208 are shown with the Quali12 value in brackets,
                        ' for example '190(3)' for Quali12 = 3. Any other code is printed trimmed,
                        ' as stored.
                        Select Case RTrim(Row("Cod_Status"))
                            Case "190"
                                sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>190(" & Row("Quali12") & ")</td>")
                            Case "208"
                                sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>208(" & Row("Quali12") & ")</td>")
                            Case Else
                                sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + RTrim(Row("Cod_Status")) + "</td>")
                        End Select

                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" & Row("Mese_Paga") & "/" & Row("Anno_Paga") & "</b></td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Row("Mese_Comp") & "/" & Row("Anno_Comp") & "</td>")
                        ' Worked days get the same sign prefix as the amounts, for example ' 26'
                        ' or '-26'.
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno & Row("Giorni_lavoro") & "</td>")

                        If Row("flMassimaleAnnuo") = 0 Then
                            ' Prefixing '0' turns a Null column into '0', which prints as 0.00
                            ' through the 'N' format. A positive value such as 1234.5 becomes
                            ' '01234.5' and still converts to 1234.5, shown with the culture's
                            ' grouping and two decimals. The same pattern is used for every amount
                            ' below.
                            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" + sSegno + Format(CDbl("0" & Row("Retribuzione")), "N") + "</b></td>")
                        Else
                            sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" + sSegno + Format(CDbl("0" & Row("Retribuzione")), "N") + "(" & Format(CDbl("0" & Row("ImponibileIVS")), "N") & ")</b></td>")
                        End If

                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Contr_Infortuni")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Tot_Ali_08")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("AltriContributi")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("FondoGaranzia")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("FondoIntegrativo")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("IVS_Dipen")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Fondo_Perequativo")), "N") + "</td>")
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; color:red; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Contr_aggiuntivo")), "N") + "</td>")
                        ' This extra cell after the 14 value columns has no heading; it carries
                        ' the 'Assunto in sostituzione' note when flAssSostituzione = -1.
                        sTestoHtml.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & IIf(Row("flAssSostituzione") = -1, "Assunto in sostituzione", "") & "</td>")
                        sTestoHtml.Append("</tr>")

                        ' When idSgravio is positive, two more rows show the relief. idSgravio =
                        ' 190 labels it L. 190 and any other positive value L. 208. The period
                        ' comes from the STORICO_DIP dates and the amounts from the RETRIBUZIONI
                        ' 190 columns.
                        If Row("idSgravio") > 0 Then
                            sTestoHtml.Append("<tr>")
                            If Row("idSgravio") = 190 Then
                                sTestoHtml.Append("<td style='text-align: center; width:18%; font-family: Arial; font-size: 11'><b>Sgravi L. 190</b></td>")
                            Else
                                sTestoHtml.Append("<td style='text-align: center; width:18%; font-family: Arial; font-size: 11'><b>Sgravi L. 208</b></td>")
                            End If
                            sTestoHtml.Append("<td style='text-align: center; width:20%;font-family: Arial; font-size: 11'><b>Periodo</b></td>")
                            sTestoHtml.Append("<td style='text-align: center; width:10%;font-family: Arial; font-size: 11'><b>Sgravio</b></td>")
                            sTestoHtml.Append("<td style='text-align: center; width:12%;font-family: Arial; font-size: 11'><b>Residuo m.p.</b></td>")
                            sTestoHtml.Append("<td style='text-align: center; width:10%;font-family: Arial; font-size: 11'><b>Conguaglio</b></td>")
                            sTestoHtml.Append("</tr>")

                            sTestoHtml.Append("<tr>")
                            ' The first cell under the relief label holds only spaces, so the
                            ' values line up under Periodo, Sgravio, Residuo and Conguaglio.
                            sTestoHtml.Append("<td style='text-align: center; width:18%; font-family: Arial; font-size: 10'>" + Space(30) + "</td>")
                            sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>" & Row("Sgravio190_Dal") & " - " & Row("Sgravio190_Al") & "</td>")
                            sTestoHtml.Append("<td style='text-align: center; width:10%; font-family: Arial; font-size: 10'>" + Format(CDbl("0" & Row("Sgravio190")), "N") + "</td>")
                            sTestoHtml.Append("<td style='text-align: center; width:12%; font-family: Arial; font-size: 10'>" + Format(CDbl("0" & Row("Residuo190")), "N") + "</td>")
                            sTestoHtml.Append("<td style='text-align: center; width:10%; font-family: Arial; font-size: 10'>" + Format(CDbl("0" & Row("Conguaglio190")), "N") + "</td>")
                            ' The days note appears only when Giorni190 is above zero; for
                            ' example, Giorni190 = 12 prints 'giorni: 12' after the padding
                            ' spaces.
                            sTestoHtml.Append("<td style='text-align: center; width:10%; font-family: Arial; font-size: 10'>" & IIf(CInt(Row("Giorni190")) > 0, Space(15) + "giorni: " & Row("Giorni190"), "") & "</td>")
                            sTestoHtml.Append("</tr>")

                        End If

                        ' Regional relief rows appear when idRegioneDl104 is positive. The region
                        ' name comes from the fixed code list below, and a code not in that list
                        ' writes no region cell.
                        If Row("idRegioneDl104") > 0 Then
                            sTestoHtml.Append("<tr>")
                            sTestoHtml.Append("<td style='text-align: center; width:18%; font-family: Arial; font-size: 11'><b>Decontribuzione sud</b></td>")
                            sTestoHtml.Append("<td style='text-align: center; width:20%;font-family: Arial; font-size: 11'><b>Regione</b></td>")
                            sTestoHtml.Append("<td style='text-align: center; width:10%;font-family: Arial; font-size: 11'><b>Sgravio</b></td>")
                            sTestoHtml.Append("</tr>")

                            sTestoHtml.Append("<tr>")
                            sTestoHtml.Append("<td style='text-align: center; width:18%; font-family: Arial; font-size: 10'>" + Space(30) + "</td>")
                            Select Case Row("idRegioneDl104")
                                Case 12
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Abruzzo</td>")
                                Case 17
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Basilicata</td>")
                                Case 15
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Calabria</td>")
                                Case 14
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Campania</td>")
                                Case 20
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Molise</td>")
                                Case 16
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Puglia</td>")
                                Case 19
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Sardegna</td>")
                                Case 18
                                    sTestoHtml.Append("<td style='text-align: center; width:20%; font-family: Arial; font-size: 10'>Sicilia</td>")
                            End Select

                            sTestoHtml.Append("<td style='text-align: center; width:10%; font-family: Arial; font-size: 10'>" + Format(CDbl("0" & Row("SgravioDl104")), "N") + "</td>")
                            sTestoHtml.Append("</tr>")
                        End If
                    End If
                End If
                ' The event section runs for every row that has an event description, including
                ' rows after the first one of the same pay record. An event code with no
                ' TAB_EVENTI match has a Null description and is not printed.
                If Row.IsNull("Des_Evento") = False Then
                    Dim sMsgEvento As String = RTrim(Row("Des_Evento")) + Space(50 - Len(RTrim(Row("Des_Evento"))))
                    ' Only the first row of a pay record opens the events table, which spans 16
                    ' columns; later event rows of the same record append to it.
                    If bStampaEvento Then
                        bStampaEventi = True
                        sTestoHtml.Append("<tr>")
                        sTestoHtml.Append("<td colspan='16' style='text-align: left; font-family: Arial; font-size: 12'>")
                        sTestoHtml.Append("<table border='0' style='width: 100%;'>")
                    End If

                    ' Each event repeats its own heading row, followed by its values row.
                    sTestoHtml.Append("<tr>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Evento</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Inizio</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Fine</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Q.tà</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ratei 13°</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ratei ind. redaz.</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Altre Comp. Fine rapp.</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ind. mancato preav.</b></td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Retrib. persa</b></td>")
                    sTestoHtml.Append("</tr>")
                    sTestoHtml.Append("<tr>")
                    sTestoHtml.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" + RTrim(Row("Des_Evento")) + "</td>")
                    ' A missing start or end date prints as an empty cell.
                    If Row.IsNull("Data_inizio") Then
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                    Else
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Row("Data_inizio") & "</td>")
                    End If
                    If Row.IsNull("Data_fine") Then
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                    Else
                        sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Row("Data_fine") & "</td>")
                    End If
                    ' Qta is Giorni_evento + Ore_evento from the query. The sign prefix is
                    ' non-empty only on the pay record's first row.
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno & Row("Qta") & "</td>")

                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Ratei_13")), "N") + "</td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Ratei_ind_red")), "N") + "</td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Comp_fine_rapp")), "N") + "</td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Ind_mancato_pre")), "N") + "</td>")
                    sTestoHtml.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" + sSegno + Format(CDbl("0" & Row("Retr_figurativa")), "N") + "</td>")
                    sTestoHtml.Append("</tr>")

                    ' Closes the events table when there is no next row, the next row has no
                    ' event, or the next row belongs to another pay record; otherwise the next row
                    ' keeps appending to the same table. This relies on the ORDER BY keeping a
                    ' record's event rows together.
                    If bStampaEventi Then
                        If I + 1 = DtRis.Rows.Count Then
                            sTestoHtml.Append("</table>")
                            sTestoHtml.Append("</td>")
                            sTestoHtml.Append("</tr>")
                        Else
                            If DtRis.Rows(I + 1).IsNull("Des_Evento") Then
                                sTestoHtml.Append("</table>")
                                sTestoHtml.Append("</td>")
                                sTestoHtml.Append("</tr>")
                            Else
                                If DtRis.Rows(I + 1)("ID_Retribuzione") <> lIdRet Then
                                    sTestoHtml.Append("</table>")
                                    sTestoHtml.Append("</td>")
                                    sTestoHtml.Append("</tr>")
                                End If
                            End If
                        End If
                    End If
                End If

                ' bMeseComp stays true for all of the employee's rows after the first pay record,
                ' so this check runs on each of them. It closes the pay table only at the last
                ' row, before a row without a pay record, or before the next employee's first row.
                ' The employee's own table is closed later, at the start of the next employee.
                If bMeseComp = True Then
                    If I + 1 = DtRis.Rows.Count Then
                        sTestoHtml.Append("</table>")
                        sTestoHtml.Append("</td>")
                        sTestoHtml.Append("</tr>")
                    Else
                        If DtRis.Rows(I + 1).IsNull("ID_Retribuzione") Then
                            sTestoHtml.Append("</table>")
                            sTestoHtml.Append("</td>")
                            sTestoHtml.Append("</tr>")
                        Else
                            If DtRis.Rows(I + 1)("Dipendenti.ID_Dipendente") <> lIdDip Then
                                sTestoHtml.Append("</table>")
                                sTestoHtml.Append("</td>")
                                sTestoHtml.Append("</tr>")
                            End If
                        End If
                    End If
                End If

                Row = Nothing
            Next

            ' Appends the closing tags of the outer page table and of the document.
            sTestoHtml.Append("</table></html>")

            ' The finished HTML replaces the preview's content in one assignment, and the control
            ' is then made visible.
            WBAnteprima.DocumentText = sTestoHtml.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            ' Logs the company code, the form name and the method name with the number and
            ' description from the VB Err object, then shows the user a generic message.
            RegistraErrore(rifCodAzienda, Me.Name, "DettaglioRetribuzioniDipendenti", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#End Region

#End Region

End Class
