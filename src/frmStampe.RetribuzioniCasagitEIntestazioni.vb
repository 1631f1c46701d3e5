' Builds HTML print previews for the form and shows them in the WBAnteprima browser control.
' DettaglioRetribuzioniCasagit runs one query for the current period's pay records flagged for the
' Casagit declaration. It walks the sorted rows once and nests tables three levels deep: one per
' employee, then one per pay record, then one per event. It opens and closes each table by
' comparing the current row with the previous ids and with the next row. The header functions
' return bare table rows for a caller to place inside its own table. All of them read form-level
' state set elsewhere: rifCodAzienda, rifRagSocAzienda, rifIDPeriodo and sPeriodo.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' sPeriodoStampa is only printed as the subtitle. The rows are filtered by the form's
    ''' rifIDPeriodo and sPeriodo. On success the whole preview is replaced.
    ''' </summary>
    Private Sub DettaglioRetribuzioniCasagit(ByVal sPeriodoStampa As String)
        Try

            Dim i As Integer
            ' This holds the id of the last employee written.
            Dim lIdDip As Long
            ' Id of the last pay record written. Rows that repeat this id only carry another event
            ' of the same pay record.
            Dim lIdRet As Long
            Dim RstRet As DataTable
            Dim sStringaSql As String
            ' True only on the row that starts a new employee, so that employee's first pay record
            ' knows it must open the nested pay table.
            Dim bIntestazione As Boolean
            ' True only on the row that starts a new pay record. It tells the event section to
            ' open a fresh event table.
            Dim bPiediPag As Boolean
            ' Set while an event table is open for the current pay record, so it gets closed once
            ' the next row leaves that pay record.
            Dim bBreakEven As Boolean = False
            ' Set once an employee's pay table is open, so it gets closed when the next row leaves
            ' that employee.
            Dim bBreakRetr As Boolean = False
            Dim sDescrRetribuzione As String
            Dim sNomeCompleto As String
            Dim sDescrEvento As String
            Dim sb As New StringBuilder


            'HTML CODE
            sb.Append("<html><title>DASM - Denuncia Aziendale Casagit</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            ' The Casagit header is made of table rows, so it must come after the opening outer
            ' table tag appended just above.
            sb.Append(GetIntestazioneStampeCASAGIT())
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr><td><br /></td></tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Retribuzioni</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td><hr />")
            sb.Append("</td>")
            sb.Append("</tr>")

            RstRet = New DataTable

            ' Jet/Access SQL (DISTINCTROW, -1 as true). Events are left-joined on the pay record,
            ' so a pay record with n events yields n rows and one without events yields one row
            ' with null event columns. id_Dipendente is selected from two tables, so the loop
            ' reads it by the qualified name Dipendenti.ID_Dipendente.
            sStringaSql = "SELECT DISTINCTROW STORICO_DIP.Attivo, RETRIBUZIONI.Anno_paga, RETRIBUZIONI.Mese_paga, "
            sStringaSql = sStringaSql & " RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Retribuzione, RETRIBUZIONI.PERC_PT, RETRIBUZIONI.PERC_SOLID, "
            sStringaSql = sStringaSql & " RETRIBUZIONI.COD_Status, Retribuzioni.Anno_Paga, Retribuzioni.Mese_Paga, Retribuzioni.Anno_Comp, Retribuzioni.Mese_Comp, "
            sStringaSql = sStringaSql & " RETRIBUZIONI.COCON, RETRIBUZIONI.COEDI, RETRIBUZIONI.COCNG, RETRIBUZIONI.COQSE, RETRIBUZIONI.flRettP, "
            sStringaSql = sStringaSql & " RETRIBUZIONI.id_Retribuzione, RETRIBUZIONI.Giorni_lavoro, EVENTI.Data_inizio, EVENTI.Id_Evento,"
            sStringaSql = sStringaSql & " Giorni_evento, Ratei_13, Ratei_ind_red, Comp_fine_rapp, Ind_mancato_pre, Retr_figurativa, "
            sStringaSql = sStringaSql & " EVENTI.Data_fine, DIPENDENTI.id_Dipendente, TAB_QUALIFICA.Des_Qualifica, TAB_EVENTI.Des_evento, "
            sStringaSql = sStringaSql & " STORICO_DIP.id_Dipendente, DIPENDENTI.Cod_Fiscale, DIPENDENTI.Cognome, DIPENDENTI.Nome, STORICO_DIP.ID_Periodo "
            sStringaSql = sStringaSql & " FROM (DIPENDENTI INNER JOIN (TAB_QUALIFICA RIGHT JOIN (STORICO_DIP LEFT JOIN RETRIBUZIONI ON "
            sStringaSql = sStringaSql & " (STORICO_DIP.ID_Periodo = RETRIBUZIONI.ID_Periodo) AND "
            sStringaSql = sStringaSql & " (STORICO_DIP.id_Dipendente = RETRIBUZIONI.id_Dipendente)) ON "
            sStringaSql = sStringaSql & " TAB_QUALIFICA.Cod_Qualifica = RETRIBUZIONI.Cod_qualifica) ON "
            sStringaSql = sStringaSql & " DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente) LEFT JOIN "
            sStringaSql = sStringaSql & " (TAB_EVENTI RIGHT JOIN EVENTI ON TAB_EVENTI.Cod_evento = EVENTI.Codice_evento) "
            sStringaSql = sStringaSql & " ON RETRIBUZIONI.id_Retribuzione = EVENTI.id_Retribuzione "
            sStringaSql = sStringaSql & " WHERE STORICO_DIP.flDipendente = -1 AND RETRIBUZIONI.ID_RETRIBUZIONE IS NOT NULL "
            sStringaSql = sStringaSql & " AND RETRIBUZIONI.flDenCasagit=-1 "

            ' rifIDPeriodo is concatenated directly, so it must be numeric.
            sStringaSql = sStringaSql & " And STORICO_DIP.ID_Periodo = " & rifIDPeriodo

            ' Any casing of "TOTALI" keeps every month of the period. Otherwise sPeriodo must be
            ' "month/year": "3/2021" adds Mese_Comp=3 AND Anno_Comp=2021, and a non-numeric part
            ' makes CInt throw into the Catch.
            If UCase(sPeriodo) <> "TOTALI" Then
                sStringaSql = sStringaSql & " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/")(0))
                sStringaSql = sStringaSql & " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/")(1))
            End If

            ' The sort keeps each employee's rows contiguous, which the break on lIdDip and the
            ' look-ahead closings below depend on.
            sStringaSql = sStringaSql & " ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.id_Dipendente, RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Riga_Retribuzione;"

            ' Fills RstRet from the database of the current company.
            Call ManageDB.Query_Select(sStringaSql, rifCodAzienda, RstRet)

            ' Zero means nothing has been written yet, so the first row emits no closing tags.
            lIdDip = 0
            lIdRet = 0
            For i = 0 To RstRet.Rows.Count - 1

                'primo ciclo dei dipendenti
                bIntestazione = False

                ' Employee break: clearing the flags makes the first pay record of this employee
                ' open a new pay table.
                If lIdDip <> RstRet.Rows(i).Item("Dipendenti.ID_Dipendente") Then
                    bBreakRetr = False
                    bBreakEven = False
                    bIntestazione = True
                    ' Closes the previous employee's table and its cell, then adds a horizontal
                    ' rule row as a separator.
                    If lIdDip <> 0 Then
                        'chiusura tabella retribuzioni
                        sb.Append("</table>")
                        'chiusura row
                        sb.Append("</td>")
                        sb.Append("</tr>")
                        'row con spessore della caption per pagine successive
                        sb.Append("<tr>")
                        sb.Append("<td><hr />")
                        sb.Append("</td>")
                        sb.Append("</tr>")
                    End If
                    lIdDip = RstRet.Rows(i).Item("Dipendenti.ID_Dipendente")

                    'cognome + " " + Nome
                    sNomeCompleto = RTrim(RstRet.Rows(i).Item("Cognome")) & " " & RTrim(RstRet.Rows(i).Item("Nome"))

                    ' Opens the employee's nested table, with the name at 40% width and the fiscal
                    ' code beside it. It stays open until the next employee break closes it.
                    sb.Append("<tr>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
                    sb.Append("<table border='0' style='width: 100%;'>")
                    sb.Append("<tr>")
                    sb.Append("<td style='text-align: left; width:40%; font-family: Arial; font-size: 12'><b>" & sNomeCompleto & "</b></td>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 11'>" & RstRet.Rows(i).Item("Cod_Fiscale") & "</td>")
                    sb.Append("</tr>")

                End If

                'PROCESSO RETRIBUZIONI
                sDescrRetribuzione = ""

                bPiediPag = False

                ' The WHERE clause already excludes null ids. The check still keeps the pay
                ' section from running on a row without a pay record.
                If Not (RstRet.Rows(i).IsNull("ID_Retribuzione")) Then

                    ' Only the first row of each pay record prints its header and values. The
                    ' following rows of the same id add events only.
                    If lIdRet <> RstRet.Rows(i).Item("ID_Retribuzione") Then

                        bPiediPag = True

                        bBreakEven = False
                        lIdRet = RstRet.Rows(i).Item("ID_Retribuzione")

                        ' Only an employee's first pay record opens the pay table. Later pay
                        ' records append their rows to the same table.
                        If bIntestazione = True Then

                            bBreakRetr = True

                            sb.Append("<tr>")
                            sb.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>")
                            sb.Append("<table border='0' style='width: 100%;'>")

                        End If

                        'intestazioni retribuzione
                        sb.Append("<tr>")
                        ' The column header is repeated before every pay record, not once per
                        ' employee.
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Qualifica</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Part Time</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Riduz. orario</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Status</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Mensilità</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Competenza</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Giorni</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Imponibile</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Contrattuale</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Editoriale</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Coniuge</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contr. Quote di servizio</b></td>")
                        sb.Append("</tr>")

                        'valori retribuzione
                        sb.Append("<tr>")
                        ' Pads the trimmed description to 30 characters with Space. A description
                        ' longer than 30 gives Space a negative count, which throws and ends in
                        ' the Catch.
                        sb.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & RTrim(RstRet.Rows(i).Item("Des_Qualifica")) & Space(30 - Len(RTrim(RstRet.Rows(i).Item("Des_Qualifica")))) & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RstRet.Rows(i).Item("Perc_pt") & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RstRet.Rows(i).Item("Perc_solid") & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RTrim(RstRet.Rows(i).Item("Cod_Status")) & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" & RstRet.Rows(i).Item("Mese_Paga") & "/" & RstRet.Rows(i).Item("Anno_Paga") & "</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RstRet.Rows(i).Item("Mese_Comp") & "/" & RstRet.Rows(i).Item("Anno_Comp") & "</td>")
                        ' A non-zero flRettP prints "-" before the figure, and zero prints a
                        ' space. For example, flRettP=-1 with Giorni_lavoro 26 shows "-26". The
                        ' same rule applies to every amount of the pay record and of its events.
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & RstRet.Rows(i).Item("Giorni_lavoro") & "</td>")
                        ' Prefixing "0" lets an empty value parse as zero. "N" formats with
                        ' grouping and two decimals in the current culture: 1234.5 becomes
                        ' "01234.5", then 1234.5, then "1,234.50".
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Retribuzione")), "N") & "</b></td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("COCON")), "N") & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("COEDI")), "N") & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("COCNG")), "N") & "</td>")
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("COQSE")), "N") & "</td>")
                        sb.Append("</tr>")

                    End If
                End If

                'PROCESSO EVENTI
                If Not (RstRet.Rows(i).IsNull("Des_Evento")) Then
                    'portiamo la des.evento a 50 caratteri
                    sDescrEvento = RTrim(RstRet.Rows(i).Item("Des_Evento")) & Space(50 - Len(RTrim(RstRet.Rows(i).Item("Des_Evento"))))


                    ' The event table is opened only on the row that started the pay record.
                    ' Further event rows of the same pay record append to it.
                    If bPiediPag = True Then
                        bBreakEven = True

                        sb.Append("<tr>")
                        sb.Append("<td colspan='12' style='text-align: left; font-family: Arial; font-size: 12'>")
                        sb.Append("<table border='0' style='width: 100%;'>")
                    End If

                    'intestazioni evento
                    sb.Append("<tr>")
                    ' Like the pay header, this header is repeated before each event row.
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Evento</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Inizio</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Fine</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Giorni</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ratei 13°</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ratei ind. redaz.</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Altre Comp. Fine rapp.</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Ind. mancato preav.</b></td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Retrib. persa</b></td>")
                    sb.Append("</tr>")

                    'valori evento
                    sb.Append("<tr>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & RTrim(RstRet.Rows(i).Item("Des_Evento")) & "</td>")
                    ' Null dates give an empty cell. Other dates use the default conversion of the
                    ' stored value to text.
                    If RstRet.Rows(i).IsNull("Data_inizio") Then
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                    Else
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RstRet.Rows(i).Item("Data_inizio") & "</td>")
                    End If
                    If RstRet.Rows(i).IsNull("Data_fine") Then
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                    Else
                        sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RstRet.Rows(i).Item("Data_fine") & "</td>")
                    End If
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & RstRet.Rows(i).Item("Giorni_evento") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Ratei_13")), "N") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Ratei_ind_red")), "N") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Comp_fine_rapp")), "N") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Ind_mancato_pre")), "N") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & IIf(RstRet.Rows(i).Item("flRettP") = 0, " ", "-") & Format(CDbl("0" & RstRet.Rows(i).Item("Retr_figurativa")), "N") & "</td>")
                    sb.Append("</tr>")

                    ' Looks ahead to decide whether to close the event table: on the last row,
                    ' when the next row has no event, or when it belongs to another pay record.
                    ' For example, with pay record 7 holding events A and B followed by record 8,
                    ' row A opens the table and row B closes it.
                    If bBreakEven = True Then
                        If i + 1 = RstRet.Rows.Count Then
                            'chiusura tabella Evento
                            sb.Append("</table>")
                            'chiusura row
                            sb.Append("</td>")
                            sb.Append("</tr>")
                        Else
                            If RstRet.Rows(i + 1).IsNull("Des_Evento") Then
                                'chiusura tabella Evento
                                sb.Append("</table>")
                                'chiusura row
                                sb.Append("</td>")
                                sb.Append("</tr>")
                            ElseIf RstRet.Rows(i + 1).Item("ID_Retribuzione") <> lIdRet Then
                                'chiusura tabella Evento
                                sb.Append("</table>")
                                'chiusura row
                                sb.Append("</td>")
                                sb.Append("</tr>")
                            End If
                        End If
                    End If

                End If

                ' Closes the pay table on the last row, before a row without a pay record, or
                ' before another employee. This runs after the event closing, so inner tables end
                ' before outer ones.
                If bBreakRetr = True Then
                    If i + 1 = RstRet.Rows.Count Then
                        'chiusura tabella Retribuzioni
                        sb.Append("</table>")
                        'chiusura row
                        sb.Append("</td>")
                        sb.Append("</tr>")
                    Else
                        If RstRet.Rows(i + 1).IsNull("ID_Retribuzione") Then
                            'chiusura tabella Retribuzioni
                            sb.Append("</table>")
                            'chiusura row
                            sb.Append("</td>")
                            sb.Append("</tr>")
                        ElseIf RstRet.Rows(i + 1).Item("Dipendenti.ID_Dipendente") <> lIdDip Then
                            'chiusura tabella Retribuzioni
                            sb.Append("</table>")
                            'chiusura row
                            sb.Append("</td>")
                            sb.Append("</tr>")
                        End If
                    End If
                End If

            Next

            ' Ends the outer table and the document.
            sb.Append("</table></html>")

            ' Assigning DocumentText loads the HTML into the browser control. Show then makes the
            ' control visible.
            WBAnteprima.DocumentText = sb.ToString()

            WBAnteprima.Show()

        Catch ex As Exception
            ' Any exception raised while building is logged here, whether from the database, CInt
            ' on sPeriodo or Space. The log records the company code, form name and method name,
            ' then a generic message is shown and the preview is left as it was.
            Call RegistraErrore(rifCodAzienda, Me.Name, "DettaglioRetribuzioniCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the INPGI letterhead as three rows with no table tag, so the caller must place them
    ''' inside an open table. The doubled apostrophes render as two single quotes around the name.
    ''' </summary>
    Private Function GetIntestazioneStampeINPGI() As String

        Dim sb As New StringBuilder

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 18'><b>INPGI</b>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; text-decoration: overline; font-family: Book Antiqua; font-size: 14'>ISTITUTO NAZIONALE DI PREVIDENZA DEI GIORNALISTI ITALIANI")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 14'><i>''Giovanni Amendola''</i>")
        sb.Append("</td>")
        sb.Append("</tr>")

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Same row structure as the INPGI header, with Casagit's name and motto.
    ''' DettaglioRetribuzioniCasagit inserts it right after opening its outer table.
    ''' </summary>
    Private Function GetIntestazioneStampeCASAGIT() As String

        Dim sb As New StringBuilder

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 18'><b>CASAGIT</b>")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; text-decoration: overline; font-family: Book Antiqua; font-size: 14'>Cassa Autonoma di Assistenza Integrativa dei Giornalisti Italiani")
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("<tr>")
        sb.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 14'><i>''Angiolo Berti''</i>")
        sb.Append("</td>")
        sb.Append("</tr>")

        Return sb.ToString()

    End Function


    ''' <summary>
    ''' Returns the company name, address and postcode with town as three rows, each spanning two
    ''' columns of the caller's table. Only the first row of AZIENDA is read. With no row, Rows(0)
    ''' throws, and because there is no handler here the exception reaches the caller.
    ''' </summary>
    Private Function GetIntestazioneAzienda() As String
        Dim rstIntestazione As DataTable
        Dim sSQL As String
        Dim sb As New StringBuilder

        rstIntestazione = New DataTable
        'intestazione
        sSQL = "SELECT Ragione_sociale1, Indirizzo, Cap, Localita FROM AZIENDA "
        Call ManageDB.Query_Select(sSQL, rifCodAzienda, rstIntestazione)


        sb.Append("<tr>")
        sb.Append("<td colspan='2' style='text-align: left; font-family: Book Antiqua; font-size: 16'>" & rstIntestazione.Rows(0).Item("Ragione_Sociale1"))
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td colspan='2' style='text-align: left; font-family: Book Antiqua; font-size: 16'>" & rstIntestazione.Rows(0).Item("Indirizzo"))
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td colspan='2' style='text-align: left; font-family: Book Antiqua; font-size: 16'>" & rstIntestazione.Rows(0).Item("Cap") & " " & rstIntestazione.Rows(0).Item("Localita"))
        sb.Append("</td>")
        sb.Append("</tr>")


        Return sb.ToString

    End Function


End Class
