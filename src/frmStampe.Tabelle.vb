' Four private routines of the form each turn one reference table into an HTML page and show it in
' the WBAnteprima browser control. All four follow the same path: open an outer full-width table,
' append the heading text from GetIntestazioneStampeINPGI and two blank rows, write a bold title
' cell, and open a bordered inner table with a header row. ManageDB.Query_Select then fills a new
' DataTable, and the loop writes one HTML row per data row before the tables are closed and
' DocumentText is assigned. They share rifCodAzienda for both the query and error logging, and
' TabellaQualifiche also reads rifUltimoMese and rifUltimoAnno to pick the contract. Because
' DocumentText is set only after the whole string is built, an exception leaves the preview
' untouched by that call: the error is logged and a generic message box is shown.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prints every event with one cell per field, marking each field with the legend codes listed
    ''' under the table (Ob, Cs, Fc, F1) plus the benefit type, payment type and end of validity.
    ''' </summary>
    Private Sub TabellaEventi()
        Try
            Dim k As Integer
            Dim dtEventi As DataTable
            Dim sSQL As String
            Dim strBuilder As New StringBuilder
            Dim TextToPrint As String

            ' The outer table is centred and full width; the heading, title and inner table below
            ' are all rows of it, and the string is closed with "</table></html>" only after the
            ' legend.
            strBuilder.Append("<html><title>DASM - Denuncia Aziendale Dipendenti</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            ' The heading text comes from a shared helper, so all four previews open with the same
            ' block above their own title.
            strBuilder.Append(GetIntestazioneStampeINPGI)

            strBuilder.Append("<tr><td><br /></td></tr>")
            strBuilder.Append("<tr><td><br /></td></tr>")

            strBuilder.Append("<tr>")
            ' Title cell for the section. The next "<tr>" starts the row that holds the bordered
            ' inner table with the actual data.
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Tabella Eventi</b>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            strBuilder.Append("<table border='1' style='width: 100%;'>")
            ' Header row with nineteen columns. The loop below writes its cells in this same
            ' order, so a column added here needs a matching cell in the loop at the same
            ' position.
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Data inizio</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Data fine</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Giorni</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Ore</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Ratei 13</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Ratei in. redaz.</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Comp. fine rapp.</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Ind. mancato preavv.</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Preavviso Dal</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Preavviso Al</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Retrib. persa</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Quota TFR</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Rivalutazione TFR</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>N. Settimane</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Tipo prestazione</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Tipo pagamento</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Fine validità</b></td>")
            strBuilder.Append("</tr>")

            dtEventi = New DataTable
            ' All columns are read because the loop uses the code, the description, every chk_
            ' flag, both type letters and Data_scadenza. Rows come out sorted by description, not
            ' by code.
            sSQL = "SELECT * from TAB_EVENTI "
            sSQL &= " order by Des_evento "
            ' The freshly created DataTable is handed to the query helper and read back
            ' afterwards. An empty result makes the loop run zero times, so only the header row
            ' appears.
            Call ManageDB.Query_Select(sSQL, rifCodAzienda, dtEventi)

            For k = 0 To dtEventi.Rows.Count - 1
                strBuilder.Append("<tr>")
                With dtEventi.Rows(k)
                    ' RTrim drops trailing blanks from the stored code before it is printed. The
                    ' same trimmed form is what the DICUI comparisons further down test against.
                    strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_evento")) & "</td>")
                    strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Des_evento") & "</td>")
                    ' Only a flag equal to 1 marks the field. Any other value still emits a cell
                    ' with &nbsp;, so each column stays under its header.
                    If .Item("chk_data_inizio") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_data_fine") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' Days are the one field marked Cs rather than Ob, so the legend reads them as
                    ' computed by the system.
                    If .Item("chk_giorni_evento") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Cs</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_ore_evento") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' For the two accrual columns the marker depends on the event as well as the
                    ' flag: the trimmed code DICUI gets F1, any other flagged event gets Fc, and
                    ' an unflagged one gets a blank cell whatever its code.
                    If .Item("chk_ratei_13") = 1 Then
                        If RTrim(.Item("Cod_evento")) = "DICUI" Then
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>F1</td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Fc</td>")
                        End If
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' Same rule as the column before, so DICUI shows F1 in both accrual columns
                    ' when both flags are 1.
                    If .Item("chk_ratei_ind_red") = 1 Then
                        If RTrim(.Item("Cod_evento")) = "DICUI" Then
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>F1</td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Fc</td>")
                        End If
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' End-of-employment pay is flagged Fc, not Ob, in contrast to most other
                    ' columns.
                    If .Item("chk_comp_fine_rapp") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Fc</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_ind_mancato_pre") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_preavviso_dal") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_preavviso_al") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_retr_figurativa") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_QuotaTFR") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' TFR revaluation is the other column besides end-of-employment pay that
                    ' always prints Fc when flagged, while the TFR share just above prints Ob.
                    If .Item("chk_rivalutazioneTFR") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Fc</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("chk_settimane") = 1 Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Ob</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' Only the letters C and S are translated. Any other value in Tipo_prestazione
                    ' gives a blank cell, so the column stays aligned.
                    If .Item("Tipo_prestazione") = "C" Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>CIGS</td>")
                    ElseIf .Item("Tipo_prestazione") = "S" Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Solidarietà</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    If .Item("Tipo_pagamento") = "D" Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Diretto</td>")
                    ElseIf .Item("Tipo_pagamento") = "I" Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Indiretto</td>")
                    ElseIf .Item("Tipo_pagamento") = "G" Then
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>In deroga</td>")
                    Else
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    ' A cell is written only when Data_scadenza differs from "99991231". The
                    ' stored text is split by position: characters 5–6, a slash, then characters
                    ' 1–4, so an eight-character YYYYMMDD value prints as MM/YYYY and the day is
                    ' dropped.
                    If .Item("Data_scadenza") <> "99991231" Then
                        TextToPrint = ""
                        TextToPrint = .Item("Data_scadenza")
                        ' A value shorter than six characters makes Substring throw. The Catch
                        ' then ends the whole preview, not just this row.
                        TextToPrint = TextToPrint.Substring(4, 2) & "/" & TextToPrint.Substring(0, 4)

                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & TextToPrint & "</td>")
                    End If
                End With
                strBuilder.Append("</tr>")
            Next

            strBuilder.Append("</table>")
            strBuilder.Append("</td>")
            strBuilder.Append("</tr>")

            strBuilder.Append("<tr>")
            ' The legend sits in the outer table below the data grid and spells out the four
            ' marker codes used in the event cells.
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Legenda codici</b>")
            strBuilder.Append("</tr>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Ob = Dato obbligatorio; Cs = Calcolato dal sistema; Fc = Dato facoltativo; F1 = Facoltativo, ma non è ammessa la valorizzazione di entrambi i dati</b>")
            strBuilder.Append("</tr>")

            strBuilder.Append("</table></html>")

            ' Assigning DocumentText replaces whatever page the control showed before; Show makes
            ' the control visible in case it was hidden.
            WBAnteprima.DocumentText = strBuilder.ToString()
            WBAnteprima.Show()

        Catch ex As Exception
            ' Err.Number and Err.Description hold the caught exception, and the literal method
            ' name lets the log tell the four previews apart.
            Call RegistraErrore(rifCodAzienda, Me.Name, "TabellaEventi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the status table with code, description and a fixed note for a handful of codes. The
    ''' note texts are written in the code, not read from the database.
    ''' </summary>
    Private Sub TabellaStatus()
        Try
            Dim k As Integer
            Dim dtStatus As DataTable
            Dim sSQL As String
            Dim strBuilder As New StringBuilder
            strBuilder.Append("<html><title>DASM - Denuncia Aziendale Dipendenti</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            strBuilder.Append(GetIntestazioneStampeINPGI)

            strBuilder.Append("<tr><td><br /></td></tr>")
            strBuilder.Append("<tr><td><br /></td></tr>")

            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Tabella Status</b>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            strBuilder.Append("<table border='1' style='width: 100%;'>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Note</b></td>")
            strBuilder.Append("</tr>")

            dtStatus = New DataTable
            ' Only code and description are read. The note column is built from the code in the
            ' loop.
            sSQL = "SELECT Codice, Descrizione FROM Tab_Status "
            ' These four status codes are left out of the printed list, whatever their
            ' descriptions.
            sSQL &= " where Codice not in ('190', '208', 'CIS', '178') "
            sSQL &= " Order by Descrizione"
            Call ManageDB.Query_Select(sSQL, rifCodAzienda, dtStatus)

            For k = 0 To dtStatus.Rows.Count - 1
                strBuilder.Append("<tr>")
                With dtStatus.Rows(k)
                    ' The trimmed code is printed here and is also the value the Select Case below
                    ' tests, so trailing blanks in the column do not stop a match.
                    strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Codice")) & "</td>")
                    strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Descrizione") & "</td>")
                    ' Only AIS, DPT, DEG, SDG and APT get a Note cell. For any other code no third
                    ' cell is written and the row ends after the description.
                    Select Case RTrim(.Item("Codice"))
                        Case "AIS"
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>Utilizzabile esclusivamente per dichiarare informazioni di I.S. per periodi arretrati</td>")
                        Case "DPT"
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>Utilizzabile esclusivamente per Aziende con cod. contribuzione = 28</td>")
                        ' DEG and SDG carry the same note and list the same contribution codes.
                        Case "DEG"
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>Utilizzabile esclusivamente per Aziende con cod. contribuzione = 2, 9, 18, 26, 27, 35</td>")
                        Case "SDG"
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>Utilizzabile esclusivamente per Aziende con cod. contribuzione = 2, 9, 18, 26, 27, 35</td>")
                        Case "APT"
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>Da indicare nel mese di assenza dal lavoro nei casi di Part time ciclico</td>")
                    End Select
                End With
                strBuilder.Append("</tr>")
            Next

            strBuilder.Append("</table>")
            strBuilder.Append("</td>")
            strBuilder.Append("</tr>")

            strBuilder.Append("</table></html>")

            WBAnteprima.DocumentText = strBuilder.ToString()
            WBAnteprima.Show()
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "TabellaStatus", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the preview of the link between status and events (TAB_STAT2EVEN): for each status,
    ''' ordered by description, the events that may be declared with it.
    ''' </summary>
    Private Sub TabellaStatusEventi()
        ' Same page skeleton as the other previews, with a four-column grid: status code, status
        ' description, event code, event description.
        Try
            Dim k As Integer
            Dim dtLegami As DataTable
            Dim sSQL As String
            ' Holds the trimmed code of the last status printed. It works only because the ORDER
            ' BY keeps all rows of one status next to each other.
            Dim sStatusPrec As String = ""
            Dim strBuilder As New StringBuilder
            strBuilder.Append("<html><title>DASM - Legame Status/Eventi</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            strBuilder.Append(GetIntestazioneStampeINPGI)

            strBuilder.Append("<tr><td><br /></td></tr>")
            strBuilder.Append("<tr><td><br /></td></tr>")

            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Legame Status/Eventi</b>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            strBuilder.Append("<table border='1' style='width: 100%;'>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Status</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Descrizione status</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Evento</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Descrizione evento</b></td>")
            strBuilder.Append("</tr>")

            dtLegami = New DataTable
            ' The link table is the driving table, and both lookups are LEFT JOINs. A link whose
            ' status or event has no matching row is still listed, with an empty description.
            sSQL = "SELECT TAB_STAT2EVEN.Cod_status, Tab_Status.Descrizione, TAB_STAT2EVEN.Cod_evento, TAB_EVENTI.Des_evento "
            sSQL &= " FROM (TAB_STAT2EVEN LEFT JOIN Tab_Status ON TAB_STAT2EVEN.Cod_status = Tab_Status.Codice) "
            sSQL &= " LEFT JOIN TAB_EVENTI ON TAB_STAT2EVEN.Cod_evento = TAB_EVENTI.Cod_evento "
            ' Ordering by description first and by status code second keeps two statuses that
            ' share a description in separate, contiguous groups, so the change test below still
            ' starts a new group for each.
            sSQL &= " Order by Tab_Status.Descrizione, TAB_STAT2EVEN.Cod_status, TAB_EVENTI.Des_evento"
            Call ManageDB.Query_Select(sSQL, rifCodAzienda, dtLegami)

            For k = 0 To dtLegami.Rows.Count - 1
                strBuilder.Append("<tr>")
                With dtLegami.Rows(k)
                    ' The status is written on the first of its rows only, so its events read as a
                    ' group under it.
                    If RTrim(.Item("Cod_status")) <> sStatusPrec Then
                        sStatusPrec = RTrim(.Item("Cod_status"))
                        strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & sStatusPrec & "</b></td>")
                        ' ToString turns a DBNull description from an unmatched LEFT JOIN into
                        ' empty text, so a missing status row prints an empty bold cell instead of
                        ' failing.
                        strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>" & .Item("Descrizione").ToString & "</b></td>")
                    Else
                        ' Following rows of the same status get two blank cells, which keeps the
                        ' event columns aligned under their headers.
                        strBuilder.Append("<td style='font-family: Arial; font-size: 12'>&nbsp;</td><td style='font-family: Arial; font-size: 12'>&nbsp;</td>")
                    End If
                    strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_evento")) & "</td>")
                    ' As with the status description, ToString lets a missing event row print as
                    ' empty text.
                    strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Des_evento").ToString & "</td>")
                End With
                strBuilder.Append("</tr>")
            Next

            strBuilder.Append("</table>")
            strBuilder.Append("</td>")
            strBuilder.Append("</tr>")

            strBuilder.Append("</table></html>")

            WBAnteprima.DocumentText = strBuilder.ToString()
            WBAnteprima.Show()
        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "TabellaStatusEventi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the qualifications of the contract in force for the last reference month and year,
    ''' with service type, employment type, duration and the linked relief description.
    ''' </summary>
    Private Sub TabellaQualifiche()
        Try
            Dim k As Integer
            Dim iCodContratto As Integer
            Dim dtQualificheINPGI As DataTable
            Dim sSQL As String
            Dim strBuilder As New StringBuilder
            Dim TipoContratto As String
            strBuilder.Append("<html><title>DASM - Denuncia Aziendale Dipendenti</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            strBuilder.Append(GetIntestazioneStampeINPGI)

            strBuilder.Append("<tr><td><br /></td></tr>")
            strBuilder.Append("<tr><td><br /></td></tr>")

            strBuilder.Append("<tr>")
            TipoContratto = ""
            iCodContratto = 0
            ' The contract code comes from the last month and year held by the form. It chooses
            ' both the title suffix below and the WHERE filter of the query.
            iCodContratto = getCodContratto(rifUltimoMese, rifUltimoAnno, Nothing)
            ' Codes 1 to 5 each add a contract label to the title. Any other code leaves the
            ' suffix empty, yet the query still filters on that same code.
            Select Case iCodContratto
                Case 1
                    TipoContratto = "valide per il contratto C.C.N.L. FIEG - FNSI"
                Case 2
                    TipoContratto = "valide per il contratto C.C.N.L. AER ANTI CORALLO - FNSI"
                Case 3
                    TipoContratto = "valide per il contratto CCNL COMPARTO PUBBLICO"
                Case 4
                    TipoContratto = "valide per il contratto CCNL NON GIORNALISTICO"
                Case 5
                    TipoContratto = "valide per il contratto CCNL USPI-FNSI"
            End Select
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Tabella Qualifiche " & TipoContratto & "</b>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            strBuilder.Append("<table border='1' style='width: 100%;'>")
            strBuilder.Append("<tr>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Tipo servizio</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Tipo impiego</b></td>")
            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Durata in mesi</b></td>")
            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Agevolazione</b></td>")
            strBuilder.Append("</tr>")

            dtQualificheINPGI = New DataTable
            ' The relief description is aliased as Sgravio. With the LEFT JOIN, a qualification
            ' with no matching relief row is still returned.
            sSQL = "SELECT TAB_QUALIFICA.Cod_Qualifica, TAB_QUALIFICA.Cod_Qualifica_Base, TAB_QUALIFICA.Des_Qualifica, TAB_QUALIFICA.Perc_Part_Time, TAB_QUALIFICA.Durata_Mesi, TAB_QUALIFICA.FL_CT, TAB_SGRAVI.Descrizione as Sgravio "
            sSQL &= " FROM TAB_QUALIFICA LEFT JOIN TAB_SGRAVI ON TAB_QUALIFICA.Cod_sgravio = TAB_SGRAVI.Codice "
            ' The integer contract code is appended directly to the SQL text.
            sSQL &= " WHERE TAB_QUALIFICA.Cod_Contratto = " & iCodContratto
            ' Sorting on the base code first keeps every qualification next to the others that
            ' share its base, ordered by its own code within that group.
            sSQL &= " ORDER BY TAB_QUALIFICA.Cod_Qualifica_Base, TAB_QUALIFICA.Cod_Qualifica"

            Call ManageDB.Query_Select(sSQL, rifCodAzienda, dtQualificheINPGI)

            For k = 0 To dtQualificheINPGI.Rows.Count - 1
                strBuilder.Append("<tr>")
                With dtQualificheINPGI.Rows(k)
                    ' Rows whose FL_CT is blank, or null (which ToString turns into empty text),
                    ' write no cells at all. The loop still appends an empty <tr></tr> for them.
                    If .Item("FL_CT").ToString.Trim <> "" Then
                        ' A qualification whose code equals its base code is printed in bold, so
                        ' the base entry stands out within its group.
                        If .Item("Cod_Qualifica") = .Item("Cod_Qualifica_Base") Then
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & RTrim(.Item("Cod_Qualifica")) & "</b></td>")
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>" & .Item("Des_Qualifica") & "</b></td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_Qualifica")) & "</td>")
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Des_Qualifica") & "</td>")
                        End If
                        ' Only a part-time percentage of exactly 99 prints Part time; every other
                        ' value prints Full time.
                        If .Item("Perc_Part_Time") = 99 Then
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Part time</td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Full time</td>")
                        End If
                        ' FL_CT equal to 1 reads as fixed-term. Any other non-blank value reads as
                        ' open-ended.
                        If .Item("FL_CT") = 1 Then
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Tempo determinato</td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>Tempo indeterminato</td>")
                        End If
                        ' A duration of 0 leaves the cell empty instead of printing a zero. Any
                        ' other value is printed as stored.
                        If .Item("Durata_Mesi") = 0 Then
                            strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'></td>")
                        Else
                            strBuilder.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Durata_Mesi") & "</td>")
                        End If
                        ' Last column, the relief description taken from the join.
                        strBuilder.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Sgravio") & "</td>")
                    End If
                End With
                strBuilder.Append("</tr>")
            Next

            strBuilder.Append("</table>")
            strBuilder.Append("</td>")
            strBuilder.Append("</tr>")

            strBuilder.Append("</table></html>")

            ' As in the other previews, the page is shown only once the full string is built, so a
            ' failure part-way leaves the control's previous content in place.
            WBAnteprima.DocumentText = strBuilder.ToString()
            WBAnteprima.Show()

        Catch ex As Exception
            ' The logged method name identifies this preview in the error record.
            Call RegistraErrore(rifCodAzienda, Me.Name, "TabellaQualifiche", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
