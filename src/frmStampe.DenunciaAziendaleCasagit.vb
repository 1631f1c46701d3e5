' Builds an HTML report of a company's contributions for one period and shows it in the form's
' preview browser. The method writes a header and the company name and code, then reads every row
' of WRAG into a table. It writes one detail line per row and adds each row's Debito value to a
' running total. That total is printed under the table. Any exception is logged and answered with
' a generic error box instead of a preview.
Imports System.Text
Imports System.Net.Mail
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Math

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "Funzioni Navigazione"
    ''' <summary>
    ''' sPeriodoStampa is inserted as it is, as the italic line under the company name.
    ''' </summary>
    Private Sub DenunciaAziendaleCasagit(ByVal sPeriodoStampa As String)
        Try
            Dim sb As New System.Text.StringBuilder

            sb.Append("<html><title>SYNEZA - Denuncia Aziendale Casagit</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            ' The returned header markup goes straight into the outer table, ahead of the company
            ' row.
            sb.Append(GetIntestazioneStampeCASAGIT)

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
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>" & "Contributi CASAGIT" & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            ' The detail grid is a table nested inside one cell of the outer table, so it spans
            ' the full width.
            sb.Append("<table border='1' style='width: 100%;'>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>N. Dipendenti</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Imponibile</b></td>")
            sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Somme a Debito</b></td>")
            sb.Append("</tr>")

            Dim dt As New DataTable
            Dim sSql As String = "SELECT * FROM WRAG"
            ' The query has no filter, so every returned row becomes a detail line. With no rows,
            ' only the column headings appear and the total is zero.
            Query_Select(sSql, rifCodAzienda, dt)

            Dim dTotDebitoCasagit As Double = 0
            For k = 0 To dt.Rows.Count - 1
                sb.Append("<tr>")
                With dt.Rows(k)
                    sb.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")
                    sb.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & .Item("N_coll") & "</td>")
                    ' Format "N" adds group separators and two decimals in the current culture,
                    ' e.g. 1234.5 becomes "1,234.50" in en-US.
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")
                    sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Debito"), "N") & "</td>")

                    ' Late-bound addition, e.g. rows with 100 and 250.5 give 350.5. A non-numeric
                    ' Debito throws into the Catch and no preview is shown.
                    dTotDebitoCasagit = dTotDebitoCasagit + .Item("Debito")

                End With
                sb.Append("</tr>")
            Next


            sb.Append("</table>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("<tr><td><br /></td></tr>")

            sb.Append("<tr>")
            sb.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & "TOTALE DA VERSARE A CASAGIT: " & "&nbsp;&nbsp;" & Format(dTotDebitoCasagit, "N") & "</b>")
            sb.Append("</td>")
            sb.Append("</tr>")

            sb.Append("</table></html>")

            ' Setting DocumentText replaces whatever preview was shown before.
            WBAnteprima.DocumentText = sb.ToString
            WBAnteprima.Show()

        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so the log gets
            ' its code and message.
            RegistraErrore(rifCodAzienda, Me.Name, "DenunciaAziendaleCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#End Region
End Class
