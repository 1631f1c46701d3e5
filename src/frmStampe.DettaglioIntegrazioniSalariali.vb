' Builds an HTML report of wage-supplement detail for the current company and pay period, then
' shows it in the form's preview browser. A single query returns one row per event of each pay
' record, joined to the employee, the staff history and the agreement. The rows are sorted so that
' rows sharing an agreement, a journalist and a competence month come together. One loop walks
' those rows and compares each row with values remembered from earlier rows to decide when to
' print an agreement header, open a journalist block, open a pay table or open an event table. It
' looks at the next row to decide when to close them. Running totals are summed over the whole
' report and printed at the end as a list of label and value lines.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' sPeriodoStampa is only printed as the subtitle. The month filter comes from the form's
    ''' sPeriodo, and the company and period come from rifCodAzienda and rifIDPeriodo. If any step
    ''' throws, the Catch logs the error and the preview text is not replaced.
    ''' </summary>
    Private Sub DettaglioIntegrazioniSalariali(ByVal sPeriodoStampa As String)
        Try
            Dim CurrIDAccordo As Integer, j As Integer
            Dim CurrIDDip As Long
            Dim CurrIDRig As Long
            Dim Data_Rettifica As String

            Dim RecSet As DataTable

            Dim strHTML As StringBuilder

            ' Costruisci_Riga is True only on the row where a new pay record starts, so the event
            ' sub-table is opened at most once per pay record. Costruisci_Rig stays True while
            ' that sub-table is open, and the closing check after each event line depends on it.
            Dim Costruisci_Rig As Boolean
            Dim Costruisci_Riga As Boolean

            Dim strsql As String

            Dim CurrentData As String
            Dim TotRettifica As Double
            Dim TotRetrTeorica As Double
            Dim TotOreLavorabili As Double
            Dim TotRetrOraria As Double
            Dim TotIntSalariale As Double
            Dim TotApprovazione As Double
            Dim TotPersa As Double
            Dim TotTFRSuRetribuzionePersa As Double
            Dim TotRivalutazione As Double
            Dim TotIntegrazioneSalariale As Double
            Dim TotAddizionaleDirigenti As Double
            Dim TotScatti As Double
            Dim TotSettimane As Double

            ' NuovaRigaSalari marks the first row of a block. NuovaRigaEventi turns True once that
            ' block's pay table has been opened and stays True until the next block, so the bottom
            ' of the loop knows it has a table to close.
            Dim NuovaRigaSalari As Boolean
            Dim NuovaRigaEventi As Boolean
            Dim strNomeCognome As String

            '-------------------------------------------
            'GENERAZIONE STAMPA INTEGRAZIONI SALARIALI
            '-------------------------------------------

            strHTML = New StringBuilder
            ' The whole report is built as rows of this one outer table; every agreement,
            ' journalist and totals section is appended inside it as a row.
            strHTML.Append("<html><title>SYNEZA - Integrazioni salariali</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            ' The shared print heading goes first, above the company line and the period subtitle.
            strHTML.Append(GetIntestazioneStampeINPGI)

            strHTML.Append("<tr><td><br /></td></tr>")
            strHTML.Append("<tr>")
            ' The company name is printed in bold, followed by its code in square brackets.
            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            strHTML.Append("</td>")
            strHTML.Append("</tr>")
            strHTML.Append("<tr>")
            ' The period text is printed exactly as the caller passed it.
            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            strHTML.Append("</td>")
            strHTML.Append("</tr>")
            strHTML.Append("<tr><td><br /></td></tr>")
            strHTML.Append("<tr>")
            strHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Integrazioni salariali</b>")
            strHTML.Append("</td>")
            strHTML.Append("</tr>")
            strHTML.Append("<tr>")
            strHTML.Append("<td><hr />")
            strHTML.Append("</td>")
            strHTML.Append("</tr>")

            RecSet = New DataTable()

            ' Qta adds Giorni_evento and Ore_evento_2 into the single value shown under Durata.
            ' Status is looked up from tab_status by a subquery on the pay record's cod_status.
            ' ACCORDI_IS.* supplies the agreement columns read when the agreement header is
            ' printed.
            strsql = "SELECT DISTINCTROW STORICO_DIP.Attivo, RETRIBUZIONI.Anno_paga, RETRIBUZIONI.Mese_paga, RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Giorni_lavoro, "
            strsql = strsql & " RETRIBUZIONI.id_Retribuzione, EVENTI.Data_inizio, EVENTI.Id_Evento, (Giorni_evento+Ore_evento_2) AS Qta, EVENTI.Retr_figurativa, "
            strsql = strsql & " EVENTI.Data_fine, DIPENDENTI.id_Dipendente, TAB_QUALIFICA.Des_Qualifica, TAB_EVENTI.Des_evento, STORICO_DIP.id_Dipendente, DIPENDENTI.Cod_Fiscale, DIPENDENTI.Cognome, DIPENDENTI.Nome, "
            strsql = strsql & " STORICO_DIP.ID_Periodo, ACCORDI_IS.*, RETRIBUZIONI.N_Scatti, RETRIBUZIONI.Retr_teorica, RETRIBUZIONI.Ore_lavorabili, "
            strsql = strsql & " RETRIBUZIONI.Retr_oraria, RETRIBUZIONI.Int_Salariale, RETRIBUZIONI.Flag_Mass, RETRIBUZIONI.SegnoCngIS, RETRIBUZIONI.ConguaglioIS, EVENTI.N_Settimane,  EVENTI.Addizionale_IS, EVENTI.Quota_TFR, EVENTI.Riv_TFR, "
            strsql = strsql & " (select Descrizione from tab_status where Codice = Retribuzioni.cod_status ) as Status "
            ' STORICO_DIP is left-joined to RETRIBUZIONI on both employee and period. EVENTI is
            ' left-joined on the pay id, so a pay record with no event still gives one row, with
            ' its event fields null.
            strsql = strsql & " FROM ((DIPENDENTI INNER JOIN (TAB_QUALIFICA RIGHT JOIN (STORICO_DIP LEFT JOIN RETRIBUZIONI ON (STORICO_DIP.id_Dipendente = RETRIBUZIONI.id_Dipendente) "
            strsql = strsql & " AND (STORICO_DIP.ID_Periodo = RETRIBUZIONI.ID_Periodo)) ON TAB_QUALIFICA.Cod_Qualifica = RETRIBUZIONI.Cod_qualifica) ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente) "
            strsql = strsql & " LEFT JOIN (TAB_EVENTI RIGHT JOIN EVENTI ON TAB_EVENTI.Cod_evento = EVENTI.Codice_evento) ON RETRIBUZIONI.id_Retribuzione = EVENTI.id_Retribuzione) LEFT JOIN ACCORDI_IS ON RETRIBUZIONI.idAccordo = ACCORDI_IS.idAccordo "
            ' Kept rows must have a pay record in the current period with flDipendente set. Each
            ' must also have either an event type with a non-empty Tipo_prestazione or a positive
            ' ConguaglioIS. A row with no joined event type can pass only through the ConguaglioIS
            ' test, because comparing a null type gives no match.
            strsql = strsql & " WHERE (((RETRIBUZIONI.id_Retribuzione) Is Not Null) "
            strsql = strsql & " AND ((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ") "
            strsql = strsql & " AND ((STORICO_DIP.flDipendente)=True) AND (((TAB_EVENTI.Tipo_prestazione)<>'') or RETRIBUZIONI.ConguaglioIS > 0)"
            ' Unless sPeriodo is TOTALI in any letter case, it is read as month/year. For example,
            ' "3/2012" adds Mese_Comp=3 AND Anno_Comp=2012. If the value has no slash or a
            ' non-numeric part, Split or CInt throws and the Catch handles it.
            If UCase(sPeriodo) <> "TOTALI" Then
                strsql = strsql & " AND RETRIBUZIONI.Mese_Comp=" & CInt(Split(sPeriodo, "/")(0))
                strsql = strsql & " AND RETRIBUZIONI.Anno_Comp=" & CInt(Split(sPeriodo, "/")(1))
            End If
            ' The loop finds group breaks by comparing each row with the previous one. Sorting by
            ' agreement first means each agreement header is printed once. Sorting then by
            ' surname, name, id, year and month keeps each journalist's month together. Changing this
            ' order would repeat headers and leave tables open or closed in the wrong place.
            strsql = strsql & ") ORDER BY RETRIBUZIONI.idAccordo, DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.id_Dipendente, RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, EVENTI.Data_inizio, RETRIBUZIONI.Riga_Retribuzione;"
            ' The query runs for the company in rifCodAzienda and its result rows are placed in
            ' RecSet, which the loop below reads by index.
            ManageDB.Query_Select(strsql, rifCodAzienda, RecSet)


            ' Zero and the empty string stand for "no previous row". The first row therefore
            ' differs from them and starts a new block with an agreement header.
            CurrIDDip = 0                   'inizializza dipendente
            CurrIDRig = 0                   'inizializza retribuzione
            CurrIDAccordo = 0               'inizializza accordo
            CurrentData = ""                'inizializza data

            'Inizializzazione Totali scritture
            TotRetrTeorica = 0
            TotScatti = 0
            TotOreLavorabili = 0
            TotRetrOraria = 0
            TotIntSalariale = 0
            TotRettifica = 0
            TotApprovazione = 0
            TotIntegrazioneSalariale = 0
            TotPersa = 0
            TotTFRSuRetribuzionePersa = 0
            TotRivalutazione = 0
            TotSettimane = 0
            TotAddizionaleDirigenti = 0

            ' The index loop, rather than For Each, lets the closing checks below read row j + 1
            ' to see what comes next.
            For j = 0 To RecSet.Rows.Count - 1
                With RecSet.Rows(j)

                    NuovaRigaSalari = False

                    ' A block starts when the journalist, the agreement or the competence month
                    ' differs from the remembered values. CurrIDDip and CurrentData are only
                    ' updated inside the event branch, so the key moves forward only on rows that
                    ' carry an event. The employee id is read under its qualified name because the
                    ' query selects id_Dipendente from two tables.
                    If CurrIDDip <> .Item("Dipendenti.ID_Dipendente") Or CurrIDAccordo <> .Item("idAccordo") Or CurrentData <> (.Item("Mese_comp") & .Item("Anno_comp")) Then        'Controllo su cambio integrazione salariale
                        NuovaRigaEventi = False
                        Costruisci_Rig = False
                        NuovaRigaSalari = True

                        ' A non-zero CurrIDDip means an earlier block opened a journalist table
                        ' and its outer cell and row. They are closed here, followed by a rule,
                        ' before the new block is written.
                        If CurrIDDip <> 0 Then
                            strHTML.Append("</table>")
                            strHTML.Append("</td>")
                            strHTML.Append("</tr>")
                            strHTML.Append("<tr>")
                            strHTML.Append("<td><hr />")
                            strHTML.Append("</td>")
                            strHTML.Append("</tr>")
                        End If

                        '------ STAMPA INTESTAZIONE ACCORDO -------
                        If CurrIDAccordo <> .Item("idAccordo") Then                   'Se cambia l'accordo della prestazione.

                            strHTML.Append("<table border='0' style='width: 100%;'>")

                            'INTESTAZIONE TABELLA (DettaglioAccordi)

                            strHTML.Append("<tr>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>id. Accordo</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Prestazione</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Pagamento</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Data</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Inizio</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Fine</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Data decreto</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>id. Decreto</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Inizio</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Fine</b></td>")

                            strHTML.Append("</tr>")

                            strHTML.Append("<tr>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("idAccordo") & "</td>")

                            ' The code "C" prints CIGS; any other value prints SOLIDARIETA'.
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(.Item("Tipo_Prestazione") = "C", "CIGS", "SOLIDARIETA'") & "</td>")

                            Select Case .Item("Tipo_Pagamento")
                                Case "D"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "Diretto" & "</td>")
                                Case "I"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "Indiretto" & "</td>")
                                Case "G"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "In deroga" & "</td>")
                            End Select
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataAccordo") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataInizioA") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataFineA") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataDecreto") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("idDecreto") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataInizioD") & "</td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("DataFineD") & "</td>")
                            strHTML.Append("</tr>")

                            ' The agreement table is closed here, and the rule and blank rows
                            ' after it belong to the outer report table.
                            strHTML.Append("</table>")

                            strHTML.Append("<tr>")
                            strHTML.Append("<td><hr />")
                            strHTML.Append("</td>")
                            strHTML.Append("</tr>")

                            strHTML.Append("<tr><td><br /></td></tr>")

                            ' The agreement is remembered only after its header is printed, so
                            ' later journalists under the same agreement skip the header.
                            CurrIDAccordo = .Item("idAccordo")

                        End If

                        'INTESTAZIONE TABELLA (Giornalisti)

                        strNomeCognome = RTrim(.Item("Cognome")) & " " & RTrim(.Item("Nome"))

                        ' The outer row and cell opened here stay open through the block's pay and
                        ' event tables. The next block closes them at the top of the loop.
                        strHTML.Append("<tr>")
                        strHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

                        strHTML.Append("<table border='0' style='width: 100%;'>")

                        strHTML.Append("<tr>")
                        strHTML.Append("<td style='text-align: left; width:20%; font-family: Arial; font-size: 10'><b></b>Giornalista</td>")
                        strHTML.Append("<td style='text-align: Center; width:10%; font-family: Arial; font-size: 10'><b>Mensilità</b></td>")
                        strHTML.Append("<td style='text-align: Center; width:10%; font-family: Arial; font-size: 10'><b>Giorni retribuiti</b></td>")
                        strHTML.Append("<td style='text-align: left; width:20%; font-family: Arial; font-size: 10'><b>Status</b></td>")
                        strHTML.Append("</tr>")

                        strHTML.Append("<tr>")
                        strHTML.Append("<td style='text-align: left; width:20%; font-family: Arial; font-size: 10'><b>" & strNomeCognome & "</b></td>")
                        strHTML.Append("<td style='text-align: Center; width:10%; font-family: Arial; font-size: 10'>" & .Item("Mese_comp") & "/" & .Item("Anno_comp") & "</td>")
                        strHTML.Append("<td style='text-align: Center; width:10%; font-family: Arial; font-size: 10'>" & .Item("Giorni_lavoro") & "</td>")
                        strHTML.Append("<td style='text-align: left; width:20%; font-family: Arial; font-size: 10'>" & .Item("Status") & "</td>")
                        strHTML.Append("</tr>")

                        strHTML.Append("</table>")

                        ' This table holds the block's pay and event rows and stays open until the
                        ' next block starts.
                        strHTML.Append("<table border='0' style='width: 100%;'>")

                    End If

                    ' Costruisci_Riga and Data_Rettifica are reset on every row, so only the row
                    ' that starts a pay record can open the event sub-table.
                    Costruisci_Riga = False

                    Data_Rettifica = ""

                    'STAMPA INTESTAZIONE PER OGNI INTEGRAZIONE SALARIALE
                    If Not .IsNull("ID_Retribuzione") Then
                        If CurrIDRig <> .Item("ID_Retribuzione") Then   'stampa nuovo id.

                            Costruisci_Riga = True                 'Se c'è il record delle retribuzioni costruisce la riga con le retribuzioni e costruirà la riga con gli eventi.
                            Costruisci_Rig = False
                            CurrIDRig = .Item("ID_Retribuzione")      'memorizza retribuzione corrente

                            ' On the first pay record of a block, a row with a nested table is
                            ' opened to hold the pay and event rows. NuovaRigaEventi records that
                            ' it must be closed later.
                            If NuovaRigaSalari Then
                                NuovaRigaEventi = True

                                strHTML.Append("<tr>")
                                strHTML.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>")
                                strHTML.Append("<table border='0' style='width: 100%;'>")

                            End If

                            strHTML.Append("<tr>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Retrib. teorica</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Scatti</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Ore lavorabili</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Retrib. oraria</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Integr. Salariale lorda</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Trattenuta</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Importo netto</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Massimale</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Rettifica</b></td>")
                            strHTML.Append("</tr>")

                            strHTML.Append("<tr>")

                            ' The "0" prefix turns an empty value into 0 before formatting. For
                            ' example, 1234.5 becomes "01234.5", converts back to 1234.5, and "N"
                            ' shows it with two decimals and the current culture's separators. The
                            ' total adds the raw field value, not the formatted text.
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Retr_teorica")), "N") & "</td>")
                            TotRetrTeorica = TotRetrTeorica + .Item("Retr_teorica")

                            ' Scatti is printed unformatted and summed into a Double, then shown
                            ' as a whole number in the totals.
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("N_Scatti") & "</td>")
                            TotScatti = TotScatti + .Item("N_Scatti")

                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Ore_lavorabili")), "N") & "</td>")
                            TotOreLavorabili = TotOreLavorabili + .Item("Ore_lavorabili")


                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Retr_oraria")), "N") & "</td>")
                            TotRetrOraria = TotRetrOraria + .Item("Retr_oraria")


                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Int_Salariale")), "N") & "</td>")
                            TotIntSalariale = TotIntSalariale + .Item("Int_Salariale")

                            ' The pay record holds no withholding or net amount, so those two cells
                            ' stay empty and the ceiling and adjustment fall under their own headings.
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")

                            Select Case .Item("Flag_Mass")
                                Case "S"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "Superiore" & "</td>")
                                Case "I"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "Inferiore" & "</td>")
                                Case "N"
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "Nessuno" & "</td>")
                                Case ""
                                    strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "" & "</td>")
                            End Select

                            ' Sign "0" prints the adjustment as Dare and adds it to TotRettifica;
                            ' sign "1" prints it as Avere and subtracts it. For example,
                            ' ConguaglioIS 50 with sign "1" shows 50 formatted with "N" and the
                            ' word Avere, and lowers the total by 50. Any other sign prints a
                            ' fixed 0,00 and leaves the total unchanged.
                            If .Item("SegnoCngIS").ToString.Trim = "0" Then
                                strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("ConguaglioIS")), "N") & "  Dare" & "</td>")
                                TotRettifica = TotRettifica + .Item("ConguaglioIS")
                            ElseIf .Item("SegnoCngIS").ToString.Trim = "1" Then
                                strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("ConguaglioIS")), "N") & "  Avere" & "</td>")
                                TotRettifica = TotRettifica - .Item("ConguaglioIS")
                            Else
                                strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & "0,00" & "</td>")
                            End If

                            strHTML.Append("</tr>")

                        End If

                    End If

                    ' A row whose event description is null adds no event line. This happens when
                    ' the pay record has no event or its event has no matching TAB_EVENTI row.
                    If Not .IsNull("Des_Evento") Then

                        Dim StrEvento As String
                        StrEvento = RTrim(.Item("Des_Evento")) & Space(50 - Len(RTrim(.Item("Des_Evento"))))


                        ' Only the row that started the current pay record opens the event
                        ' sub-table. Later events of the same record append their lines into it.
                        If Costruisci_Riga Then                      ' risale la prima volta che incontra l'evento e costruisce una riga


                            Costruisci_Rig = True

                            strHTML.Append("<tr>")
                            strHTML.Append("<td colspan='16' style='text-align: left; font-family: Arial; font-size: 12'>")
                            strHTML.Append("<table border='0' style='width: 100%;'>")

                        End If

                        'INTESTAZIONE TABELLA (Eventi)
                        If CurrIDDip <> .Item("Dipendenti.ID_Dipendente") Or CurrentData <> (.Item("Mese_comp") & .Item("Anno_comp")) Then

                            strHTML.Append("<tr>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Evento</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Inizio</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Fine</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Durata</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Retribuzione persa</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>TFR su Retribuzione persa</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Rivalutazione TFR</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>N. settimane</b></td>")
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>Addizionale</b></td>")
                            strHTML.Append("</tr>")

                            ' The journalist is stored after the headings are printed, so the next
                            ' event of the same journalist and month skips them.
                            CurrIDDip = .Item("Dipendenti.ID_Dipendente")        'Memorizza l'attuale giornalista negli eventi

                        End If

                        'Memorizza l'attuale data negli eventi
                        ' Month and year are joined with no separator to form the key compared at
                        ' the start of each row.
                        CurrentData = .Item("Mese_comp") & .Item("Anno_comp")

                        strHTML.Append("<tr>")

                        ' The description is trimmed here. The padded StrEvento built above is not
                        ' the value printed.
                        strHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & RTrim(.Item("Des_Evento")) & "</td>")

                        ' A null start or end date prints an empty cell, so every event line keeps
                        ' the same number of columns.
                        If .IsNull("Data_inizio") Then
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                        Else
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("Data_inizio") & "</td>")
                        End If
                        If .IsNull("Data_fine") Then
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                        Else
                            strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("Data_fine") & "</td>")
                        End If

                        ' Qta is the duration computed in the query and is printed without
                        ' formatting.
                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("Qta") & "</td>")

                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Retr_figurativa")), "N") & "</td>")
                        ' Event amounts feed the report-wide totals from the raw field values, one
                        ' addition per event row.
                        TotPersa = TotPersa + .Item("Retr_figurativa")

                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Quota_TFR")), "N") & "</td>")
                        TotTFRSuRetribuzionePersa = TotTFRSuRetribuzionePersa + .Item("Quota_TFR")

                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Riv_TFR")), "N") & "</td>")
                        TotRivalutazione = TotRivalutazione + .Item("Riv_TFR")

                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & .Item("N_Settimane") & "</td>")
                        TotSettimane = TotSettimane + .Item("N_Settimane")

                        strHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(CDbl("0" & .Item("Addizionale_IS")), "N") & "</td>")
                        TotAddizionaleDirigenti = TotAddizionaleDirigenti + .Item("Addizionale_IS")

                        strHTML.Append("</tr>")

                        'chiude la tabella degli eventi
                        If Costruisci_Rig Then
                            If j + 1 = RecSet.Rows.Count Then
                                strHTML.Append("</table>")
                                strHTML.Append("</td>")
                                strHTML.Append("</tr>")
                            Else
                                ' A null description on the next row means no further events
                                ' follow for this pay record.
                                If RecSet.Rows(j + 1).IsNull("Des_Evento") Then      'Se non ci sono altri eventi
                                    strHTML.Append("</table>")
                                    strHTML.Append("</td>")
                                    strHTML.Append("</tr>")
                                Else
                                    If RecSet.Rows(j + 1).Item("ID_Retribuzione") <> CurrIDRig Then    ' se finiscono gli eventi di una retribuzione
                                        strHTML.Append("</table>")
                                        strHTML.Append("</td>")
                                        strHTML.Append("</tr>")
                                    End If
                                End If
                            End If
                        End If   ' chiude la tabella degli eventi.
                    End If

                    ' chiude la tabella delle retribuzioni
                    If NuovaRigaEventi Then
                        ' The pay table row opened for this block is closed after the last row,
                        ' before a row with no pay record, or before a row that starts a new block
                        ' (another journalist, agreement or month).
                        If j + 1 = RecSet.Rows.Count Then
                            strHTML.Append("</table>")
                            strHTML.Append("</td>")
                            strHTML.Append("</tr>")
                        Else
                            ' The next row is checked for a null pay id before its other fields
                            ' are compared with the current block's values.
                            If RecSet.Rows(j + 1).IsNull("ID_Retribuzione") Then    'Se il giornalista successivo non ha retribuzione
                                strHTML.Append("</table>")
                                strHTML.Append("</td>")
                                strHTML.Append("</tr>")
                            Else
                                ' CurrIDDip and CurrentData hold the values of the last event row,
                                ' and CurrIDAccordo holds the agreement of the current header.
                                ' These are the same values the top of the loop uses to detect a
                                ' new block.
                                If CurrIDDip <> RecSet.Rows(j + 1).Item("Dipendenti.ID_Dipendente") Or CurrIDAccordo <> RecSet.Rows(j + 1).Item("idAccordo") Or CurrentData <> (RecSet.Rows(j + 1).Item("Mese_comp") & RecSet.Rows(j + 1).Item("Anno_comp")) Then    ' Interrompe la tabella se inizia un nuovo blocco
                                    strHTML.Append("</table>")
                                    strHTML.Append("</td>")
                                    strHTML.Append("</tr>")
                                End If
                            End If
                        End If
                    End If
                End With

            Next

            ' STAMPA TOTALI

            strHTML.Append("<tr>")
            ' The totals section comes after the last block, as plain rows of the outer table with
            ' a rule and two blank rows in front.
            strHTML.Append("<td><hr />")
            strHTML.Append("</td>")
            strHTML.Append("</tr>")
            strHTML.Append("<tr><td><br /></td></tr>")
            strHTML.Append("<tr><td><br /></td></tr>")

            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'><b><u>TOTALI</u></b></td></tr>")
            strHTML.Append("<tr><td><br /></td></tr>")

            ' Each label is padded with dots to the same width and printed in Courier New, so the
            ' values line up in one column.
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Retrib. teorica............." & Format(CDbl("0" & TotRetrTeorica), "N") & "</b></td></tr>")
            ' Counts go through CLng and "###,##0", which rounds to a whole number. CLng rounds
            ' halves to the even number, so a total of 2.5 prints as 2 and 3.5 prints as 4.
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Scatti......................" & Format(CLng(TotScatti), "###,##0") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Ore lavorabili.............." & Format(CDbl("0" & TotOreLavorabili), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Retrib. oraria.............." & Format(CDbl("0" & TotRetrOraria), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Integr. Salariale lorda....." & Format(CDbl("0" & TotIntSalariale), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Trattenuta.................." & Format(CDbl("0" & TotApprovazione), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Importo netto..............." & Format(CDbl("0" & TotIntegrazioneSalariale), "N") & "</b></td></tr>")
            ' Rettifica is formatted without the "0" prefix because Dare and Avere adjustments can
            ' leave the total negative.
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Rettifica..................." & Format(TotRettifica, "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Retribuzione persa.........." & Format(CDbl("0" & TotPersa), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "TFR su Retribuzione persa..." & Format(CDbl("0" & TotTFRSuRetribuzionePersa), "N") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Rivalutazione TFR..........." & Format(CDbl("0" & TotRivalutazione), "N") & "</b></td></tr>")
            ' Weeks are summed as a Double and printed as a whole number, rounded in the same way
            ' as Scatti.
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "N. settimane................" & Format(CLng(TotSettimane), "###,##0") & "</b></td></tr>")
            strHTML.Append("<tr><td style='text-align: left; font-family: Courier New; font-size: 12'>" & "<b>" & "Addizionale................." & Format(CDbl("0" & TotAddizionaleDirigenti), "N") & "</b></td></tr>")

            ' This closes the outer report table and the html element opened at the start.
            strHTML.Append("</table></html>")

            ' Assigning DocumentText loads the finished HTML into the preview browser, and Show
            ' makes the control visible.
            WBAnteprima.DocumentText = strHTML.ToString()
            WBAnteprima.Show()

        Catch ex As Exception
            ' Inside the Catch, Err.Number and Err.Description describe the caught exception. The
            ' error is logged against the company and this method's name, the user gets a generic
            ' message, and the exception is not rethrown.
            Call RegistraErrore(rifCodAzienda, Me.Name, "DettaglioIntegrazioniSalariali", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
