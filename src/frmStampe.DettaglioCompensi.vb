' Builds the HTML "Dettaglio Compensi" preview for this form. It writes a heading, then one block
' per person: a header row and a data row for each of their compensation rows, followed by their
' collaboration contracts. DettaglioCompensi runs one main query, then runs more queries for each
' printed row (injury months, coverage months and contracts), appending everything to a single
' StringBuilder. The layout depends on the main query's order: a person's block opens when the id
' changes and closes when the next id begins. Flags carried across loop iterations decide when the
' nested table must be closed. The finished text goes to the WBAnteprima browser control; any
' exception is logged and reported instead.
Imports System.Text

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "Funzioni INPGI"
    ''' <summary>
    ''' sPeriodoStampa is only printed as the subtitle; the rows read are chosen by the form-level
    ''' sPeriodo. The method also reads rifCodAzienda and rifRagSocAzienda from the form, and it
    ''' writes its result into WBAnteprima rather than returning it.
    ''' </summary>
    Private Sub DettaglioCompensi(ByVal sPeriodoStampa As String)
        Try
            Dim numRec As Integer
            Dim IDDip As Long
            Dim Riga As Long
            Dim TabellaTemp As DataTable
            Dim strSQL As String
            Dim sTable As StringBuilder
            Dim bPrimaVolta, bPrimaVoltaRec, bPrimaVoltaGesCli As Boolean
            Dim sNomeDip As String
            Dim numRecCop, RigaGes As Integer
            Dim TabellaGes As DataTable
            Dim TabellaMesiCop As DataTable
            Dim sMesiCop As String
            Dim numRecInf As Integer
            Dim TabellaMesiInfortuni As DataTable
            Dim sMesiInfortuni As String

            sTable = New Text.StringBuilder
            sTable.Append("<html><title>DASM - Denuncia Aziendale Parasubordinati</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            ' The shared INPGI heading is appended right after the outer table opens, so it sits
            ' inside that table like every row below.
            sTable.Append(GetIntestazioneStampeINPGI)
            sTable.Append("<tr><td><br /></td></tr>")
            sTable.Append("<tr>")
            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            sTable.Append("</td>")
            sTable.Append("</tr>")
            sTable.Append("<tr>")
            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>" & sPeriodoStampa & "</i>")
            sTable.Append("</td>")
            sTable.Append("</tr>")
            sTable.Append("<tr><td><br /></td></tr>")
            sTable.Append("<tr>")
            sTable.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Dettaglio Compensi</b>")
            sTable.Append("</td>")
            sTable.Append("</tr>")
            sTable.Append("<tr>")
            sTable.Append("<td><hr />")
            sTable.Append("</td>")
            sTable.Append("</tr>")

            TabellaTemp = New DataTable

            ' DISTINCTROW is Access SQL and drops rows the joins would otherwise duplicate. The
            ' person id is taken from DIPENDENTI, matched through the fiscal code.
            strSQL = "SELECT DISTINCTROW DIPENDENTI.id_Dipendente, WRDip.Periodo, WRDip.Compenso, WRDip.Imponibile, WRDip.Assicurato as flAssicurato, WRDip.StringaMesi, "
            ' AliG and AliA each add two rate columns into one figure: for example, 8.5 plus 0.5
            ' prints as 9.00 where the culture uses a dot.
            strSQL = strSQL & " WRDip.vALASS_D+WRDip.vALNAS_D AS AliG, WRDip.vALASS_A+WRDip.vALNAS_A AS AliA, WRDip.vALAGG_D AS AliAggG, WRDip.vALAGG_A AS AliAggA, "
            ' Qualifica comes from a correlated subquery, so a code missing from TabWQUAL yields
            ' Null instead of dropping the row.
            strSQL = strSQL & " (select Des_Qualifica from TabWQUAL where TabWQUAL.cod_qualifica=WRDip.Cod_qualifica) as Qualifica, WRDip.Nominativo, WRDip.Cod_fiscale, WRDip.Riga, WRDip.m_Infortuni, WRDip.c_Infortuni, WRDip.idCompenso "
            ' Both joins are inner, so a WRDip row is left out when its fiscal code has no
            ' DIPENDENTI entry or its person has no WCOMP row.
            strSQL = strSQL & " FROM (WRDip INNER JOIN DIPENDENTI ON WRDip.Cod_fiscale = DIPENDENTI.Cod_fiscale) INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente "

            ' TOTALI in any casing removes the period filter, listing every period of every
            ' person.
            If UCase(sPeriodo) <> "TOTALI" Then
                ' Single quotes are doubled so the period value stays inside the SQL string
                ' literal. Both branches read only rows whose tRec is 'C'.
                strSQL = strSQL & " WHERE Periodo='" & Replace(sPeriodo, "'", "''") & "' AND WRDip.tRec = 'C' "
            Else
                strSQL = strSQL & " WHERE WRDip.tRec = 'C' "
            End If

            ' Ordering by name and id, then period, keeps one person's rows together (also when two
            ' share a name), which the person grouping in the loop relies on.
            strSQL = strSQL & " order by nominativo, DIPENDENTI.id_Dipendente, WRDip.Periodo "

            ' The results are read from TabellaTemp afterwards; the company code is passed along
            ' with the SQL.
            Query_Select(strSQL, rifCodAzienda, TabellaTemp)

            ' IDDip 0 means no person seen yet, so no closing tags are written before the first
            ' block. Riga 0 means no row printed yet for the current person.
            IDDip = 0
            Riga = 0

            For numRec = 0 To TabellaTemp.Rows.Count - 1
                ' bPrimaVoltaRec is true only on a person's first row and decides whether the
                ' nested table for their rows must be opened.
                bPrimaVoltaRec = False
                If TabellaTemp.Rows(numRec)("ID_Dipendente") <> IDDip Then
                    Riga = 0
                    bPrimaVolta = False
                    bPrimaVoltaRec = True

                    ' Closes the previous person's table, opened below; this is skipped for the
                    ' first person.
                    If IDDip <> 0 Then
                        sTable.Append("</table>")
                        sTable.Append("</td>")
                        sTable.Append("</tr>")
                        sTable.Append("<tr>")
                        sTable.Append("<td><hr />")
                        sTable.Append("</td>")
                        sTable.Append("</tr>")
                    End If

                    ' The new id is stored before the name row is written, so the closing check at
                    ' the end of this iteration compares the next row against this person.
                    IDDip = TabellaTemp.Rows(numRec)("ID_Dipendente")

                    ' RTrim strips trailing spaces so the bold name carries no padding.
                    sNomeDip = RTrim(TabellaTemp.Rows(numRec)("Nominativo"))

                    sTable.Append("<tr>")
                    sTable.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")
                    sTable.Append("<table border='0' style='width: 100%;'>")
                    sTable.Append("<tr>")
                    sTable.Append("<td style='text-align: left; width:40%; font-family: Arial; font-size: 12'><b>" & sNomeDip & "</b></td>")
                    sTable.Append("<td style='text-align: left; font-family: Arial; font-size: 11'>" & TabellaTemp.Rows(numRec)("Cod_Fiscale") & "</td>")
                    sTable.Append("</tr>")
                End If

                bPrimaVoltaGesCli = False
                ' A row with a null Riga prints nothing of its own; it only matters for the
                ' closing check at the end of the previous iteration.
                If Not TabellaTemp.Rows(numRec).IsNull("Riga") Then
                    ' Consecutive rows with the same Riga, such as repeats from the joins, are
                    ' printed once. Because Riga was reset to 0 for a new person, that person's
                    ' first non-null Riga counts as new unless it is itself 0.
                    If Riga <> TabellaTemp.Rows(numRec)("Riga") Then
                        bPrimaVoltaGesCli = True
                        Riga = TabellaTemp.Rows(numRec)("Riga")

                        If bPrimaVoltaRec = True Then
                            bPrimaVolta = True
                            sTable.Append("<tr>")
                            sTable.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>")
                            sTable.Append("<table border='0' style='width: 100%;'>")
                        End If

                        ' The column header is written again before every printed row, so a person
                        ' with Riga 1 and Riga 2 gets two header-and-data pairs in the same nested
                        ' table.
                        sTable.Append("<tr>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Periodo</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Compenso</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Imponibile</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Aliquota Giornalista</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Aliquota Azienda</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Aliquota agg. Giornalista</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Aliquota agg. Azienda</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Contributo Infortuni</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Periodi assicurati</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Qualifica</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Assicurato</b></td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 11'><b>Periodi lavorati</b></td>")
                        sTable.Append("</tr>")

                        sTable.Append("<tr>")
                        ' Periodo is printed as read, in bold, with no formatting.
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'><b>" & TabellaTemp.Rows(numRec)("Periodo") & "</b></td>")
                        ' A Null amount prints as 0; a negative one (a correction) keeps its sign.
                        ' "N" uses the current culture's separators and two decimals.
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(IIf(TabellaTemp.Rows(numRec).IsNull("Compenso"), 0, TabellaTemp.Rows(numRec)("Compenso")), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(IIf(TabellaTemp.Rows(numRec).IsNull("Imponibile"), 0, TabellaTemp.Rows(numRec)("Imponibile")), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(TabellaTemp.Rows(numRec)("AliG"), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(TabellaTemp.Rows(numRec)("AliA"), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(TabellaTemp.Rows(numRec)("AliAggG"), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(TabellaTemp.Rows(numRec)("AliAggA"), "N") & "</td>")
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & Format(TabellaTemp.Rows(numRec)("c_Infortuni"), "N") & "</td>")

                        'SETTAGGIO DEL MESE DELL'INFORTUNIO E DELL'ANNO
                        If TabellaTemp.Rows(numRec)("c_Infortuni") > 0 Then
                            ' Injury months are fetched only when the injury contribution is
                            ' positive; otherwise the cell stays empty. idCompenso is joined into
                            ' the SQL as a bare number, without quotes.
                            strSQL = "SELECT Mese_inf, Anno_inf FROM WMESII WHERE ID_Compenso=" & TabellaTemp.Rows(numRec)("idCompenso")
                            TabellaMesiInfortuni = New DataTable
                            Query_Select(strSQL, rifCodAzienda, TabellaMesiInfortuni)

                            ' Each row adds "mese/anno " with a trailing space that the RTrim
                            ' below removes, so two rows give "mese/anno mese/anno" and no rows
                            ' give an empty cell.
                            sMesiInfortuni = ""
                            For numRecInf = 0 To TabellaMesiInfortuni.Rows.Count - 1
                                sMesiInfortuni = sMesiInfortuni & TabellaMesiInfortuni.Rows(numRecInf)("Mese_inf") & "/" & TabellaMesiInfortuni.Rows(numRecInf)("Anno_inf") & " "
                            Next
                            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RTrim(sMesiInfortuni) & "</td>")
                        Else
                            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'></td>")
                        End If

                        'QUALIFICA
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RTrim(TabellaTemp.Rows(numRec)("Qualifica")) & Space(50 - Len(RTrim(TabellaTemp.Rows(numRec)("Qualifica")))) & "</td>")

                        'ASSICURATO
                        If TabellaTemp.Rows(numRec)("flAssicurato") = -1 Then
                            ' Access stores a true Yes/No value as -1, so only that value prints
                            ' SI; 0 or any other value prints NO.
                            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>SI</td>")
                        Else
                            sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>NO</td>")
                        End If

                        'MESI DI COPERTURA
                        strSQL = "SELECT Mese_Cop, Anno_Cop FROM WMESIC WHERE ID_Compenso=" & TabellaTemp.Rows(numRec)("idCompenso")
                        ' Unlike the injury months, coverage months are always queried. The list
                        ' is built the same way, and an empty result leaves the cell blank.
                        TabellaMesiCop = New DataTable
                        Query_Select(strSQL, rifCodAzienda, TabellaMesiCop)

                        sMesiCop = ""
                        For numRecCop = 0 To TabellaMesiCop.Rows.Count - 1
                            sMesiCop = sMesiCop & TabellaMesiCop.Rows(numRecCop)("Mese_Cop") & "/" & TabellaMesiCop.Rows(numRecCop)("Anno_Cop") & " "
                        Next
                        sTable.Append("<td style='text-align: center; font-family: Arial; font-size: 10'>" & RTrim(sMesiCop) & "</td>")

                        sTable.Append("</tr>")

                        ' cerco i contratti
                        strSQL = "SELECT EVENTI_GS.*, TAB_EVENTIGS.Cod_evento, TAB_EVENTIGS.Des_evento "
                        ' The left join keeps events that have no matching TAB_EVENTIGS entry;
                        ' their description is then empty. cDate makes the rows follow the start
                        ' date as a date rather than as text.
                        strSQL = strSQL & "FROM EVENTI_GS LEFT JOIN TAB_EVENTIGS ON EVENTI_GS.Cod_evento = TAB_EVENTIGS.Cod_evento "
                        strSQL = strSQL & "WHERE(((EVENTI_GS.Id_Dipendente) = " & TabellaTemp.Rows(numRec)("id_dipendente") & ")) "
                        strSQL = strSQL & "ORDER BY cDate(EVENTI_GS.Data_inizio_c)"

                        ' This query runs for every new Riga, so a person with several printed
                        ' rows gets the same contract list repeated after each of them.
                        TabellaGes = New DataTable
                        Query_Select(strSQL, rifCodAzienda, TabellaGes)

                        RigaGes = 0

                        Dim sContratti As String
                        sContratti = ""

                        ' Each contract gets its own small table, and only the first carries the
                        ' title; an empty result writes nothing.
                        For RigaGes = 0 To TabellaGes.Rows.Count - 1
                            sTable.Append("<table>")
                            If RigaGes = 0 Then
                                sTable.Append("<tr>")
                                sTable.Append("<td style='text-align: left; width:80%; font-family: Arial; font-size: 11'><b>Contratti di collaborazione</b></td>")
                                sTable.Append("</tr>")
                            End If
                            sTable.Append("<td style='text-align: left; width:80%; font-family: Arial; font-size: 10'></td>")
                            sTable.Append("<tr>")
                            ' Any TipoImpiego other than "D", or none, is shown as permanent. The "fine"
                            ' labels appear only when the date field is not empty; a null field
                            ' gives an empty string, so its label is left out.
                            sContratti = IIf(TabellaGes.Rows(RigaGes)("TipoImpiego").ToString = "D", "Tempo determinato:", "Tempo indeterminato:") _
                                & "   inizio  " & TabellaGes.Rows(RigaGes)("Data_inizio_c") & "   " _
                                & IIf(TabellaGes.Rows(RigaGes)("Data_fine_c").ToString.Length > 0, "fine  ", "") & TabellaGes.Rows(RigaGes)("Data_fine_c") & "   " _
                                & IIf(TabellaGes.Rows(RigaGes)("Data_fine_a").ToString.Length > 0, "fine anticipata  ", "") & TabellaGes.Rows(RigaGes)("Data_fine_a") & " " & TabellaGes.Rows(RigaGes)("Des_evento")
                            sTable.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & RTrim(sContratti) & "</td>")
                            sTable.Append("</tr>")
                            sTable.Append("</td>")
                            sTable.Append("</table>")
                        Next
                    End If
                End If

                ' The inner table, opened only when bPrimaVolta is set, is closed once: when this is
                ' the last row, when the next row has a null Riga, or when the next row belongs to
                ' another person.
                If bPrimaVolta = True Then
                    ' On the last row the flag is not cleared, since the loop ends here anyway.
                    If numRec + 1 = TabellaTemp.Rows.Count Then
                        sTable.Append("</table>")
                        sTable.Append("</td>")
                        sTable.Append("</tr>")
                    Else
                        If TabellaTemp.Rows(numRec + 1).IsNull("Riga") Then
                            sTable.Append("</table>")
                            sTable.Append("</td>")
                            sTable.Append("</tr>")
                            bPrimaVolta = False
                        Else
                            If TabellaTemp.Rows(numRec + 1)("ID_Dipendente") <> IDDip Then
                                sTable.Append("</table>")
                                sTable.Append("</td>")
                                sTable.Append("</tr>")
                                bPrimaVolta = False
                            End If
                        End If
                    End If
                End If
            Next
            ' Closes the outer table opened at the start and ends the document.
            sTable.Append("</table></html>")

            ' Setting DocumentText loads the HTML into the browser control. This line runs only if
            ' the whole build succeeded, so a failure leaves the control's previous content
            ' unchanged.
            WBAnteprima.DocumentText = sTable.ToString
            WBAnteprima.Show()
        Catch ex As Exception
            ' Any error from the queries or the formatting lands here. It is logged with the
            ' company code, the form name and the method name, and then a generic message is
            ' shown.
            RegistraErrore(rifCodAzienda, Me.Name, "DettaglioCompensi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
