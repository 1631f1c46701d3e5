' Builds two HTML reports for the current company and shows each in the form's preview browser:
' one for employees and one for collaborators. Each routine appends a heading to a StringBuilder:
' the shared INPGI header, the company name and code, and the print period. It then runs
' Access/Jet-style queries through ManageDB.Query_Select, writes every returned row as a table row
' while summing its amounts, and ends with a total to pay. The employee routine runs the same
' debit-then-credit pattern twice, first for rows whose DBCONT is '1' under the INPGI heading,
' then for rows whose DBCONT is '2' under the supplementary-fund heading. The page reaches
' WBAnteprima only once it is complete; if anything fails, the error is logged and a generic
' message box is shown instead.
#Region "Imports"

Imports System.Text

#End Region

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "DenunciaAziendaleDipendenti"
    ''' <summary>
    ''' Renders the employee return; the period text passed in appears only as the italic subtitle,
    ''' while the employee-count columns test the form-level sPeriodo. Totale and Totale1 swap roles
    ''' between sections: in the INPGI section Totale1 sums debits and Totale sums credits, and in
    ''' the fund section Totale sums debits and Totale1 sums credits.
    ''' </summary>
    Private Sub DenunciaAziendaleDipendenti(ByVal sPeriodoStampa As String)

        Dim n As Integer
        Dim k As Integer
        Dim rsDebiti As DataTable
        Dim rsDebiti1 As DataTable
        Dim rsCrediti As DataTable
        Dim rsCrediti1 As DataTable
        Dim rwAllegato As StringBuilder
        Dim Totale As Double
        Dim sSQL As String
        Dim Totale1 As Double

        Try

            rwAllegato = New StringBuilder
            ' The outer one-column table holds each block as its own row, and nested bordered
            ' tables carry the figures. The closing tags are added only at the end, so every block
            ' must be appended in between.
            rwAllegato.Append("<html><title>SYNEZA - Denuncia Aziendale Dipendenti</title>" & _
                "<table style='width: 100%; text-align: center' cellpadding='2'>")

            '*********************************************
            '*** INTESTAZIONE
            rwAllegato.Append(GetIntestazioneStampeINPGI())

            rwAllegato.Append("<tr>")
            ' Company name followed by its code in square brackets, centred in bold.
            rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            'DEBITI
            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & "<b>Contributi INPGI</b>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            ' Five columns whose widths (40+15+15+15+15) add up to 100%; every data row and total
            ' row below must emit exactly five cells to stay aligned.
            rwAllegato.Append("<table border='1' style='width: 100%;'>")
            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: center; width:40%; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>N. Dipendenti</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Imponibile</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Somme a Debito</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Somme a Credito</b></td>")
            rwAllegato.Append("</tr>")

            rsDebiti = New DataTable

            ' DISTINCTROW and the bracketed column names are Access/Jet SQL. Although the RIGHT
            ' JOIN keeps all DEBITI rows, the WHERE test on TAB_DEBITI.DBCONT drops any debit
            ' without a matching TAB_DEBITI row, because its DBCONT is NULL.
            sSQL = "SELECT DISTINCTROW TAB_DEBITI.DBPROG, TAB_DEBITI.Descrizione, DEBITI.*, TAB_DEBITI.DEF6 "
            sSQL += " FROM TAB_DEBITI RIGHT JOIN DEBITI ON TAB_DEBITI.Cod_Debito = DEBITI.Cod_Debito "
            ' For company code "0152", every class-1 debit is listed, including rows whose amounts
            ' are all zero. For other companies a row appears only when Imponibile plus imponib_1%
            ' plus contributi is above zero, e.g. 0 + 0 + 0 is dropped while 0 + 5000 + 50 is
            ' kept.
            If Main.rifCodAzienda = "0152" Then
                sSQL += " WHERE ((TAB_DEBITI.DBCONT='1')) "
            Else
                sSQL += " WHERE ((TAB_DEBITI.DBCONT='1') AND (([Imponibile]+[imponib_1%]+[contributi])>0)) "
            End If

            ' Rows follow TAB_DEBITI.DBPROG, so changing that column reorders the printed lines.
            sSQL += " ORDER BY TAB_DEBITI.DBPROG "

            ' Query_Select receives the current company code with the query and fills rsDebiti. An
            ' empty result means the loop runs zero times and the debit total prints as 0.00.
            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, rsDebiti)

            Totale1 = 0

            '*** CICLO DEBITI **********************
            For n = 0 To rsDebiti.Rows.Count - 1

                rwAllegato.Append("<tr>")

                With rsDebiti.Rows(n)

                    rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")

                    ' For the DADIS debit the count is shown unless sPeriodo is "TOTALI" (compared
                    ' in upper case); other debits also hide it when DEF6 is "S". A hidden count
                    ' prints as a non-breaking space so the bordered cell still draws.
                    If .Item("Cod_Debito") = "DADIS" Then
                        rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(UCase(sPeriodo) = "TOTALI", "&nbsp;", .Item("N_Dipendenti")) & "</td>")
                    Else
                        rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(UCase(sPeriodo) = "TOTALI", "&nbsp;", IIf(.Item("DEF6") = "S", "&nbsp;", .Item("N_Dipendenti"))) & "</td>")
                    End If

                    ' The taxable column takes Imponibile when it is nonzero, otherwise Imponib_1%
                    ' when that is nonzero, otherwise blank; e.g. Imponibile 0 with Imponib_1%
                    ' 5000 prints 5,000.00.
                    If .Item("Imponibile") <> 0 Then
                        ' Format with "N" adds group separators and decimals using the current
                        ' culture, e.g. 1234.5 becomes 1,234.50 under an English culture.
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")
                    ElseIf .Item("Imponib_1%") <> 0 Then
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponib_1%"), "N") & "</td>")
                    Else
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
                    End If

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributi"), "N") & "</td>")

                    ' Debit rows leave the credit column empty.
                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")

                    ' Every listed row adds to the debit total. An amount read as DBNull makes
                    ' this addition throw, and the catch below shows the error message, leaving
                    ' the previous preview.
                    Totale1 = Totale1 + .Item("Contributi")

                End With

                rwAllegato.Append("</tr>")

            Next n

            'Crediti

            rsCrediti = New DataTable

            ' Credits use an INNER JOIN, so only CREDITI rows with a class-'1' TAB_CREDITI entry
            ' appear, ordered by DBPROG. There is no filter on zero amounts here.
            sSQL = "SELECT DISTINCTROW TAB_CREDITI.DBPROG, TAB_CREDITI.Descrizione, CREDITI.*, TAB_CREDITI.DEF6 "
            sSQL += " FROM TAB_CREDITI INNER JOIN CREDITI ON TAB_CREDITI.Cod_Credito = CREDITI.Cod_Credito "
            sSQL += " WHERE TAB_CREDITI.DBCONT = '1'"
            sSQL += " ORDER BY TAB_CREDITI.DBPROG "

            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, rsCrediti)

            ' Totale holds the INPGI credit total until the fund section resets it to sum debits.
            Totale = 0

            '*** CICLO CREDITI *******************************************************
            For n = 0 To rsCrediti.Rows.Count - 1

                rwAllegato.Append("<tr>")

                With rsCrediti.Rows(n)

                    ' The placeholder ids "0/0000" and "0" print the bare description. Any other
                    ' id is appended as "( id. 7 )" after five spaces, which the browser collapses
                    ' into one.
                    If .Item("idCredito") = "0/0000" Then
                        rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")
                    ElseIf .Item("idCredito") = "0" Then
                        rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")
                    Else
                        rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & IIf(.Item("idCredito") = "0/0000", "", Space(5) & "( id. " & .Item("idCredito") & " )") & "</td>")
                    End If

                    ' Same count rule as ordinary debits: blank when sPeriodo is "TOTALI" or DEF6
                    ' is "S".
                    rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(UCase(sPeriodo) = "TOTALI", "&nbsp;", IIf(.Item("DEF6") = "S", "&nbsp;", .Item("N_Dipendenti"))) & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributi"), "N") & "</td>")
                    Totale = Totale + .Item("Contributi")

                End With

                rwAllegato.Append("</tr>")

            Next n

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>TOTALI</b></td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
            ' Bold totals sit under the debit and credit columns; the two empty cells before them
            ' keep the five-column layout.
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & Format(Totale1, "N") & "</b></td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & Format(Totale, "N") & "</b></td>")
            rwAllegato.Append("</tr>")
            rwAllegato.Append("</table>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr>")
            ' The net payable is debits minus credits, e.g. debits of 1,000.00 and 250.00 with a
            ' 300.00 credit give 950.00; a larger credit prints a negative figure. The trailing
            ' non-breaking spaces shift the figure in from the right edge.
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>TOTALE DA VERSARE ALL'INPGI &nbsp;&nbsp;" & Format(Totale1 - Totale, "N") & "</b>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            'Nuova Parte
            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & "<b>Contributi FONDO INTEGRATIVO</b>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            rwAllegato.Append("<table border='1' style='width: 100%;'>")
            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: center; width:40%; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>N. Dipendenti</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Imponibile</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Somme a Debito</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Somme a Credito</b></td>")
            rwAllegato.Append("</tr>")

            ' The fund section repeats the INPGI pattern with DBCONT '2', keeping the same "0152"
            ' exception and the same DBPROG ordering.
            rsDebiti1 = New DataTable

            sSQL = "SELECT DISTINCTROW TAB_DEBITI.DBPROG, TAB_DEBITI.Descrizione, DEBITI.*, TAB_DEBITI.DEF6 "
            sSQL += " FROM TAB_DEBITI RIGHT JOIN DEBITI ON TAB_DEBITI.Cod_Debito = DEBITI.Cod_Debito "
            If Main.rifCodAzienda = "0152" Then
                sSQL += " WHERE ((TAB_DEBITI.DBCONT='2')) "
            Else
                sSQL += " WHERE ((TAB_DEBITI.DBCONT='2') AND (([Imponibile]+[imponib_1%]+[contributi])>0)) "
            End If
            sSQL += " ORDER BY TAB_DEBITI.DBPROG "

            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, rsDebiti1)

            ' From here Totale accumulates fund debits, overwriting the INPGI credit total that
            ' has already been printed.
            Totale = 0

            '*** CICLO DEBITI **********************
            For k = 0 To rsDebiti1.Rows.Count - 1

                rwAllegato.Append("<tr>")

                With rsDebiti1.Rows(k)

                    rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")
                    ' Here only sPeriodo decides; DEF6 is not checked, so every fund debit shows
                    ' its count unless the period is "TOTALI".
                    rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(UCase(sPeriodo) = "TOTALI", "&nbsp;", .Item("N_Dipendenti")) & "</td>")

                    If .Item("Imponibile") <> 0 Then
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")
                    ElseIf .Item("Imponib_1%") <> 0 Then
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Imponib_1%"), "N") & "</td>")
                    Else
                        rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
                    End If

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributi"), "N") & "</td>")
                    ' This empty credit cell keeps the row at five columns.
                    rwAllegato.Append("<td>&nbsp;</td>")

                    Totale = Totale + .Item("Contributi")

                End With

                rwAllegato.Append("</tr>")

            Next k

            'Crediti
            rsCrediti1 = New DataTable

            ' Fund credits are class '2' rows via an INNER JOIN. Unlike INPGI credits, their
            ' description has no id suffix and their count ignores DEF6.
            sSQL = "SELECT DISTINCTROW TAB_CREDITI.DBPROG, TAB_CREDITI.Descrizione, CREDITI.*, TAB_CREDITI.DEF6 "
            sSQL += " FROM TAB_CREDITI INNER JOIN CREDITI ON TAB_CREDITI.Cod_Credito = CREDITI.Cod_Credito "
            sSQL += " WHERE TAB_CREDITI.DBCONT = '2'"
            sSQL += " ORDER BY TAB_CREDITI.DBPROG "

            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, rsCrediti1)

            ' Totale1 now accumulates fund credits; the INPGI debit total it held has already been
            ' written.
            Totale1 = 0

            '*** CICLO CREDITI *******************************************************
            For k = 0 To rsCrediti1.Rows.Count - 1

                rwAllegato.Append("<tr>")
                With rsCrediti1.Rows(k)
                    rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")

                    rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & IIf(UCase(sPeriodo) = "TOTALI", "&nbsp;", .Item("N_Dipendenti")) & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")

                    rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(.Item("Contributi"), "N") & "</td>")
                    Totale1 = Totale1 + .Item("Contributi")
                End With

                rwAllegato.Append("</tr>")

            Next k

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>TOTALI</b></td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & "&nbsp;" & "</td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & Format(Totale, "N") & "</b></td>")
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>" & Format(Totale1, "N") & "</b></td>")
            rwAllegato.Append("</tr>")
            rwAllegato.Append("</table>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")


            rwAllegato.Append("<tr>")
            ' The fund net is Totale minus Totale1, i.e. debits minus credits. The operands appear
            ' in the opposite order to the INPGI line because the two variables swapped roles.
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>TOTALE DA VERSARE AL FONDO INTEGRATIVO &nbsp;&nbsp;" & Format(Totale - Totale1, "N") & "</b>&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("</table></html>")

            ' Assigning the finished string replaces the previewed page in one step. If an
            ' exception occurs, this line is never reached and the previous preview stays.
            WBAnteprima.DocumentText = rwAllegato.ToString
            WBAnteprima.Show()

        Catch ex As Exception

            ' The VB runtime fills Err.Number and Err.Description from the caught exception. The
            ' error is logged with the company code, form name and routine name before the user
            ' sees the generic message.
            Call Generic.RegistraErrore(Main.rifCodAzienda, Name, "DenunciaAziendaleDipendenti", Err.Number, Err.Description)

            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub
