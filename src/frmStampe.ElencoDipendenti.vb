' Builds an HTML report of the current company's employees for the selected reporting period and
' shows it in the WBAnteprima preview. The method writes a centred header, then a bordered table
' of column titles, then one row per record from a query joining employees to their per-period
' history, and finally closes the tags and loads the text into the browser control. It reads
' rifCodAzienda, rifRagSocAzienda, sPeriodo and rifIDPeriodo from the form, so these must be set
' before it runs. Any exception is logged and reported with a message box.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "Elenco Dipendenti"
    ''' <summary>
    ''' Stampa per verificare la correttezza dei dati dei dipendenti
    ''' </summary>
    Private Sub ElencoDipendenti()
        Try
            ' recupero i dati dei dipendenti
            Dim sSQL As String
            Dim iRec As Integer
            Dim dTable As DataTable

            ' The whole page is accumulated here and handed to the browser only at the end, so a
            ' failure while building it leaves the preview as it was.
            Dim sHTML As StringBuilder = New StringBuilder()
            sHTML.Append("<html><title>SYNEZA - Elenco Dipendenti</title>" & _
            "<table style='width: 100%; text-align: center' cellpadding='2'>")

            ' The shared print heading goes straight after the opening of the outer table.
            sHTML.Append(GetIntestazioneStampeINPGI)
            'Ragione Sociale
            sHTML.Append("<tr><td><br /></td></tr>")
            sHTML.Append("<tr>")
            ' Company name is followed by its code in square brackets.
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            sHTML.Append("</td>")
            sHTML.Append("</tr>")

            'Periodo
            sHTML.Append("<tr>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodo & "</i>")
            sHTML.Append("</td>")
            sHTML.Append("</tr>")

            sHTML.Append("<tr><td><br /></td></tr>")

            'Titolo 
            sHTML.Append("<tr>")
            sHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Elenco Dipendenti</b>")
            sHTML.Append("</td>")
            sHTML.Append("</tr>")

            'Descrizioni
            sHTML.Append("<tr>")
            sHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            ' The nested table sits inside one cell of the outer table; its eight title cells must
            ' stay in step with the eight cells written per row in the loop below.
            sHTML.Append("<table border='1' style='width: 100%;'>")
            sHTML.Append("<tr>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Nominativo</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Cod. Fiscale</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Attivo</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Mesi</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Totale Imponibile</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Contributo Versato</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>TFR al Fondo</b></td>")
            sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Data TFR</b></td>")
            sHTML.Append("</tr>")

            ' Surname and first name are trimmed and joined with one space; the aliases set here
            ' are the column names the loop reads.
            sSQL = "SELECT Trim(DIPENDENTI.Cognome) + ' '  + Trim(DIPENDENTI.Nome) AS Nominativo, "
            sSQL = sSQL & " DIPENDENTI.Cod_Fiscale, "
            sSQL = sSQL & " DIPENDENTI.MatricolaAz, "
            sSQL = sSQL & " STORICO_DIP.Attivo, "
            sSQL = sSQL & " STORICO_DIP.MesiRetribuiti as Mesi, "
            sSQL = sSQL & " STORICO_DIP.TotaleImponibile as Imponibile, "
            sSQL = sSQL & " STORICO_DIP.TotaleContributo as Contributo, "
            sSQL = sSQL & " flTFRalFondo, DataTFR "
            ' The WHERE clause acts as an inner join, so only employees with a history record
            ' appear.
            sSQL = sSQL & " FROM DIPENDENTI, STORICO_DIP WHERE DIPENDENTI.ID_Dipendente=STORICO_DIP.ID_Dipendente "

            sSQL = sSQL & " AND id_Periodo = " & rifIDPeriodo
            ' -1 is the stored true value, the same one tested for Attivo and flTFRalFondo below.
            sSQL = sSQL & " AND STORICO_DIP.flDipendente = -1 "

            sSQL = sSQL & " ORDER BY DIPENDENTI.Cognome,DIPENDENTI.Nome "

            dTable = New DataTable

            ' dTable is filled with the query result for the given company code.
            Query_Select(sSQL, rifCodAzienda, dTable)

            ' With no rows the table shows only its title row.
            For iRec = 0 To dTable.Rows.Count - 1
                sHTML.Append("<tr>")
                With dTable.Rows(iRec)
                    sHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Nominativo")) & "</td>")
                    sHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Cod_Fiscale")) & "</td>")
                    ' -1 prints SI; any other value prints NO.
                    sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(.Item("Attivo") = -1, "SI", "NO") & "</td>")
                    sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & RTrim(.Item("Mesi")) & "</td>")
                    ' Format "N" uses the current culture with two decimals, e.g. 1234.5 becomes
                    ' 1.234,50 under Italian settings.
                    sHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")
                    sHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributo"), "N") & "</td>")
                    sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(.Item("flTFRalFondo") = -1, "SI", "NO") & "</td>")
                    ' Appending "" turns a null date into an empty string; the non-breaking space
                    ' keeps the bordered cell drawn.
                    If .Item("DataTFR") & "" = "" Then
                        sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>&nbsp;</td>")
                    Else
                        ' A date made only of spaces is also shown as an empty cell.
                        sHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(RTrim(.Item("DataTFR")) <> "", RTrim(.Item("DataTFR")), "&nbsp;") & "</td>")
                    End If
                End With
                sHTML.Append("</tr>")
            Next

            sHTML.Append("</table>")

            ' This closes the outer cell and row that host the nested table.
            sHTML.Append("</td>")
            sHTML.Append("</tr>")
            sHTML.Append("</table></html>")

            WBAnteprima.DocumentText = sHTML.ToString()
            WBAnteprima.Show()
        Catch ex As Exception
            ' Err still holds the details of the exception just caught.
            RegistraErrore(rifCodAzienda, Me.Name, "ElencoDipendenti", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
#End Region

End Class
