' Builds the form's reports as HTML in the WBAnteprima browser control, then shows the print
' preview or saves the report as a PDF. Stampa is the central step: it derives a title from
' sPeriodo, rifUltimoMese and rifUltimoAnno, then picks a report builder from iCategoriaStampa and
' the checked opbStampa option. The option handlers rebuild the preview as soon as an option turns
' on, and cmdStampa_Click rebuilds it again before printing or exporting. GeneraStampaPDF reads
' back WBAnteprima.DocumentText, so a report must have been built first. Data reaches the builders
' through shared fields such as rifIDPeriodo, IdDipendente, rifCodAzienda, rifTitoloStampa and
' rifFileStampaPDF.
Imports System.IO

Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

#Region "Dichiarazioni"

#End Region

#Region "Lettera cessazione art.38"
    ''' <summary>
    ''' Builds the Art. 3 ter declaration for employee IdDipendente in period rifIDPeriodo and loads
    ''' it into WBAnteprima. It reads one row of personal data, the taxable amount and the yearly
    ''' amount, and computes the 1% contribution on the excess. Any exception, including an empty
    ''' query result, is logged through RegistraErrore and reported with a message box. The builder
    ''' ignores the title that Stampa computes.
    ''' </summary>
    Private Sub LetteraCessazione()
        Try
            Dim contrTotale As Double

            Dim sLetteraCessazione As System.Text.StringBuilder
            Dim TabInfo As DataTable
            Dim StrSQL As String

            Dim sRientro As String

            ' Ten non-breaking spaces make one indent unit, because HTML collapses plain spaces.
            ' Deeper lines repeat it three times.
            sRientro = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"

            sLetteraCessazione = New System.Text.StringBuilder
            ' The whole letter is one full-width table. Most rows use colspan='2' so they span
            ' both cells of the two-column signature rows at the end.
            sLetteraCessazione.Append("<html><title></title><table style='width: 100%; text-align: center' cellpadding='2'>")

            ' If the user declines the company header, three blank rows take its place.
            If MessageBox.Show("Si desidera stampare l'intestazione dell'azienda?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                sLetteraCessazione.Append(GetIntestazioneAzienda())
            Else
                ' The pieces concatenate to the same blank row "<tr><td><br /></td></tr>" used
                ' throughout as vertical spacing.
                sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
                sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
                sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            End If

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")

            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: center; text-decoration: underline; font-family: Arial; font-size: 14'>DICHIARAZIONE")
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: center; font-family: Arial; font-size: 12'><b>Oggetto: Art. 3 ter Legge 438/92</b>")
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: center; font-family: Arial; font-size: 12'><b>Contributo aggiuntivo 1% per I.V.S.</b>")
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")

            TabInfo = New DataTable
            ' One query returns the employee's name, birth data, sex, fiscal code and end date,
            ' plus two subquery amounts. The FROM/WHERE part restricts it to this employee and
            ' period and links each retribuzione to its event, so Data_fine comes from Eventi.
            StrSQL = "SELECT Nome + ' ' + Cognome as Nominativo, " &
                "Loc_nascita + ' (' + Prov_nascita + ')' as LuogoNascita,  "
            ' Imponibile is the stored TotaleImponibile for this period and employee plus the sum
            ' of this period's retribuzioni whose Anno_Comp is rifUltimoAnno. A missing history
            ' row or no pay rows of that year counts as 0, so the sum is never NULL.
            StrSQL = StrSQL & " Data_nascita, Cod_fiscale, Sesso, Eventi.Data_fine " &
                    " ,((select IIf(Sum(TotaleImponibile) Is Null, 0, Sum(TotaleImponibile)) FROM Storico_Dip where " &
                    " Storico_Dip.id_periodo=retribuzioni.id_periodo and storico_dip.id_dipendente=dipendenti.id_dipendente)  + " &
                    " (select IIf(sum(retribuzioni.retribuzione) Is Null, 0, sum(retribuzioni.retribuzione)) FROM retribuzioni where " &
                    " retribuzioni.id_periodo=" & rifIDPeriodo & " and id_dipendente=" & IdDipendente & " and "
            StrSQL = StrSQL & " Anno_Comp=" & rifUltimoAnno & ")) as Imponibile "
            ' ImponibileAnnuo is the single Imponibile_Annuo value stored in TAB_L43892 for
            ' rifUltimoAnno. It is compared with Imponibile below.
            StrSQL = StrSQL & " ,(select Imponibile_Annuo FROM TAB_L43892 where Anno_rif=" & rifUltimoAnno & ") as ImponibileAnnuo "
            StrSQL = StrSQL & " FROM DIPENDENTI, RETRIBUZIONI, EVENTI WHERE DIPENDENTI.ID_Dipendente=" & IdDipendente
            StrSQL = StrSQL & " AND Retribuzioni.ID_periodo=" & rifIDPeriodo
            StrSQL = StrSQL & " AND DIPENDENTI.id_dipendente=RETRIBUZIONI.id_dipendente "
            StrSQL = StrSQL & " AND Retribuzioni.id_retribuzione=Eventi.ID_Retribuzione "
            ' Only Rows(0) is read afterwards. If the join yields several rows, the first supplies
            ' Data_fine. If it yields none, Rows(0) throws and the Catch handles it.
            Query_Select(StrSQL, rifCodAzienda, TabInfo)

            'calcolo l'imponibile annuo
            contrTotale = 0
            ' The contribution is 1% of the part of Imponibile above ImponibileAnnuo, and it stays
            ' 0 when Imponibile is equal or lower. Example: Imponibile 50,000 and ImponibileAnnuo
            ' 46,000 give (50,000 - 46,000) / 100 = 40.
            If TabInfo.Rows(0).Item("Imponibile") > TabInfo.Rows(0).Item("ImponibileAnnuo") Then
                contrTotale = (TabInfo.Rows(0).Item("Imponibile") - TabInfo.Rows(0).Item("ImponibileAnnuo")) / 100
            End If

            sLetteraCessazione.Append("<tr>")
            ' Sesso "M" selects the masculine title. Any other value, including an empty one,
            ' gives the feminine form.
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & "Si dichiara che " & _
                                       IIf(TabInfo.Rows(0).Item("Sesso") = "M", "il Signor", "la Signora") & "</td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & sRientro & sRientro & "<b>" & TabInfo.Rows(0).Item("Nominativo") & "</b></td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr>")
            ' The same Sesso test chooses "nato" or "nata". Data_Nascita is converted to text by
            ' plain concatenation, so its format follows the current culture.
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & sRientro & sRientro & _
                                        IIf(TabInfo.Rows(0).Item("Sesso") = "M", "nato", "nata") & " a " & TabInfo.Rows(0).Item("LuogoNascita") & " il " & _
                                                                    TabInfo.Rows(0).Item("Data_Nascita") & "</td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & sRientro & sRientro & _
                                        "Codice fiscale " & TabInfo.Rows(0).Item("Cod_Fiscale") & "</td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            ' Data_Fine is the end date of the Eventi row joined to this period's retribuzione.
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & _
                                       "ha cessato il rapporto di lavoro con la nostra Azienda in data " & TabInfo.Rows(0).Item("Data_Fine") & "</td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & _
                                       "Per l'anno in corso, allo stesso, sono state assoggettate al contributo dell'1% le seguenti retribuzioni:</td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            ' The "C" format renders Imponibile as a currency amount in the current culture.
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & _
                                       sRientro & sRientro & "<b>Retribuzione totale: " & Format(TabInfo.Rows(0).Item("Imponibile"), "C") & "</b></td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr>")
            ' contrTotale uses the same currency format, so a zero contribution still prints as a
            ' zero amount.
            sLetteraCessazione.Append("<td colspan='2' style='text-align: left; font-family: Arial; font-size: 12'>" & sRientro & _
                                       sRientro & sRientro & "<b>Contributo versato: " & Format(contrTotale, "C") & "</b></td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")
            sLetteraCessazione.Append("<tr><td><br /" & ">" & "<" & "/td></tr>")

            sLetteraCessazione.Append("<tr>")
            ' The closing rows use two cells: a date line on the left and the employer's signature
            ' line on the right, each with its label in the row below.
            sLetteraCessazione.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & sRientro & "______________")
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("<td style='text-align: right; font-family: Arial; font-size: 10'>____________________________" & sRientro & sRientro)
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("</tr>")
            sLetteraCessazione.Append("<tr>")
            sLetteraCessazione.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & sRientro & sRientro & "data")
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("<td style='text-align: right; font-family: Arial; font-size: 10'>timbro e firma del datore di lavoro" & sRientro & sRientro)
            sLetteraCessazione.Append("</td>")
            sLetteraCessazione.Append("</tr>")

            sLetteraCessazione.Append("</table></html>")

            ' Setting DocumentText loads the HTML into the browser. GeneraStampaPDF later writes
            ' this same text to disk for conversion.
            WBAnteprima.DocumentText = sLetteraCessazione.ToString
            WBAnteprima.Show()
        Catch ex As Exception
            ' Err.Number and Err.Description are filled from the caught exception, so
            ' RegistraErrore receives this failure's details.
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "LetteraCessazione", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub
#End Region

#Region "Stampe"

    ''' <summary>
    ''' Computes the report title and calls the builder that matches iCategoriaStampa and the
    ''' checked option. It shows a wait message while the report is built. With no period selected
    ''' it returns at once, without the wait message.
    ''' </summary>
    Private Sub Stampa()

        If sPeriodo Is Nothing Then
            Exit Sub
        End If

        Dim sTitoloStampaDinamico As String

        ' DoEvents lets the wait message paint before the report build ties up the UI thread.
        Attesa("Preparazione anteprima di stampa")
        Application.DoEvents()

        sTitoloStampaDinamico = sPeriodo

        'Caso dell'ultimo mese deve stamparmi mesi arretrati + periodo denuncia
        If rifUltimoMese <> Nothing Then
            ' A period of "0/0" keeps its raw text as the title.
            If sTitoloStampaDinamico <> "0/0" Then

                If UCase(sTitoloStampaDinamico) <> "TOTALI" Then
                    'Caso ultimo mese= dicembre e ci sono mesi arretrati
                    If sTitoloStampaDinamico <> rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno Then
                        ' sPeriodo is read as "MM/YYYY": Substring(0, 2) gives the month and
                        ' Right(..., 4) gives the year. Example: with rifUltimoMese "3", the
                        ' period "01/<year>" differs from "03/<year>" and so produces the arrears
                        ' wording. It names the upper-cased MonthName of month 1 and then the
                        ' filing month 3.
                        sTitoloStampaDinamico = "mensilità arretrate di " & _
                                                   UCase(MonthName(sTitoloStampaDinamico.Substring(0, 2))) & " " & Microsoft.VisualBasic.Right(sTitoloStampaDinamico, 4) & " - periodo di denuncia: " & _
                                                   UCase(MonthName(rifUltimoMese)) & " " & rifUltimoAnno
                    Else
                        ' The selected period is the filing month itself, so the title names only
                        ' that month and year.
                        sTitoloStampaDinamico = "periodo di denuncia: " & _
                        UCase(MonthName(rifUltimoMese)) & " " & rifUltimoAnno
                    End If
                Else
                    ' UCase makes the match on "TOTALI" ignore case. The totals title still names
                    ' the filing month.
                    sTitoloStampaDinamico = "TOTALI DENUNCIA" & " - periodo di denuncia: " & _
                        UCase(MonthName(rifUltimoMese)) & " " & rifUltimoAnno
                End If
            End If
        End If


        ' Reset before every dispatch so no value from an earlier build carries into this one.
        rifStampaL17820 = False

        'DIPENDENTI
        If iCategoriaStampa = 1 Then
            ' For category 1, each option selects one report, and the first checked option wins.
            If opbStampa1.Checked Then
                DenunciaAziendaleDipendenti(sTitoloStampaDinamico)

            ElseIf opbStampa2.Checked Then
                DettaglioRetribuzioniDipendenti(sTitoloStampaDinamico)

            ElseIf opbStampa3.Checked Then
                RiepilogoF24(sTitoloStampaDinamico)

            ElseIf opbStampa4.Checked Then
                ConguaglioContributoAggiuntivo(sTitoloStampaDinamico)

            ElseIf opbStampa5.Checked Then
                ' Option 5 produces a different report depending on whether IsAziendaRai returns
                ' True.
                If Generic.IsAziendaRai() Then
                    DifferenzeRetribuzioni()
                Else
                    DettaglioIntegrazioniSalariali(sTitoloStampaDinamico)
                End If
            ElseIf opbStampa6.Checked Then
                DifferenzeInfortuni()
            ElseIf opbStampa7.Checked Then
                DifferenzeFondoPerequativo()
            ElseIf opbStampa8.Checked Then
                DifferenzeSgraviL190()

            End If
            'PARASUBORDINATI
        ElseIf iCategoriaStampa = 2 Then

            ' Category 2 reuses RiepilogoF24 for option 3, as category 1 does.
            If opbStampa1.Checked Then
                DenunciaAziendaleParasubordinati(sTitoloStampaDinamico)
            ElseIf opbStampa2.Checked Then
                DettaglioCompensi(sTitoloStampaDinamico)
            ElseIf opbStampa3.Checked Then
                RiepilogoF24(sTitoloStampaDinamico)
            ElseIf opbStampa4.Checked Then

            End If
            'CASAGIT
        ElseIf iCategoriaStampa = 3 Then

            ' Category 3 builds reports only for options 1 and 2.
            If opbStampa1.Checked Then
                DenunciaAziendaleCasagit(sTitoloStampaDinamico)

            ElseIf opbStampa2.Checked Then
                DettaglioRetribuzioniCasagit(sTitoloStampaDinamico)

            ElseIf opbStampa3.Checked Then

            ElseIf opbStampa4.Checked Then

            End If

        ElseIf iCategoriaStampa = 4 Then
            ' These reports set their own rifTitoloStampa (the name proposed for the PDF) before
            ' building. The other reports leave it unchanged.
            rifTitoloStampa = "AnomalieDipendenti"
            AnomalieRetributive()
        ElseIf iCategoriaStampa = 5 Then
            rifTitoloStampa = "ElencoDipendenti"
            ElencoDipendenti()
        ElseIf iCategoriaStampa = 6 Then
            ContributoAggiuntivo()
        ElseIf iCategoriaStampa = 7 Then
            rifTitoloStampa = "ErroriImport"
            AnomalieImport()
        ElseIf iCategoriaStampa = 8 Then
            ' Category 8 builds the letter above, which computes its own content and ignores the
            ' title.
            LetteraCessazione()
        ElseIf iCategoriaStampa = 9 Then
            TabellaEventi()
        ElseIf iCategoriaStampa = 10 Then
            TabellaStatusEventi()
        ElseIf iCategoriaStampa = 11 Then
            TabellaStatus()
        ElseIf iCategoriaStampa = 12 Then
            TabellaQualifiche()
        ElseIf iCategoriaStampa = 13 Then
            ' Category 13 passes the request id IdRichiestaL17820 held by the form.
            RichiestaL17820(IdRichiestaL17820)
        End If

        ' Clears the wait message. If a builder throws, this line is skipped and cmdStampa_Click's
        ' handler clears the message instead.
        Attesa("")

    End Sub


    ''' <summary>
    ''' Rebuilds the current report and then prints or exports it. With chkPDF checked, frmGeneraPDF
    ''' is shown modally and is expected to set rifFileStampaPDF. An empty value skips the export;
    ''' otherwise the PDF is written to that path. Without chkPDF, the browser's own print preview
    ''' opens.
    ''' </summary>
    Private Sub cmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStampa.Click
        Try

            Stampa()

            If chkPDF.Checked = True Then
                ' The dialog's result is not read; only rifFileStampaPDF decides whether the
                ' export happens.
                frmGeneraPDF.ShowDialog()

                If rifFileStampaPDF <> "" Then
                    Attesa("Generazione file PDF")
                    ' The export is called without bApriPDF, so the new PDF is not opened
                    ' automatically.
                    GeneraStampaPDF(rifFileStampaPDF)
                    Attesa("")
                    MessageBox.Show("Operazione terminata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                ' The preview shows the document just loaded by Stampa.
                WBAnteprima.ShowPrintPreviewDialog()
            End If
        Catch ex As Exception
            Attesa("")
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "cmdStampa_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when an option turns on and when it turns off. The Checked test
    ''' limits the rebuild to the option turning on, so switching options builds one report. The
    ''' other option handlers follow the same pattern.
    ''' </summary>
    Private Sub opbStampa4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa4.CheckedChanged
        Try
            If opbStampa4.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa4_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub opbStampa3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa3.CheckedChanged
        Try
            If opbStampa3.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa3_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub opbStampa2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa2.CheckedChanged
        Try
            If opbStampa2.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa2_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub opbStampa1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa1.CheckedChanged
        Try
            If opbStampa1.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa1_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub


    Private Sub opbStampa5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa5.CheckedChanged
        Try
            If opbStampa5.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa5_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub opbStampa6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa6.CheckedChanged
        Try
            If opbStampa6.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa6_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub opbStampa7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa7.CheckedChanged
        Try
            If opbStampa7.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa7_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub


    Private Sub WBAnteprima_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WBAnteprima.DocumentCompleted

    End Sub

#Region "GeneraStampaPDF"


    ''' <summary>
    ''' Returns the label of the first checked option among options 1 to 5. GeneraStampaPDF passes
    ''' it as the PDF title.
    ''' </summary>
    Public Function getTitoloStampa() As String
        If opbStampa1.Checked Then
            Return opbStampa1.Text
        ElseIf opbStampa2.Checked Then
            Return opbStampa2.Text
        ElseIf opbStampa3.Checked Then
            Return opbStampa3.Text
        ElseIf opbStampa4.Checked Then
            Return opbStampa4.Text
        ElseIf opbStampa5.Checked Then
            Return opbStampa5.Text
        End If
    End Function


    ''' <summary>
    ''' Writes the current WBAnteprima HTML to a temporary .htm file in the Stampe folder under the
    ''' application path. PDF.ConvertHTMLtoPDF then converts it to sFilePDFName, and the temporary
    ''' file is deleted. When bApriPDF is True, the new PDF is opened.
    ''' </summary>
    Private Sub GeneraStampaPDF(ByVal sFilePDFName As String, Optional ByVal bApriPDF As Boolean = False)
        Dim intNumFile As Integer
        Dim sNomeFileHTML As String
        Dim sPath As String

        Dim objPDF As PDF
        Dim oNewProc As System.Diagnostics.ProcessStartInfo
        sPath = Generic.GetApplicationPath & "Stampe\"

        '1° creo il file htm
        sNomeFileHTML = Format(Now, "yyyyMMddHHmmss") & ".htm"
        ' FreeFile returns an unused file number for the legacy FileOpen/PrintLine/FileClose API
        ' that follows.
        intNumFile = FreeFile()
        FileOpen(intNumFile, sPath & sNomeFileHTML, OpenMode.Output, OpenAccess.Write, OpenShare.Shared)
        'scrivo dentro il testo della stampa
        PrintLine(intNumFile, WBAnteprima.DocumentText)
        FileClose(intNumFile)

        '3° trasformo l'htm in pdf
        objPDF = New PDF
        ' If the conversion throws, the temporary file is still deleted and the exception passes
        ' to the caller's handler.
        Try
            objPDF.ConvertHTMLtoPDF(sPath & sNomeFileHTML, sFilePDFName, getTitoloStampa)
        Finally
            File.Delete(sPath & sNomeFileHTML)
        End Try

        Try
            ' Opening is optional and defaults to off. Any error while starting the viewer is
            ' ignored, so the PDF stays saved.
            If bApriPDF = True Then
                oNewProc = New System.Diagnostics.ProcessStartInfo
                oNewProc.WindowStyle = ProcessWindowStyle.Normal
                oNewProc.FileName = sFilePDFName
                ' The PDF path is used as the file to start, so the PDF opens in the application
                ' associated with its type.
                System.Diagnostics.Process.Start(oNewProc)
            End If
        Catch objEx As Exception

        End Try

    End Sub
#End Region

    Private Sub frmStampe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub opbStampa8_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opbStampa8.CheckedChanged
        Try
            If opbStampa8.Checked = True Then
                Stampa()
            End If
        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "opbStampa8_CheckedChanged", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

#End Region

End Class