#End Region

#Region "DenunciaAziendaleParasubordinati"
    ''' <summary>
    ''' Renders the collaborators return: one debit table read from WRAG and a single total. There
    ''' is no credits section, and counts are never blanked by period.
    ''' </summary>
    Private Sub DenunciaAziendaleParasubordinati(ByVal sPeriodoStampa As String)

        Dim n As Integer
        Dim rsDebiti As DataTable
        Dim rwAllegato As StringBuilder
        Dim Totale As Double
        Dim sSQL As String

        Try

            rwAllegato = New StringBuilder
            rwAllegato.Append("<html><title>SYNEZA - Denuncia Aziendale Parasubordinati</title>" & _
                "<table style='width: 100%; text-align: center' cellpadding='2'>")

            '*********************************************
            '*** INTESTAZIONE
            rwAllegato.Append(GetIntestazioneStampeINPGI())

            ' Empty rows give vertical spacing around the company heading.
            rwAllegato.Append("<tr><td><br /></td></tr>")


            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & Main.rifRagSocAzienda & " [" & Main.rifCodAzienda & "]</b>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr>")
            rwAllegato.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<tr><td><br /></td></tr>")

            rwAllegato.Append("<tr>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & "<b>Contributi a Debito</b>")
            rwAllegato.Append("</td>")

            rwAllegato.Append("<tr></tr>")
            rwAllegato.Append("<tr>")

            rwAllegato.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
            rwAllegato.Append("<table border='1' style='width: 100%;'>")
            rwAllegato.Append("<tr>")
            ' Four columns whose widths (55+15+15+15) add up to 100%.
            rwAllegato.Append("<td style='text-align: center; width:55%; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>N. Collaboratori</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Imponibile</b></td>")
            rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'><b>Somme a Debito</b></td>")
            rwAllegato.Append("</tr>")

            rsDebiti = New DataTable

            ' Reads every row and column of WRAG with no filter and no ORDER BY, so rows print in
            ' whatever order the database returns. Each row must supply Descrizione, N_coll,
            ' Imponibile and Debito.
            sSQL = "SELECT * FROM WRAG"

            ManageDB.Query_Select(sSQL, Main.rifCodAzienda, rsDebiti)

            Totale = 0

            '*** CICLO DEBITI **********************
            For n = 0 To rsDebiti.Rows.Count - 1

                rwAllegato.Append("<tr>")

                With rsDebiti.Rows(n)

                    rwAllegato.Append("<td style='text-align: left; width:55%; font-family: Arial; font-size: 12'>" & RTrim(.Item("Descrizione")) & "</td>")

                    ' The collaborator count is printed as stored, even when it is zero.
                    rwAllegato.Append("<td style='text-align: center; width:15%; font-family: Arial; font-size: 12'>" & .Item("N_coll") & "</td>")

                    rwAllegato.Append("<td style='text-align: right; width:15%; font-family: Arial; font-size: 12'>" & Format(.Item("Imponibile"), "N") & "</td>")

                    rwAllegato.Append("<td style='text-align: right; width:15%; font-family: Arial; font-size: 12'>" & Format(.Item("Debito"), "N") & "</td>")

                    ' Each row's Debito is added to the total; a DBNull value makes this addition
                    ' throw into the catch below.
                    Totale = Totale + .Item("Debito")

                End With

                rwAllegato.Append("</tr>")

            Next n

            rwAllegato.Append("</table>")

            rwAllegato.Append("<tr><td><br /></td></tr>")


            rwAllegato.Append("<tr>")
            ' The amount payable is the plain sum of Debito, e.g. 120.00 + 80.50 gives 200.50,
            ' since there are no credits to subtract.
            rwAllegato.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>TOTALE DA VERSARE ALL'INPGI: &nbsp;&nbsp;" & Format(Totale, "N") & "</b>")
            rwAllegato.Append("</td>")
            rwAllegato.Append("</tr>")

            rwAllegato.Append("</table></html>")

            WBAnteprima.DocumentText = rwAllegato.ToString
            WBAnteprima.Show()

        Catch ex As Exception

            ' Same logging and message as the employee routine, tagged with this routine's name.
            Call Generic.RegistraErrore(Main.rifCodAzienda, Name, "DenunciaAziendaleParasubordinati", Err.Number, Err.Description)

            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub
#End Region

End Class
