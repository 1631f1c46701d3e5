' Builds four HTML print previews: an F24 payments summary, an additional-contribution adjustment
' list with a grand total, and two lists of employee pay lines whose main figures differ from
' their _Rai counterparts. Each routine follows the same path. It assembles markup in a
' StringBuilder, adds the shared header from GetIntestazioneStampeINPGI, the company name and code
' from Main, and a period caption, then runs one query through Query_Select into a fresh DataTable
' and appends one HTML row per record. The finished string is assigned to WBAnteprima.DocumentText
' and the control is shown. The queries read shared state from Main (company code, period id) and
' the form-level sPeriodo text; the first two routines also leave their SQL in Main.sSQL. An
' exception is logged with RegistraErrore and reported with a generic message box.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Renders the F24 payment rows as a six-column bordered table followed by a fixed footnote;
    ''' sPeriodoStampa is printed verbatim, in italics, under the company name.
    ''' </summary>
    Private Sub RiepilogoF24(ByVal sPeriodoStampa As String)
        Try
            Dim i As Integer
            Dim myDta As DataTable

            Dim sb As New StringBuilder
            ' The outer table is a single centred column; every section below is one row of it,
            ' and it is closed only at the very end together with the html element, so the opening
            ' and closing appends must stay balanced.
            sb.Append("<html><title>SYNEZA - Riepilogo pagamenti F24</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'intestazione
            sb.Append(GetIntestazioneStampeINPGI())

            ' Empty row used as vertical spacing between sections.
            sb.Append("<tr><td><br /></td></tr>")

            'Nome azienda
            sb.Append("<tr>")
            ' Company name in bold followed by its code in square brackets, both read from Main at
            ' the moment the report is rendered.
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Riepilogo pagamenti F24 Accise</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            ' The detail table is nested inside one cell of the outer table, which is why, after
            ' the rows, it is closed before that cell and its outer row.
            sb.Append("<table border='1' style='width: 100%;'>")

            'intestazioni
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Ente</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice tributo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice Identificativo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Periodo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Importi a debito</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            sb.Append("</tr>")

            ' A new table is created per report; Query_Select receives the SQL, the company code
            ' and this table, and the loop below reads whatever rows it leaves in it.
            myDta = New DataTable

            'recupero tutti i dati
            Main.sSQL = "SELECT * FROM F24 "
            ' The month/year filter is skipped when the period text is TOTALI in any letter case,
            ' so every F24 row is listed. Otherwise the text is expected as mm/yyyy: Left takes
            ' the first two characters as the month and Right the last four as the year, both
            ' inserted unquoted as numbers.
            If UCase(sPeriodo) <> "TOTALI" Then
                Main.sSQL = Main.sSQL & " where Mese = " & Strings.Left(sPeriodo, 2)
                Main.sSQL = Main.sSQL & " AND Anno = " & Strings.Right(sPeriodo, 4)
            End If

            Query_Select(Main.sSQL, Main.rifCodAzienda, myDta)

            ' One HTML row per record, in the order the query returns them, since no ORDER BY is
            ' given.
            For i = 0 To myDta.Rows.Count - 1
                sb.Append("<tr>")

                With myDta.Rows(i)
                    ' The Ente column always shows the literal P; it is not read from the record.
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & "P" & "</td>")
                    ' RTrim drops trailing blanks from fixed-width text columns so codes print
                    ' tightly in their cells.
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_Trib")) & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_ID")) & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Mese") & " / " & .Item("Anno") & "</td>")
                    ' Format with "N" prints group separators and two decimals in the current
                    ' culture; for example 1234.5 becomes 1.234,50 under an Italian culture.
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Importo"), "N") & "</td>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & .Item("Descrizione") & "</td>")
                End With

                sb.Append("</tr>")

            Next

            ' Closes the nested table, then the outer cell and row that host it.
            sb.Append("</table>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            Dim strComunicazioneInps As String = ""
            ' Fixed footnote, printed as one left-aligned row after the table whatever the number
            ' of records found.
            strComunicazioneInps = "I codici di cui sopra sono riferiti al mod. F24 Accise." & " " & _
                "Per i pagamenti con F24 EP (Enti Pubblici) consultare circolare" & " " & _
                "INPGI n. 5 del 9 luglio 2012"

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & strComunicazioneInps)
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("</table></html>")

            ' The page is loaded in one assignment, so nothing appears until the whole string is
            ' built.
            WBAnteprima.DocumentText = sb.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            ' Err.Number and Err.Description reflect the exception caught here; the routine name
            ' is passed explicitly as the source recorded in the log.
            RegistraErrore(Main.rifCodAzienda, Me.Name, "RiepilogoF24", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Renders one row per journalist from the adjustment table for the current period and sums the
    ''' Conguaglio column into a total printed below the table.
    ''' </summary>
    Private Sub ConguaglioContributoAggiuntivo(ByVal sPeriodoStampa As String)
        Try

            Dim i As Integer
            Dim myDta As DataTable
            Dim dConguaglio As Double

            Dim sb As New StringBuilder
            sb.Append("<html><title>SYNEZA - Conguaglio Contributo Aggiuntivo</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'intestazione
            sb.Append(GetIntestazioneStampeINPGI())

            sb.Append("<tr><td><br /></td></tr>")

            'Nome azienda
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Conguaglio Contributo Aggiuntivo</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            sb.Append("<table border='1' style='width: 100%;'>")

            'intestazioni
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Giornalista</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Codice Fiscale</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Mesi Retribuiti</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Totale Imponibile</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Totale Contributo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Imponibile 1%</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Conguaglio</b></td>")

            sb.Append("</tr>")

            ' New table per report, filled by Query_Select with the joined rows for the current
            ' period.
            myDta = New DataTable

            'recupero tutti i dati
            Main.sSQL = "SELECT ConguaglioContrAgg.*, Cognome + ' ' + Nome as Giornalista, Cod_Fiscale "
            Main.sSQL = Main.sSQL + " FROM ConguaglioContrAgg, DIPENDENTI "
            Main.sSQL = Main.sSQL + " WHERE ConguaglioContrAgg.id_dipendente=DIPENDENTI.id_dipendente "
            Main.sSQL = Main.sSQL + " and id_periodo = " & Main.rifIDPeriodo
            Main.sSQL = Main.sSQL + " order by Cognome, Nome"

            Query_Select(Main.sSQL, Main.rifCodAzienda, myDta)

            ' Running total of the Conguaglio column, reset at each render.
            dConguaglio = 0

            For i = 0 To myDta.Rows.Count - 1
                sb.Append("<tr>")

                With myDta.Rows(i)
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Giornalista")) & "</td>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_Fiscale")) & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("MesiRetribuiti")) & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("TotaleImponibile"), "N") & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("TotaleContributo"), "N") & "</td>")
                    ' The column name includes a percent sign and is looked up by exactly that
                    ' name in the returned row.
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile1%"), "N") & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & Format(.Item("Conguaglio"), "N") & "</b></td>")
                    ' Each row's Conguaglio is added through a late-bound value; for example rows
                    ' of 120.00, -45.50 and 10.25 give 84.75. A null value here cannot be added,
                    ' so the report would end in the Catch.
                    dConguaglio = dConguaglio + .Item("Conguaglio")
                End With

                sb.Append("</tr>")

            Next

            sb.Append("</table>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            ' The total is printed with the same N format as the row values and right-aligned
            ' under the table.
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>TOTALE CONGUAGLIO: &nbsp;&nbsp;" & Format(dConguaglio, "N") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("</table></html>")

            WBAnteprima.DocumentText = sb.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            RegistraErrore(Main.rifCodAzienda, Me.Name, "ConguaglioContributoAggiuntivo", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the current period's pay lines with flDenInpgi = -1 whose Retribuzione differs from
    ''' Retribuzione_Rai; the caption shows the form-level sPeriodo after a fixed prefix.
    ''' </summary>
    Private Sub DifferenzeRetribuzioni()
        Try

            Dim i As Integer
            Dim myDta As DataTable
            ' The SQL is built in a local variable rather than Main.sSQL, so the shared string is
            ' not changed by this report.
            Dim sSQL As String

            Dim sb As New StringBuilder
            sb.Append("<html><title>SYNEZA - Differenze Retribuzioni</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'intestazione
            sb.Append(GetIntestazioneStampeINPGI())

            sb.Append("<tr><td><br /></td></tr>")

            'Nome azienda
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & "periodo di denuncia: " & sPeriodo & "</i>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Differenze tra Retribuzioni</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            sb.Append("<table border='1' style='width: 100%;'>")

            'intestazioni
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Nominativo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Periodo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Giorni</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Qualifica</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Retribuzione INPGI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Retribuzione RAI</b></td>")
            sb.Append("</tr>")

            myDta = New DataTable

            'recupero tutti i dati
            sSQL = "SELECT Cognome + ' ' + Nome as Nominativo, Mese_Comp, Anno_Comp, Giorni_Lavoro, Retribuzione, Retribuzione_Rai, TAB_QUALIFICA.Des_Qualifica "
            sSQL = sSQL + " FROM DIPENDENTI, RETRIBUZIONI, TAB_QUALIFICA "
            sSQL = sSQL + " WHERE DIPENDENTI.ID_Dipendente=RETRIBUZIONI.ID_Dipendente "
            sSQL = sSQL + " AND TAB_QUALIFICA.Cod_Qualifica=RETRIBUZIONI.Cod_qualifica "
            sSQL = sSQL + " AND RETRIBUZIONI.ID_Periodo=" & Main.rifIDPeriodo
            sSQL = sSQL + " AND RETRIBUZIONI.flDenInpgi = -1 "
            ' When the period is not TOTALI, sPeriodo is split on the slash and both parts
            ' converted with CInt, so a text such as 5/ followed by a year gives integer month 5
            ' and the year; a leading zero like 05 also becomes 5. Text without a slash has no
            ' index 1 and the exception goes to the Catch.
            If UCase(sPeriodo) <> "TOTALI" Then
                sSQL = sSQL + " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/"c)(0))
                sSQL = sSQL + " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/"c)(1))
            End If
            ' Keeps only lines whose two pay figures differ; under SQL comparison rules a null on
            ' either side does not satisfy <> and the line is left out.
            sSQL = sSQL + " AND Retribuzione <> Retribuzione_Rai "
            ' Sorting by the same expression used for Nominativo keeps all lines of one person
            ' together.
            sSQL = sSQL + " ORDER BY Cognome + ' ' + Nome "

            ' Uses the local SQL string with the same company code and fill pattern as the other
            ' reports.
            Query_Select(sSQL, Main.rifCodAzienda, myDta)

            For i = 0 To myDta.Rows.Count - 1
                sb.Append("<tr>")

                With myDta.Rows(i)
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    ' The period is printed as month/year from the competence columns, without
                    ' zero padding.
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Mese_Comp") & "/" & .Item("Anno_Comp") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Giorni_Lavoro")) & "</td>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Des_Qualifica")) & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione"), "N") & "</td>")
                    If Not .IsNull("Retribuzione_Rai") Then sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione_Rai"), "N") & "</td>")
                End With

                sb.Append("</tr>")

            Next

            sb.Append("</table>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("</table></html>")

            WBAnteprima.DocumentText = sb.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            RegistraErrore(Main.rifCodAzienda, Me.Name, "DifferenzeRetribuzioni", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lists pay lines where Sgravio190 differs from Sgravio190_Rai, shown beside pay, part-time
    ''' percentage, contribution figures and the Sgravio190_dal date from STORICO_DIP; period
    ''' handling is the same as in DifferenzeRetribuzioni.
    ''' </summary>
    Private Sub DifferenzeSgraviL190()
        Try

            Dim i As Integer
            Dim myDta As DataTable
            Dim sSQL As String

            Dim sb As New StringBuilder
            sb.Append("<html><title>SYNEZA - Differenze Infortuni</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'intestazione
            sb.Append(GetIntestazioneStampeINPGI())

            sb.Append("<tr><td><br /></td></tr>")

            'Nome azienda
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            sb.Append("</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & "periodo di denuncia: " & sPeriodo & "</i>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Differenze Sgravi L. 190</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            sb.Append("<table border='1' style='width: 100%;'>")

            'intestazioni
            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Nominativo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Periodo</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Giorni</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Qualifica</b></td>")
            ' Twelve header columns; each data row appends its cells in this same order.
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Perc. PT</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Retribuzione INPGI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Retribuzione RAI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Sgravio INPGI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Sgravio RAI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Contributi INPGI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Contributi RAI</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Assunzione</b></td>")
            sb.Append("</tr>")

            ' New table per report, filled by Query_Select from the joined query below.
            myDta = New DataTable

            'recupero tutti i dati
            sSQL = "SELECT Cognome +' '+ Nome AS Nominativo, RETRIBUZIONI.Mese_Comp, RETRIBUZIONI.Anno_Comp, RETRIBUZIONI.Giorni_Lavoro, "
            sSQL = sSQL + " RETRIBUZIONI.Retribuzione, RETRIBUZIONI.Retribuzione_Rai, RETRIBUZIONI.Perc_PT, TAB_QUALIFICA.Des_Qualifica, RETRIBUZIONI.Sgravio190, RETRIBUZIONI.Sgravio190_Rai, "
            sSQL = sSQL + " RETRIBUZIONI.Contributo190, RETRIBUZIONI.Contributo190_Rai, STORICO_DIP.Sgravio190_dal "
            sSQL = sSQL & " FROM TAB_QUALIFICA, RETRIBUZIONI INNER JOIN (DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente) ON "
            sSQL = sSQL & " (RETRIBUZIONI.ID_Periodo = STORICO_DIP.ID_Periodo) AND (RETRIBUZIONI.id_Dipendente = STORICO_DIP.id_Dipendente) "
            sSQL = sSQL & " WHERE "
            sSQL = sSQL & " DIPENDENTI.ID_Dipendente = RETRIBUZIONI.ID_Dipendente "
            sSQL = sSQL + " AND TAB_QUALIFICA.Cod_Qualifica = RETRIBUZIONI.Cod_qualifica "
            sSQL = sSQL + " AND RETRIBUZIONI.ID_Periodo = " & Main.rifIDPeriodo
            sSQL = sSQL + " AND RETRIBUZIONI.flDenInpgi = True "
            ' Same month/year filter as in DifferenzeRetribuzioni: split on the slash, both parts
            ' converted with CInt, skipped for TOTALI.
            If UCase(sPeriodo) <> "TOTALI" Then
                sSQL = sSQL + " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/"c)(0))
                sSQL = sSQL + " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/"c)(1))
            End If
            ' Core filter of this report: only lines whose two relief amounts differ, with nulls
            ' excluded by SQL comparison rules.
            sSQL = sSQL + " AND RETRIBUZIONI.Sgravio190 <> RETRIBUZIONI.Sgravio190_Rai  "
            ' riga_retribuzione is the secondary sort key, so several pay lines of one person
            ' appear in their line order.
            sSQL = sSQL + " ORDER BY Cognome + ' ' + Nome, riga_retribuzione "

            Query_Select(sSQL, Main.rifCodAzienda, myDta)

            For i = 0 To myDta.Rows.Count - 1
                sb.Append("<tr>")

                With myDta.Rows(i)
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Mese_Comp") & "/" & .Item("Anno_Comp") & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Giorni_Lavoro")) & "</td>")
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Des_Qualifica")) & "</td>")
                    ' Perc_PT is printed as raw text after RTrim, with no numeric formatting.
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Perc_PT")) & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione"), "N") & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione_Rai"), "N") & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Sgravio190"), "N") & "</td>")
                    If Not .IsNull("Sgravio190_Rai") Then
                        sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Sgravio190_Rai"), "N") & "</td>")
                    End If
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributo190"), "N") & "</td>")
                    If Not .IsNull("Contributo190_Rai") Then
                        sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributo190_Rai"), "N") & "</td>")
                    Else
                        ' When Contributo190_Rai is null an empty cell is still written, so the
                        ' following cell stays under its own heading.
                        sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'></td>")
                    End If
                    If Not .IsNull("Sgravio190_dal") Then
                        sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Sgravio190_dal"), "") & "</td>")
                    End If
                End With

                sb.Append("</tr>")

            Next

            sb.Append("</table>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("</table></html>")

            ' Same final step as the other reports: the completed markup replaces the preview
            ' content, then the control is shown.
            WBAnteprima.DocumentText = sb.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            RegistraErrore(Main.rifCodAzienda, Me.Name, "DifferenzeInfortuni", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
