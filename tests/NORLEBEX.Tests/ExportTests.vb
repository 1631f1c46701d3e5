Imports System.IO

''' <summary>
''' Esporta of Totali e Stampe: the checks before export (Main.ControlliPreStampe, the anomalies
''' dialog and its print) and the declaration file (frmExport, EsportaGS, header, gzip, RSA).
''' </summary>
Public Class ExportTests

    Private Shared Function CartellaExport() As String
        Dim sExport As String = Path.Combine(TestEnv.AppDir, "Export")
        If Directory.Exists(sExport) Then Directory.Delete(sExport, True)
        Return sExport
    End Function

    <Fact>
    Public Sub Esporta_NomeProposto0152EntroI26Caratteri()
        TestEnv.Reset()
        TestEnv.NewCompany("0152", 2024, 9)
        CartellaExport()
        Using box As New MessageBoxAnswers(), modali As New FinestreModali()
            modali.Su("frmExport", Sub(f)
                                       CType(f, frmExport).cmdAvvia.PerformClick()
                                       f.Close()
                                   End Sub)
            NORLEBEX.My.MyProject.Forms.frmExport.ShowDialog()
            Assert.Empty(box.Texts)
        End Using
        ' "normale" of a run in September is cut to the 26 characters the name allows.
        Assert.EndsWith("\Dasm0152" & MonthName(9) & "2024norma", Main.rifFileExport)
    End Sub

    <Fact>
    Public Sub Esporta_RipetutaConLoStessoNome_ChiedeESovrascrive()
        PrintsTests.PreparaCompensi("0001")
        Dim sExport As String = CartellaExport()
        Dim frm As frmTotaliStampe = NORLEBEX.My.MyProject.Forms.frmTotaliStampe
        Using box As New MessageBoxAnswers(DialogResult.OK, DialogResult.Yes), modali As New FinestreModali()
            modali.Su("frmExport", Sub(f) CType(f, frmExport).cmdAvvia.PerformClick())
            frm.Show()
            frm.cmdEsporta.PerformClick()
            frm.cmdEsporta.PerformClick()
            frm.Close()
            Assert.Equal({"La procedura di export è terminata correttamente.", "Il file risulta già presente. Si desidera sovrascriverlo?",
                          "La procedura di export è terminata correttamente."}, box.Texts.ToArray())
        End Using
        Assert.Equal({"Dasm0001" & MonthName(3) & "2024.dmi"}, Directory.GetFiles(sExport).Select(Function(f) Path.GetFileName(f)).ToArray())
    End Sub

    <Fact>
    Public Sub Esporta_FermataDalleAnomalie_ElencoEStampa()
        PrintsTests.PreparaCompensi("0001")
        ' ROSSI's pay record without months worked (check 1), VERDI's fixed-term contract without end (check 9).
        ManageDB.Query_Execute("DELETE FROM WMESIC WHERE id_Compenso = 1", "0001", True)
        ManageDB.Query_Execute("UPDATE EVENTI_GS SET TipoImpiego = 'D' WHERE Id_Dipendente = 3", "0001", True)
        Dim sExport As String = CartellaExport()
        Dim frm As frmTotaliStampe = NORLEBEX.My.MyProject.Forms.frmTotaliStampe
        Dim righe As New List(Of String)
        Dim sStampa As String = ""
        Using box As New MessageBoxAnswers(), modali As New FinestreModali()
            modali.Su("frmControlloTotaliStampe", Sub(f)
                                                      Dim dlg As frmControlloTotaliStampe = CType(f, frmControlloTotaliStampe)
                                                      For Each it As ListViewItem In dlg.lstDipendenti.Items
                                                          righe.Add(String.Join("|", it.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(4).Select(Function(si) si.Text)) & "|" & CStr(it.Tag & ""))
                                                      Next
                                                      dlg.cmdStampa.PerformClick()
                                                      dlg.cmdUscita.PerformClick()
                                                  End Sub)
            modali.Su("frmStampe", Sub(f)
                                       sStampa = CType(f, frmStampe).WBAnteprima.DocumentText
                                       CType(f, frmStampe).cmdChiudi.PerformClick()
                                   End Sub)
            frm.Show()
            frm.cmdEsporta.PerformClick()
            frm.Close()
            Assert.Equal({"Sono state riscontrate alcune anomalie" & vbLf & "L'esportazione non sarà consentita."}, box.Texts.ToArray())
        End Using
        ' Each anomaly with its message and the pay record it belongs to; the print lists them.
        Assert.Equal({"ROSSI MARIO|1|Con compensi senza periodi lavorati||1", "VERDI LUCA|0|Con Contratto a Tempo determinato senza Data fine||"}, righe.ToArray())
        Assert.Contains("Con Contratto a Tempo determinato senza Data fine", sStampa)
        Assert.Contains("ROSSI MARIO", sStampa)
        Assert.False(Directory.Exists(sExport) AndAlso Directory.GetFiles(sExport).Length > 0)

        ' Anomalies without a Nota, for company 0152 (with Matricola) and the others: all listed.
        Dim dt As System.Data.DataTable = Main.ControlliPreStampe(Main.rifIDPeriodo)
        For Each r As System.Data.DataRow In dt.Rows
            r("Nota") = DBNull.Value
        Next
        For Each sCod As String In {"0152", "0001"}
            Main.rifCodAzienda = sCod
            Dim iRighe As Integer = -1
            Using box As New MessageBoxAnswers(), modali As New FinestreModali()
                modali.Su("frmControlloTotaliStampe", Sub(f)
                                                          iRighe = CType(f, frmControlloTotaliStampe).lstDipendenti.Items.Count
                                                          CType(f, frmControlloTotaliStampe).cmdUscita.PerformClick()
                                                      End Sub)
                NORLEBEX.My.MyProject.Forms.frmControlloTotaliStampe.ShowForm(dt)
                Assert.Empty(box.Texts)
            End Using
            Assert.Equal(2, iRighe)
        Next
        Main.rifCodAzienda = "0001"
    End Sub

    <Fact>
    Public Sub Esporta_FileCriptatoConRecordDiTestaERecordDeiCompensi()
        ' Company 0996 also keeps the plain records, in the transmission file ATGIOH1.* of the board members.
        PrintsTests.PreparaCompensi("0996")
        Assert.False(Generic.IsInvalidDbRegistro())
        ' A company address over its 30 characters and a town over its 25.
        ManageDB.Query_Execute("UPDATE AZIENDA SET Indirizzo = 'Via Giuseppe Garibaldi 123 scala B', Cap = '00100', Localita = 'San Giovanni in Marignano Alto'", "0996", True)
        Dim sExport As String = CartellaExport()
        Dim frm As frmTotaliStampe = NORLEBEX.My.MyProject.Forms.frmTotaliStampe
        Using box As New MessageBoxAnswers(), modali As New FinestreModali()
            modali.Su("frmExport", Sub(f) CType(f, frmExport).cmdAvvia.PerformClick())
            frm.Show()
            frm.cmdEsporta.PerformClick()
            frm.Close()
            Assert.Equal({"La procedura di export è terminata correttamente."}, box.Texts.ToArray())
        End Using

        Dim sNome As String = "Dasm0996" & MonthName(3) & "2024"
        Dim files As String() = Directory.GetFiles(sExport).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
        Assert.Equal(2, files.Length)
        Assert.StartsWith("ATGIOH1.D" & Now.Year, files(0))
        Assert.Equal(sNome & ".dmi", files(1))

        ' Header: fiscal code and VAT number, program version, period of the declaration, company.
        Dim sTesta As String = "101" & "12345678903".PadRight(16) & "12345678903".PadRight(16) & Space(54) & Generic.GetAppVersion() & "IPGI1" & Space(10) &
                               "202403" & Space(22) & "0996" & Space(3) & "202403" & New String("0"c, 17)
        Assert.Equal(170, sTesta.Length)
        Dim righe As String() = File.ReadAllLines(Path.Combine(sExport, files(0)))
        Assert.StartsWith("A              IPGI1  02430700589     16032024000202403", righe(0))
        Assert.Equal(sTesta, righe(1))
        Dim rec As String() = righe.Skip(2).ToArray()
        Assert.All(rec, Sub(r) Assert.Equal(170, r.Length))
        ' Month blocks, newest first (type "02": several months, the newest the declaration's), each
        ' ending in its 901 totals; 100 opens every block after the first.
        Assert.Equal({"101", "102", "201", "202", "301", "401", "501", "601", "201", "202", "301", "401", "501", "601", "901",
                      "100", "101", "102", "201", "202", "301", "401", "501", "601", "901"}, rec.Select(Function(r) r.Substring(0, 3)).ToArray())
        Assert.Equal("  GS20240302" & "00005" & "**********", rec(4).Substring(141 + 2))
        ' BIANCHI's pay: period, qualification, amount and taxable, NAS and AGG shares, months, injury.
        Assert.Equal("301BNCNNA85M41F205X00000202403" & "0002" & "000320000000320000" & "000035200000070400000000768000001536" & "0" & "000" & "0002" & "0" & "02" & "000000100",
                     rec(4).Substring(0, 108))
        Assert.Equal("501BNCNNA85M41F205X02/2024 03/2024", rec(6).Substring(0, 34))
        ' 901 of 03/2024: count and cents of ASS, NAS, AGG and injury.
        Assert.Equal("901" & "000000001000000036000" & "000000001000000105600" & "000000001000000002304" & "000000001000000000100" & Space(54) &
                     "    GS20240302" & "00015" & "**********", rec(14))
        Assert.Equal("  GS20231202" & "00009", rec(24).Substring(143, 17))

        ' The encrypted file: the same header in clear, then Base64 lines of 169 characters after a
        ' space, the last filled with '#'. Each block is one RSA block of the 1024-bit key.
        Dim dmi As String() = File.ReadAllLines(Path.Combine(sExport, files(1)))
        Assert.Equal(sTesta, dmi(0))
        Assert.All(dmi.Skip(1), Sub(r) Assert.Equal(170, r.Length))
        Dim sBase64 As String = String.Concat(dmi.Skip(1).Select(Function(r) r.Substring(1))).TrimEnd("#"c)
        Assert.Equal(0, sBase64.Length Mod 172)
        Assert.True(sBase64.Length \ 172 >= 2)
        For i As Integer = 0 To sBase64.Length - 1 Step 172
            Assert.Equal(128, Convert.FromBase64String(sBase64.Substring(i, 172)).Length)
        Next
        ' 102: the address and the town are cut to their width, so the later fields keep their place.
        Assert.Equal("102" & "Via Giuseppe Garibaldi 123 sca" & "00100" & "San Giovanni in Marignano" & "RM", rec(1).Substring(0, 65))
    End Sub

    <Fact>
    Public Sub Gzip_IlFileDaCriptareTornaUgualeByteperByte()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "norlebex-gzip-" & Guid.NewGuid().ToString("N"))
        Dim dati As Byte() = Text.Encoding.ASCII.GetBytes("101 RIGA" & vbCrLf & "901")
        File.WriteAllBytes(sFile, dati)
        Call New Zip().Comprimi(sFile, sFile & ".tar")
        ' Any gzip reader finds the very bytes of the file.
        Using gz As New Compression.GZipStream(File.OpenRead(sFile & ".tar"), Compression.CompressionMode.Decompress), ms As New MemoryStream()
            gz.CopyTo(ms)
            Assert.Equal(dati, ms.ToArray())
        End Using
        File.Delete(sFile)
        File.Delete(sFile & ".tar")
    End Sub

End Class
