' Builds five HTML reports and shows each one in the form's WBAnteprima preview. Two of them query
' the database for pay rows whose two contribution amounts disagree. The other three render a
' DataTable that must already be in the form's objRefDtStampa field. Every method follows the same
' sequence: the shared header from GetIntestazioneStampeINPGI, a company line, a period line from
' sPeriodo, a bold title, then a bordered inner table inside one cell of the outer table. Callers
' must set sPeriodo, the Main.rif* values and, where used, objRefDtStampa and strTitoloGriglia
' before calling. Any exception is logged through RegistraErrore and reported with one generic
' message box.
Imports ICSharpCode
Imports System.Text

Imports System.Drawing.Printing

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lists this period's pay rows whose Contr_infortuni differs from Contr_infortuni_Rai, one
    ''' table row per pay row, with the pay and contribution from both columns side by side. It
    ''' reads sPeriodo and Main.rifIDPeriodo, Main.rifCodAzienda and Main.rifRagSocAzienda, and
    ''' replaces whatever the preview showed before.
    ''' </summary>
    Private Sub DifferenzeInfortuni()

        'STAMPA STANDARD

        Dim StringaHTML As StringBuilder
        Dim dt As DataTable
        Dim i As Integer
        Dim sSQL As String

        Try

            ' The whole page is built in memory and handed to the preview in one assignment at the
            ' end, so a failure midway leaves the earlier preview untouched.
            StringaHTML = New StringBuilder

            'Impostazioni generali
            StringaHTML.Append("<html><title>SYNEZA - Differenze Infortuni</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione del report
            StringaHTML.Append(GetIntestazioneStampeINPGI)
            ' An empty spacer row separates the shared header from the company line; the same
            ' spacer follows the period line below.
            StringaHTML.Append("<tr><td><br /></td></tr>")

            '############################# INTESTAZIONE AZIENDA ############################################
            StringaHTML.Append("<tr>")
            ' Prints the company name followed by its code in square brackets, for example "Name
            ' [code]", both taken unchanged from Main.
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            '############################# INTESTAZIONE PERIODO ############################################
            StringaHTML.Append("<tr>")
            ' sPeriodo is printed exactly as stored, for example "3/2021" or "Totali", so the
            ' label matches the filter applied to the query further down.
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")
            StringaHTML.Append("<tr><td><br /></td></tr>")

            'Titolo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Differenze Contributo Assicurazione Infortuni</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            'Tabella delle differenze infortuni
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")


            ' Eight header cells are written here, and each data row in the loop below is meant to
            ' write its cells in this same order.
            StringaHTML.Append("<table border='1' style='width: 100%;'>")
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Nominativo" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Periodo" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Giorni" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Qualifica" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Retribuzione INPGI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "C. Infortuni INPGI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Retribuzione RAI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "C. Infortuni RAI" & "</b></td>")
            StringaHTML.Append("</tr>")

            ' A fresh table on each run, so rows from an earlier report are never mixed in.
            dt = New DataTable

            'assicurazione infortuni
            sSQL = "SELECT Cognome + ' ' + Nome as Nominativo, Mese_Comp, Anno_Comp, Giorni_Lavoro, Retribuzione, Retribuzione_Rai, TAB_QUALIFICA.Des_Qualifica, Contr_infortuni, Contr_infortuni_Rai "
            ' The three tables are joined in the WHERE clause, which acts as an inner join: pay
            ' rows whose employee or qualifica code has no match are left out of the report.
            sSQL = sSQL & " FROM DIPENDENTI, RETRIBUZIONI, TAB_QUALIFICA "
            sSQL = sSQL & " WHERE DIPENDENTI.ID_Dipendente=RETRIBUZIONI.ID_Dipendente "
            sSQL = sSQL & " AND TAB_QUALIFICA.Cod_Qualifica=RETRIBUZIONI.Cod_qualifica "
            ' Main.rifIDPeriodo is concatenated directly into the SQL text, so it must hold a
            ' numeric period id.
            sSQL = sSQL & " AND RETRIBUZIONI.ID_Periodo=" & Main.rifIDPeriodo
            ' Only pay rows whose flDenInpgi equals -1 are included.
            sSQL = sSQL & " AND RETRIBUZIONI.flDenInpgi = -1 "

            ' UCase makes the "Totali" test case-insensitive. Any other value is read as
            ' month/year: "3/2021" splits into "3" and "2021", adding Mese_Comp=3 and
            ' Anno_Comp=2021. A value without a slash or with non-numeric parts makes Split or
            ' CInt throw, and the Catch handles it.
            If UCase(sPeriodo) <> "TOTALI" Then
                sSQL = sSQL & " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/")(0))
                sSQL = sSQL & " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/")(1))
            End If

            ' This filter turns the listing into a report of discrepancies: rows where the two
            ' accident-contribution amounts agree never reach the loop.
            sSQL = sSQL & " AND Contr_infortuni <> Contr_infortuni_Rai "


            ' Sorting by the same full-name expression as the SELECT, then by riga_retribuzione,
            ' keeps each person's rows together and in line order.
            sSQL = sSQL & " ORDER BY Cognome + ' ' + Nome, riga_retribuzione "

            ' Query_Select runs the statement for the company in Main.rifCodAzienda and fills dt
            ' with the result.
            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, dt)

            ' When no row differs, the loop does nothing and the report shows only the column
            ' headers.
            For i = 0 To dt.Rows.Count - 1
                StringaHTML.Append("<tr>")
                With dt.Rows(i)
                    ' RTrim strips trailing padding from text columns. A null Nominativo,
                    ' Giorni_Lavoro or Des_Qualifica cannot be converted to String, so RTrim would
                    ' throw and the Catch would handle it.
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    ' Month and year are joined as stored, with no zero padding: month 3 of 2021
                    ' shows as "3/2021".
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Mese_Comp") & "/" & .Item("Anno_Comp") & "</td>")
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Giorni_Lavoro")) & "</td>")
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Des_Qualifica")) & "</td>")
                    ' Format with "N" gives thousands separators and two decimals in the current
                    ' culture, for example 1234.5 becomes "1,234.50" under en-US.
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione"), "N") & "</td>")
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contr_infortuni"), "N") & "</td>")

                    ' A null Retribuzione_Rai still gets an empty cell, so the Retribuzione RAI
                    ' column stays aligned for that row.
                    If Not .IsNull("Retribuzione_Rai") Then
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione_Rai"), "N") & "</td>")
                    Else
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'></td>")
                    End If

                    ' The contribution cell is written only when Contr_infortuni_Rai has a value.
                    If Not .IsNull("Contr_infortuni_Rai") Then
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contr_infortuni_Rai"), "N") & "</td>")
                    End If

                End With
                StringaHTML.Append("</tr>")
            Next

            StringaHTML.Append("</table>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            StringaHTML.Append("</table></html>")

            ' Assigning DocumentText replaces the preview's content with the finished page; Show
            ' makes sure the control is visible.
            Me.WBAnteprima.DocumentText = StringaHTML.ToString
            Me.WBAnteprima.Show()

        Catch ex As Exception
            ' VB fills the Err object when the exception is caught, so its number and description
            ' are logged together with the company code, the form name and the method name before
            ' the generic message appears.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "DifferenzeInfortuni", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Works the same way as DifferenzeInfortuni, with Fondo_perequativo and Fondo_perequativo_Rai
    ''' in place of the accident-contribution columns. The header labels, the SELECT list, the
    ''' difference filter and the row cells must change together.
    ''' </summary>
    Private Sub DifferenzeFondoPerequativo()

        'STAMPA STANDARD

        Dim StringaHTML As StringBuilder
        Dim dt As DataTable
        Dim i As Integer
        Dim sSQL As String

        Try

            StringaHTML = New StringBuilder

            'Impostazioni generali
            StringaHTML.Append("<html><title>SYNEZA - Differenze Fondo Perequativo</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione del report
            StringaHTML.Append(GetIntestazioneStampeINPGI)
            StringaHTML.Append("<tr><td><br /></td></tr>")

            '############################# INTESTAZIONE AZIENDA ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            '############################# INTESTAZIONE PERIODO ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")
            StringaHTML.Append("<tr><td><br /></td></tr>")

            'Titolo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Differenze Fondo Perequativo</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            'Tabella delle differenze fondo perequativo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

            StringaHTML.Append("<table border='1' style='width: 100%;'>")
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Nominativo" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Periodo" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Giorni" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Qualifica" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Retribuzione INPGI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Fondo Pereq. INPGI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Retribuzione RAI" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Fondo Pereq. RAI" & "</b></td>")
            StringaHTML.Append("</tr>")

            dt = New DataTable

            'fondo perequativo
            sSQL = "SELECT Cognome + ' ' + Nome as Nominativo, Mese_Comp, Anno_Comp, Giorni_Lavoro, Retribuzione, Retribuzione_Rai, "
            ' The two fondo columns replace the Contr_infortuni pair. The rest of the SELECT,
            ' including the name expression used again in ORDER BY, matches the other query.
            sSQL = sSQL & " TAB_QUALIFICA.Des_Qualifica, Fondo_perequativo, Fondo_perequativo_Rai "
            sSQL = sSQL & " FROM DIPENDENTI, RETRIBUZIONI, TAB_QUALIFICA "
            sSQL = sSQL & " WHERE DIPENDENTI.ID_Dipendente=RETRIBUZIONI.ID_Dipendente "
            sSQL = sSQL & " AND TAB_QUALIFICA.Cod_Qualifica=RETRIBUZIONI.Cod_qualifica "
            sSQL = sSQL & " AND RETRIBUZIONI.ID_Periodo=" & Main.rifIDPeriodo
            sSQL = sSQL & " AND RETRIBUZIONI.flDenInpgi = -1 "

            If UCase(sPeriodo) <> "TOTALI" Then
                sSQL = sSQL & " AND RETRIBUZIONI.Mese_Comp=" & CInt(sPeriodo.Split("/")(0))
                sSQL = sSQL & " AND RETRIBUZIONI.Anno_Comp=" & CInt(sPeriodo.Split("/")(1))
            End If

            ' Only pay rows where the two fondo amounts disagree are kept.
            sSQL = sSQL & " AND Fondo_perequativo <> Fondo_perequativo_Rai "

            sSQL = sSQL & " ORDER BY Cognome + ' ' + Nome, riga_retribuzione"
            ' Query_Select receives the company code, just as in the infortuni report.
            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, dt)

            For i = 0 To dt.Rows.Count - 1
                StringaHTML.Append("<tr>")
                With dt.Rows(i)
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("Mese_Comp") & "/" & .Item("Anno_Comp") & "</td>")
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Giorni_Lavoro")) & "</td>")
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Des_Qualifica")) & "</td>")
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione"), "N") & "</td>")
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Fondo_perequativo"), "N") & "</td>")
                    ' A null Retribuzione_Rai gets an empty cell so its column keeps its position.
                    If Not .IsNull("Retribuzione_Rai") Then
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Retribuzione_Rai"), "N") & "</td>")
                    Else
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'></td>")
                    End If

                    ' As in the infortuni report, the last amount cell is written only when
                    ' Fondo_perequativo_Rai has a value.
                    If Not .IsNull("Fondo_perequativo_Rai") Then
                        StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Fondo_perequativo_Rai"), "N") & "</td>")
                    End If
                End With
                StringaHTML.Append("</tr>")
            Next

            StringaHTML.Append("</table>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            StringaHTML.Append("</table></html>")

            Me.WBAnteprima.DocumentText = StringaHTML.ToString
            Me.WBAnteprima.Show()

        Catch ex As Exception
            ' The method name passed here lets the log tell the two difference reports apart.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "DifferenzeFondoPerequativo", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Renders the rows already in objRefDtStampa without querying the database. The caller must
    ''' fill that table with Riga and Errore columns, plus Matricola when the company code is
    ''' "0152", and must set strTitoloGriglia.
    ''' </summary>
    Private Sub AnomalieImport()

        'STAMPA STANDARD

        Dim StringaHTML As StringBuilder
        Dim i As Integer

        Try

            StringaHTML = New StringBuilder

            'Impostazioni generali
            StringaHTML.Append("<html><title>SYNEZA - Anomalie Import</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione del report
            StringaHTML.Append(GetIntestazioneStampeINPGI)
            StringaHTML.Append("<tr><td><br /></td></tr>")

            '############################# INTESTAZIONE AZIENDA ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            '############################# INTESTAZIONE PERIODO ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")
            StringaHTML.Append("<tr><td><br /></td></tr>")

            'Titolo
            StringaHTML.Append("<tr>")
            ' The title comes from strTitoloGriglia, so the same method can print under whatever
            ' heading the caller chose.
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>" & strTitoloGriglia & "</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            'Tabella delle differenze
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

            StringaHTML.Append("<table border='1' style='width: 100%;'>")
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Riga" & "</b></td>")

            ' The Matricola column exists only when Main.rifCodAzienda equals "0152". This header
            ' test and the per-row test below must stay identical, or headers and cells would fall
            ' out of line.
            If Main.rifCodAzienda = "0152" Then
                StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Matricola" & "</b></td>")
            End If

            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Errore" & "</b></td>")

            StringaHTML.Append("</tr>")

            ' Rows are printed in the order the caller stored them; no sorting happens here.
            For i = 0 To objRefDtStampa.Rows.Count - 1
                StringaHTML.Append("<tr>")
                With objRefDtStampa.Rows(i)
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Riga")) & "</td>")
                    ' Reads Matricola only for that company code, so tables built for other
                    ' companies do not need the column.
                    If Main.rifCodAzienda = "0152" Then
                        StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Matricola")) & "</td>")
                    End If

                    ' Errore is left-aligned because it holds free text, while Riga is centered.
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Errore")) & "</td>")

                End With
                StringaHTML.Append("</tr>")
            Next

            StringaHTML.Append("</table>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            StringaHTML.Append("</table></html>")

            Me.WBAnteprima.DocumentText = StringaHTML.ToString
            Me.WBAnteprima.Show()

        Catch ex As Exception
            ' Errors from a missing column in objRefDtStampa, such as Riga or Errore, end up here
            ' as well.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "AnomalieImport", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Prints one row per entry in objRefDtStampa, with Nominativo, Mesi, Imponibile and Contributo
    ''' columns filled by the caller. Nothing is read from the database, and the rows keep the
    ''' caller's order.
    ''' </summary>
    Private Sub ContributoAggiuntivo()

        'STAMPA STANDARD

        Dim StringaHTML As StringBuilder
        Dim i As Integer

        Try

            StringaHTML = New StringBuilder

            'Impostazioni generali
            StringaHTML.Append("<html><title>SYNEZA - Contributo Aggiuntivo</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione del report
            StringaHTML.Append(GetIntestazioneStampeINPGI)
            StringaHTML.Append("<tr><td><br /></td></tr>")

            '############################# INTESTAZIONE AZIENDA ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            '############################# INTESTAZIONE PERIODO ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")
            StringaHTML.Append("<tr><td><br /></td></tr>")

            'Titolo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Contributo Aggiuntivo</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            'Tabella del contributo aggiuntivo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

            StringaHTML.Append("<table border='1' style='width: 100%;'>")
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Nominativo" & "</b></td>")
            ' The headers "Totale Imponibile" and "Contributo Versato" map to the Imponibile and
            ' Contributo columns in the row loop below.
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Mesi" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Totale Imponibile" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Contributo Versato" & "</b></td>")

            StringaHTML.Append("</tr>")

            ' An empty objRefDtStampa produces a table with headers only. If the field is Nothing,
            ' the exception goes to the Catch.
            For i = 0 To objRefDtStampa.Rows.Count - 1
                StringaHTML.Append("<tr>")
                With objRefDtStampa.Rows(i)
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    ' Mesi is printed as text after trimming, with no numeric formatting.
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Mesi")) & "</td>")
                    ' Both amounts use the "N" format, so they show two decimals with separators,
                    ' matching the other reports.
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")
                    StringaHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributo"), "N") & "</td>")
                End With
                StringaHTML.Append("</tr>")
            Next

            StringaHTML.Append("</table>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            StringaHTML.Append("</table></html>")

            Me.WBAnteprima.DocumentText = StringaHTML.ToString
            Me.WBAnteprima.Show()

        Catch ex As Exception
            ' The report title is passed as the method name, so the log identifies which preview
            ' failed.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "ContributoAggiuntivo", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Prints objRefDtStampa sorted by Nominativo, one row per anomaly, using the Tipo code to
    ''' produce the anomaly text. As a side effect, objRefDtStampa is replaced by a sorted copy of
    ''' itself.
    ''' </summary>
    Private Sub AnomalieRetributive()

        'STAMPA STANDARD

        Dim StringaHTML As StringBuilder
        Dim dv As DataView
        Dim i As Integer

        Try

            StringaHTML = New StringBuilder

            'Impostazioni generali
            StringaHTML.Append("<html><title>SYNEZA - Anomalie Retributive</title><table style='width: 100%; text-align: center' cellpadding='2'>")

            'Intestazione del report
            StringaHTML.Append(GetIntestazioneStampeINPGI)
            StringaHTML.Append("<tr><td><br /></td></tr>")

            '############################# INTESTAZIONE AZIENDA ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            '############################# INTESTAZIONE PERIODO ############################################
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")
            StringaHTML.Append("<tr><td><br /></td></tr>")

            'Titolo
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Elenco anomalie riscontrate</b>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            'Tabella delle differenze
            StringaHTML.Append("<tr>")
            StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

            StringaHTML.Append("<table border='1' style='width: 100%;'>")
            StringaHTML.Append("<tr>")
            ' The "Riferimento" header is filled from the Nominativo column in the row loop.
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Riferimento" & "</b></td>")
            ' This extra header appears under the same "0152" condition as the MatricolaAz cell
            ' below; the two tests must stay in step.
            If Main.rifCodAzienda = "0152" Then
                StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Matricola" & "</b></td>")
            End If
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Riga" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Anomalia" & "</b></td>")
            StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & "Note" & "</b></td>")

            StringaHTML.Append("</tr>")

            ' Setting Sort on DefaultView also changes the sort of the view the original table
            ' exposes to anything else bound to it.
            dv = objRefDtStampa.DefaultView
            dv.Sort = "Nominativo"

            ' ToTable copies the rows in view order into a new table and stores it in the shared
            ' field. From here on, objRefDtStampa refers to the sorted copy, not the table the
            ' caller passed. For example, rows with names "Rossi", "Bianchi" come back as
            ' "Bianchi", "Rossi".
            objRefDtStampa = dv.ToTable

            For i = 0 To objRefDtStampa.Rows.Count - 1
                StringaHTML.Append("<tr>")

                With objRefDtStampa.Rows(i)
                    ' Nominativo goes under the Riferimento header; MatricolaAz, rather than
                    ' Matricola, is read for the extra column.
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    If Main.rifCodAzienda = "0152" Then
                        StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("MatricolaAz")) & "</td>")
                    End If
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Riga")) & "</td>")
                    ' The numeric Tipo is converted with CInt and passed to
                    ' Main.GetErrorePreStampe, whose result fills the Anomalia cell. A null or
                    ' non-numeric Tipo makes CInt throw, and the Catch handles it.
                    StringaHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & Main.GetErrorePreStampe(CInt(.Item("Tipo"))) & " </td>")
                    ' The Note cell is centered, unlike the left-aligned Anomalia text.
                    StringaHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nota")) & "</td>")

                End With
                StringaHTML.Append("</tr>")
            Next

            StringaHTML.Append("</table>")
            StringaHTML.Append("</td>")
            StringaHTML.Append("</tr>")

            StringaHTML.Append("</table></html>")

            Me.WBAnteprima.DocumentText = StringaHTML.ToString
            Me.WBAnteprima.Show()

        Catch ex As Exception
            ' Logging happens before the message box, so the error is recorded even if the user
            ' just dismisses the dialog.
            Call RegistraErrore(Main.rifCodAzienda, Me.Name, "AnomalieRetributive", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

End Class
