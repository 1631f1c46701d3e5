' Exports the INPGI separate-management data for the current period as an encrypted DMI file, and
' also builds the CASAGIT report HTML. cmdEsporta_Click runs the pre-print checks and lets
' frmExport set the output prefix rifFileExport. It then writes INPGI.DMI through the shared sw
' writer and EsportaGS, and prepends a 170-character header. CriptaFile compresses that file to a
' tar, encrypts it with RSA and writes a dated Criptato.txt, which is renamed to the chosen name
' with .dmi. For company codes 0996 and A377, PreparaOrganiCollegialiINPGI instead turns the plain
' INPGI.DMI into a transmission file under GetPercorsoExport, and bOkEsporta, shared by these
' steps, decides whether success is reported.
Imports System.Text
Imports System.IO

Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two guarded phases: the checks, with the wait message shown, and then the export.
    ''' Each phase has its own Try, so a failure in the checks ends the handler before frmExport
    ''' opens.
    ''' </summary>
    Private Sub cmdEsporta_Click(sender As Object, e As EventArgs) Handles cmdEsporta.Click
        Try
            Attesa("Preparazione conteggi totali")

            ' Any row in the returned table blocks the export, and the rows are handed to
            ' frmControlloTotaliStampe for display.
            objErroriPreStampe = ControlliPreStampe(rifIDPeriodo)

            ' APERTURA SCHERMO DI 'CONTROLLO RISULTATI STAMPE' SE CI SONO ERRORI 
            If objErroriPreStampe.Rows.Count > 0 Then
                MessageBox.Show("Sono state riscontrate alcune anomalie" & vbLf & "L'esportazione non sarà consentita.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Stop)
                frmControlloTotaliStampe.ShowForm(objErroriPreStampe)
                Exit Sub
            End If

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Name, "cmdEsporta_Click - Fase di controllo", Err().Number, Err().Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            ' Finally also runs on the Exit Sub paths above, so the wait message is cleared on
            ' every outcome of the checks.
            Attesa("")
        End Try

        '-------------Parte Export-----------------
        frmExport.ShowDialog()

        ' rifFileExport is used as a path prefix, with names appended directly: "C:\Out\Ditta"
        ' gives "C:\Out\DittaINPGI.DMI". If it is empty, nothing is exported.
        If rifFileExport = "" Then Exit Sub

        Try
            Dim sNomeFile As String

            Dim iGenerati As Integer
            Dim objRecordset As DataTable

            iGenerati = 0

            bOkEsporta = True

            objRecordset = New DataTable
            sSQL = "SELECT id_Compenso "
            sSQL = sSQL & "From WCOMP "
            ' The row count only decides whether anything is exported. A period whose rows all
            ' have Compenso + m_Infortuni of zero or less gets the information message and no
            ' file.
            sSQL = sSQL & "Where (WCOMP.Compenso + WCOMP.m_Infortuni) > 0 and WCOMP.ID_Periodo = " & rifIDPeriodo

            Query_Select(sSQL, rifCodAzienda, objRecordset)
            iGenerati = objRecordset.Rows.Count
            If iGenerati = 0 Then
                MessageBox.Show("INPGI-Gestione separata: Non risultano informazioni da esportare", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If iGenerati > 0 Then
                ' sw is a form field. It is opened before EsportaGS runs and closed on both
                ' outcomes, so the file is flushed before AggiungiPrimaRiga works on the same
                ' path. If EsportaGS returns 0, the export stops with no message from this
                ' handler.
                sw = New StreamWriter(rifFileExport & "INPGI.DMI")

                If EsportaGS() = 0 Then bOkEsporta = False
                If bOkEsporta = False Then
                    sw.Close()
                    Attesa("")
                    Exit Sub
                Else
                    sw.Close()
                End If
            End If

            ' Takes the file-name part of the prefix: "C:\Out\Ditta" gives "Ditta", which later
            ' becomes the final name with ".dmi".
            sNomeFile = rifFileExport.Substring(rifFileExport.LastIndexOf("\") + 1)

            If bOkEsporta = False Then
                sw.Close()
                Attesa("")
                Exit Sub
            End If

            '--INTESTAZIONE FILE INPGI.DMI '----------------------------------------------------
            Dim sTipoRecord As String
            ' The header is built from fixed-width fields: a 16-character fiscal code and a
            ' 16-character VAT number, space fillers, AppVersion, the year with the two-character
            ' month (twice), the company code and 17 zeros. It becomes the first line with a
            ' stated width of 170, the same line length that PreparaOrganiCollegialiINPGI checks.
            sTipoRecord = "101"
            sTipoRecord = sTipoRecord & lPad(Trim(getCodFiscale()), 16)
            sTipoRecord = sTipoRecord & lPad(Trim(getPIVA()), 16)

            sTipoRecord = sTipoRecord & Space(54)
            sTipoRecord = sTipoRecord & AppVersion
            sTipoRecord = sTipoRecord & "IPGI1"
            sTipoRecord = sTipoRecord & Space(10)
            sTipoRecord = sTipoRecord & rifUltimoAnno & zPad(rifUltimoMese, 2)
            sTipoRecord = sTipoRecord & Space(22)
            sTipoRecord = sTipoRecord & rifCodAzienda
            sTipoRecord = sTipoRecord & Space(3)
            sTipoRecord = sTipoRecord & rifUltimoAnno & zPad(rifUltimoMese, 2)
            sTipoRecord = sTipoRecord & strReplica("0", 17)

            Dim sMsgErrore As String
            Dim sPathDestinazione As String
            Dim sFNCrypt As String

            Dim sFinalFileName As String : Dim sCriptato As String
            Dim bConvBase64 As Boolean

            Try
                sMsgErrore = ""
                Attesa("Codifica file")

                sPathDestinazione = rifFileExport
                ' This is the folder of the prefix with a trailing backslash. CriptaFile puts its
                ' tar and Criptato.txt files there.
                sPathDestinazione = sPathDestinazione.Substring(0, sPathDestinazione.LastIndexOf("\")) & "\"
                sFinalFileName = sNomeFile
                bConvBase64 = False

                bConvBase64 = True
                Dim zCrypter As New RSAEncryption

                zCrypter.AggiungiPrimaRiga(rifFileExport & "INPGI.DMI", sTipoRecord, 170)
                ' The arguments set line length 170, base64 on, MD5 off, type INPGI (which names
                ' DaCriptareINPGI.tar), 1024-bit RSA, and first-line handling on without creating
                ' a new first line. CriptaFile therefore takes back the header just added, through
                ' EstraiPrimaRiga.
                sCriptato = Me.CriptaFile(rifFileExport & "INPGI.DMI", 170, True, sPathDestinazione, False, "INPGI", 1024, 170, True, False)

                sFNCrypt = ""
                ' RenameFile takes a bare name and keeps the folder of sCriptato. For example,
                ' "C:\Out\Ditta" gives "C:\Out\Ditta.dmi". It throws if that file already exists,
                ' so frmExport asks to delete it before a repeated export.
                FileIO.FileSystem.RenameFile(sCriptato, sFinalFileName & ".dmi")

                Try
                    ' For 0996 and A377, rifFileExport & ".DMI" is the path the rename just
                    ' produced, because Windows file names ignore case. So the encrypted file is
                    ' removed and the plain INPGI.DMI is kept for PreparaOrganiCollegialiINPGI.
                    ' For other codes, the plain file is removed and the renamed .dmi is the
                    ' result.
                    If rifCodAzienda <> "0996" And rifCodAzienda <> "A377" Then
                        If File.Exists(rifFileExport & "INPGI.DMI") Then
                            File.Delete(rifFileExport & "INPGI.DMI")
                        End If
                    Else
                        If File.Exists(rifFileExport & ".DMI") Then
                            File.Delete(rifFileExport & ".DMI")
                        End If
                        ' Any exception thrown by PreparaOrganiCollegialiINPGI, including the one
                        ' it rethrows after its own error box, lands in the cleanup Catch below.
                        ' It is logged there, and the success message is not shown.
                        PreparaOrganiCollegialiINPGI(rifFileExport & "INPGI.DMI")
                    End If

                    ' Other intermediate names under the same prefix and folder are removed when
                    ' present. The Exists checks skip missing files.
                    If File.Exists(rifFileExport & "CASAGIT.DMI") Then
                        File.Delete(rifFileExport & "CASAGIT.DMI")
                    End If
                    If File.Exists(rifFileExport & "INPGI_copy.DMI") Then
                        File.Delete(rifFileExport & "INPGI_copy.DMI")
                    End If
                    If File.Exists(rifFileExport & "CASAGIT_copy.DMI") Then
                        File.Delete(rifFileExport & "CASAGIT_copy.DMI")
                    End If
                    If File.Exists(sCriptato) Then
                        File.Delete(sCriptato)
                    End If
                    If File.Exists(sFNCrypt) Then
                        File.Delete(sFNCrypt)
                    End If
                    If File.Exists(sPathDestinazione & "DaCriptareINPGI.tar") Then
                        File.Delete(sPathDestinazione & "DaCriptareINPGI.tar")
                    End If
                    If File.Exists(sPathDestinazione & "DaCriptareCASAGIT.tar") Then
                        File.Delete(sPathDestinazione & "DaCriptareCASAGIT.tar")
                    End If


                Catch exx As Exception
                    ' A cleanup failure is logged but shows no error box. Its only visible effect
                    ' is that the success message is suppressed.
                    RegistraErrore(rifCodAzienda, Name, "cmdEsporta_Click - Cancellazione File Dopo Crypt RSA", Err().Number, Err().Description)
                    bOkEsporta = False

                End Try
                ' The nested Try above means this is reached even when cleanup failed, so the flag
                ' decides.
                If bOkEsporta Then MessageBox.Show("La procedura di export è terminata correttamente.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)


            Catch ex As Exception
                ' Failures while adding the header, encrypting or renaming end here. Cleanup has
                ' not run yet, so the plain INPGI.DMI and any tar file stay on disk.
                RegistraErrore(rifCodAzienda, Name, "cmdEsporta_Click - Crypt RSA", Err().Number, Err().Description)
                MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            Finally
                Attesa("")
            End Try

        Catch ex As Exception
            ' Catches failures from the query through the header build, which lie outside the
            ' encryption Try.
            RegistraErrore(rifCodAzienda, Name, "cmdEsporta_Click", Err().Number, Err().Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Returns the HTML page. After an error it logs and shows a box, then returns Nothing, so
    ''' callers never get a partial page.
    ''' </summary>
    Private Function DenunciaAziendaleCasagit(ByVal sPeriodoStampa As String, ByVal sMD5 As String) As String
        Try
            Dim StrHTML As StringBuilder
            StrHTML = New StringBuilder()

            StrHTML.Append("<html><title>SYNEZA - Denuncia Aziendale Casagit</title><table style='width: 100%; text-align: center' cellpadding='2'>")
            StrHTML.Append(GetIntestazioneStampeCASAGIT)

            StrHTML.Append("<tr><td><br /></td></tr>")

            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>" & rifRagSocAzienda & " [" & rifCodAzienda & "]</b>")
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")

            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><i>periodo di denuncia: " & sPeriodoStampa & "</i>")
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")

            StrHTML.Append("<tr><td><br /></td></tr>")

            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'><b>Contributi CASAGIT</b>")
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")
            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>")

            StrHTML.Append("<table border='1' style='width: 100%;'>")
            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Descrizione</b></td>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>N. Dipendenti</b></td>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Imponibile</b></td>")
            StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'><b>Somme a Debito</b></td>")
            StrHTML.Append("</tr>")

            Dim objRagTable As DataTable = New DataTable
            Dim sSQL As String
            Dim row As DataRow
            Dim i As Integer
            Dim dTotaleDebito As Double

            ' Every WRAG row becomes one table row; no period filter is applied here.
            sSQL = "SELECT * FROM WRAG"

            Query_Select(sSQL, rifCodAzienda, objRagTable)

            dTotaleDebito = 0

            ' Debito is summed across the rows. For example, debits of 120.50 and 79.50 give a
            ' total of 200.00, printed with the "N" format of the current culture.
            For i = 0 To objRagTable.Rows.Count - 1
                StrHTML.Append("<tr>")
                row = objRagTable.Rows(i)

                StrHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 12'>" & RTrim(row("Descrizione")) & "</td>")
                StrHTML.Append("<td style='text-align: center; font-family: Arial; font-size: 12'>" & row("N_coll") & "</td>")
                StrHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(row("Imponibile"), "N") & "</td>")
                StrHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'>" & Format(row("Debito"), "N") & "</td>")
                dTotaleDebito = dTotaleDebito + row("Debito")

                row = Nothing

                StrHTML.Append("</tr>")

            Next i

            StrHTML.Append("</table>")
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")
            StrHTML.Append("<tr><td><br /></td></tr>")
            StrHTML.Append("<tr>")
            StrHTML.Append("<td style='text-align: right; font-family: Arial; font-size: 12'><b>TOTALE DA VERSARE A CASAGIT: &nbsp;&nbsp;" & Format(dTotaleDebito, "N") & "</b>")
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")

            StrHTML.Append("<tr>")
            ' sMD5 is placed at the foot of the page exactly as the caller passes it.
            StrHTML.Append("<td style='text-align: left; font-family: Arial; font-size: 10'>" & sMD5)
            StrHTML.Append("</td>")
            StrHTML.Append("</tr>")

            StrHTML.Append("</table></html>")

            DenunciaAziendaleCasagit = StrHTML.ToString

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Name, "DenunciaAziendaleCasagit", Err().Number, Err().Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns only table rows, so the caller must supply the surrounding table tag.
    ''' </summary>
    Private Function GetIntestazioneStampeCASAGIT() As String
        Dim StrHTML As New StringBuilder

        StrHTML.Append("<tr>")
        StrHTML.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 18'><b>CASAGIT</b>")
        StrHTML.Append("</td>")
        StrHTML.Append("</tr>")
        StrHTML.Append("<tr>")
        StrHTML.Append("<td style='text-align: center; text-decoration: overline; font-family: Book Antiqua; font-size: 14'>Cassa Autonoma di Assistenza Integrativa dei Giornalisti Italiani")
        StrHTML.Append("</td>")
        StrHTML.Append("</tr>")
        StrHTML.Append("<tr>")
        StrHTML.Append("<td style='text-align: center; font-family: Book Antiqua; font-size: 14'><i>''Angiolo Berti''</i>")
        StrHTML.Append("</td>")
        StrHTML.Append("</tr>")

        Return StrHTML.ToString
    End Function

    ''' <summary>
    ''' Reads the given file twice: once to count its lines, then again to copy them into a new
    ''' transmission file after a header line that carries that count. On the normal path the source
    ''' file is deleted at the end. If a line check fails, the new file is deleted and bOkEsporta is
    ''' cleared.
    ''' </summary>
    Private Sub PreparaOrganiCollegialiINPGI(ByVal sNomeFile As String)
        Dim FF As Integer : Dim Line As String : Dim iTotRecord As Integer

        Try
            ' If opening fails, the error box is shown but execution goes on. The read loop below
            ' then fails on the unopened file number, and the outer Catch rethrows.
            FF = FreeFile()
            Try
                FileOpen(FF, sNomeFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
                iTotRecord = 0

                ' This first pass only counts lines. iTotRecord goes into the header and also
                ' marks the last line, which skips the checks.
                While Not EOF(FF)
                    Line = LineInput(FF)
                    iTotRecord = iTotRecord + 1
                End While
                FileClose(FF)

                FF = FreeFile()

                FileOpen(FF, sNomeFile, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)

            Catch ex As Exception
                MessageBox.Show("File selezionato non corretto.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                FileClose(FF)
            End Try

            Dim i As Integer
            i = 0

            Dim sMsg As String : sMsg = "" : Dim sLine As String : sLine = ""
            Dim iGiornoAnno As Integer
            Dim sCodFiscDatore As String
            Dim sCodTipoRecord As String
            sCodFiscDatore = "02430700589"
            sCodTipoRecord = ""

            ' The transmission file name is "ATGIOH1.D", then the four-digit year, the day of year
            ' through zPad to 3, ".T" and the time as HHmmss. For example, day 36 at 14:03:27
            ' gives ...D<year>036.T140327.
            sCodTipoRecord = "ATGIOH1.D"
            sCodTipoRecord = sCodTipoRecord & Strings.Left(Format(Now(), "yyyyMMddHHmmss"), 4)
            Dim dData As Date : dData = Today
            iGiornoAnno = dData.DayOfYear
            sCodTipoRecord = sCodTipoRecord & zPad(iGiornoAnno, 3)
            sCodTipoRecord = sCodTipoRecord & ".T"
            sCodTipoRecord = sCodTipoRecord & Strings.Right(Format(Now(), "yyyyMMddHHmmss"), 6)
            ' This reuses the form's sw field. The INPGI.DMI writer was already closed before this
            ' call.
            Dim sFileTrasmissione As String = GetPercorsoExport() & "\" & sCodTipoRecord
            sw = New StreamWriter(sFileTrasmissione)

            '------------------INTESTAZIONE ALLEGATO TRASMISSIONE
            sCodTipoRecord = "A              IPGI1  " & sCodFiscDatore & "     16"
            sCodTipoRecord = sCodTipoRecord & zPad(rifUltimoMese, 2)
            sCodTipoRecord = sCodTipoRecord & rifUltimoAnno
            sCodTipoRecord = sCodTipoRecord & zPad(rifUltimoAnno & zPad(rifUltimoMese, 2), 9)
            sCodTipoRecord = sCodTipoRecord & lPad("GS-INPGI" & MonthName(rifUltimoMese, False) & rifUltimoAnno & ".DMI", 30)
            sCodTipoRecord = sCodTipoRecord & zPad(iTotRecord, 6)
            sCodTipoRecord = sCodTipoRecord & lPad(Format(Now(), "yyyyMMddHHmmss"), 14)
            sCodTipoRecord = sCodTipoRecord & lPad(Format(Now(), "yyyyMMddHHmmss"), 14)
            sCodTipoRecord = sCodTipoRecord & lPad(sCodFiscDatore, 16)
            sCodTipoRecord = sCodTipoRecord & "C00"
            sCodTipoRecord = sCodTipoRecord & Space(31)
            sCodTipoRecord = sCodTipoRecord & "A"

            sw.WriteLine(sCodTipoRecord)

            ' Lets the form process pending messages before the copy loop starts.
            Application.DoEvents()

            While Not EOF(FF)
                i = i + 1
                sMsg = ""
                Try
                    sLine = LineInput(FF)
                    If i < iTotRecord Then
                        If Len(sLine) <> 170 Then
                            sMsg = "Lunghezza della riga non valida"
                            MessageBox.Show(sMsg, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit While
                        End If

                        If i = 2 Then
                            If Mid(sLine, 20, 4) <> "0996" And Mid(sLine, 20, 4) <> "A377" Then
                                sMsg = "Codice Azienda diverso da 0996 e A377"
                                MessageBox.Show(sMsg, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit While
                            End If
                        End If

                        If i <= 1 Then
                            If Mid(sLine, 148, 4) <> rifUltimoAnno Then
                                sMsg = "Anno di riferimento non valido"
                                MessageBox.Show(sMsg, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit While
                            End If

                            ' The values are compared as integers, so "04" in the file matches a
                            ' month held as 4.
                            If CInt(Mid(sLine, 152, 2)) <> CInt(rifUltimoMese) Then
                                sMsg = "Mese di riferimento non valido"
                                MessageBox.Show(sMsg, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit While
                            End If
                        End If

                    End If

                    ' Lines that passed every check that applied to them are copied unchanged.
                    If sMsg = "" Then
                        If i < iTotRecord Then
                            sw.WriteLine(sLine)
                        Else
                            sw.WriteLine(sLine)
                        End If
                    End If

                Catch ex As Exception
                    ' The outer Catch then closes FF and sw and shows its own box before
                    ' rethrowing.
                    FileClose(FF)
                    MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Throw ex
                End Try
            End While
            sw.Close()
            ' A line that failed a check leaves no partial transmission file, and the export is not
            ' reported as done.
            If sMsg <> "" Then
                File.Delete(sFileTrasmissione)
                bOkEsporta = False
            End If

            FileClose(FF)

            ' The plain source is removed whether or not the checks passed; only the exception
            ' paths leave it on disk.
            If System.IO.File.Exists(sNomeFile) Then
                System.IO.File.Delete(sNomeFile)
            End If

        Catch ex As Exception
            FileClose(FF)
            sw.Close()
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw ex
        End Try


    End Sub

    ''' <summary>
    ''' Returns the full path of the written Criptato.txt, choosing one of three first-line paths.
    ''' With bCreaPrimaRiga, a CASAGIT first line is built and sMD5 can be filled. With
    ''' bManageFirstLine, the existing first line is taken into sPrimaRiga along with a new file
    ''' name. Otherwise the file is used whole.
    ''' </summary>
    Private Function CriptaFile(ByVal sFileDaCriptare As String, ByVal iLineLenght As Integer, ByVal bBase64 As Boolean,
                                ByVal sPathDestination As String, ByVal bMD5 As Boolean, ByVal sFileType As String,
                                ByVal iBitStrenght As Integer, ByVal iFirstLineLenght As Integer, ByVal bManageFirstLine As Boolean,
                                ByVal bCreaPrimaRiga As Boolean, Optional ByRef sMD5 As String = "") As String
        Try

            Dim arrCifrati() As Byte
            Dim RSACrypter As New RSAEncryption
            Dim objZip As New Zip
            Dim objTFS As StringBuilder
            Dim sFinalFileName As String
            Dim sPrimaRiga As String
            Dim sNewFileName As String
            sNewFileName = ""
            sPrimaRiga = ""
            If bCreaPrimaRiga = True Then
                sPrimaRiga = RSACrypter.CreaPrimaRigaCasagit(sFileDaCriptare, iFirstLineLenght, bMD5, sNewFileName, sMD5)
            Else
                If bManageFirstLine = True Then
                    sPrimaRiga = RSACrypter.EstraiPrimaRiga(sFileDaCriptare, iFirstLineLenght, bMD5, sNewFileName)
                Else
                    sNewFileName = sFileDaCriptare
                End If
            End If

            ' The chosen file is compressed to DaCriptare<sFileType>.tar (for example
            ' DaCriptareINPGI.tar), and it is that tar which gets encrypted. It is not deleted
            ' here.
            objZip.Comprimi(sNewFileName, sPathDestination & "DaCriptare" & sFileType & ".tar")

            objTFS = New StringBuilder
            objTFS = RSACrypter.CriptaFileBinario(sPathDestination & "DaCriptare" & sFileType & ".tar", iBitStrenght, sFileType, bBase64, arrCifrati)

            ' The name uses today's date as yyyyMMdd, so a second run on the same day with the
            ' same type targets the same file name.
            sFinalFileName = sPathDestination & Format(Today, "yyyyMMdd") & "_" & sFileType & "Criptato.txt"
            RSACrypter.ScriviFileCriptato(sFinalFileName, iLineLenght, objTFS, arrCifrati, bBase64, sPrimaRiga)
            CriptaFile = sFinalFileName

        Catch ex As Exception
            ' The exception is rethrown to the caller, which logs it and shows the error box.
            Throw ex
        End Try
    End Function
End Class
