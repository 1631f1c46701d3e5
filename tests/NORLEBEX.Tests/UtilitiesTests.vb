Imports System.IO
Imports System.Net
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Utility: controllo versione all'avvio, Invia Segnalazioni, Compatta/Ripristina Archivio,
''' Passaggio ad altra Azienda, Aggiorna tabelle. I servizi di fuori sono i sostituti in stubs/,
''' raggiunti con le impostazioni della macchina (http_proxy, hosts, vbnc sul PATH).
''' </summary>
Public Class UtilitiesTests

    ''' <summary>
    ''' Avvia un sostituto (exe copiato accanto ai test) e aspetta che scriva d'essere in ascolto: se la
    ''' porta è già presa da un altro, esce senza scriverlo e il test si ferma qui.
    ''' </summary>
    Private Shared Function AvviaSostituto(ByVal sExe As String, ByVal sArgomenti As String) As Process
        ' Runs the stub under mono from the test output folder, with both streams redirected so
        ' its first output line can be read and, if it fails, its error output can be shown. The
        ' exe path is quoted so a folder name with spaces stays one argument.
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgomenti) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' ReadLine blocks until the stub writes its first line, so the process is returned only
        ' once the stub is listening; Nothing means its output closed before any line was written.
        Dim sRiga As String = p.StandardOutput.ReadLine()
        ' Assert.Fail throws, so in this case the process is never returned and the test stops
        ' with the stub's error output in the message.
        If sRiga Is Nothing OrElse Not sRiga.Contains("in ascolto") Then Assert.Fail(sExe & " non si è avviato: " & p.StandardError.ReadToEnd())
        Return p
    End Function

    ''' <summary>frmMDI_Load come all'avvio; i testi dei messaggi mostrati.</summary>
    Private Shared Function AvvioConServizio(ByVal sUltimaVersione As String) As String
        Dim proxy As String = Environment.GetEnvironmentVariable("http_proxy")
        Assert.True(proxy IsNot Nothing AndAlso New Uri(proxy).Host = "127.0.0.1", "http_proxy deve puntare al sostituto del servizio su 127.0.0.1")
        ' The stub gets the version to report and the proxy's port: the program's web-service call
        ' goes through http_proxy, so the stub listens where the proxy points.
        Dim servizio As Process = AvviaSostituto("UltimaVersioneDASM.exe", sUltimaVersione & " " & New Uri(proxy).Port)
        Try
            ' The box answers OK to every message that frmMDI_Load shows during Show, including
            ' the version-check notice, and records its text.
            Using box As New MessageBoxAnswers()
                NORLEBEX.My.MyProject.Forms.frmMDI.Show()
                ' Closing and disposing the default instance makes the next My.Forms access build
                ' a new frmMDI, so the second call runs Load and the version check again.
                NORLEBEX.My.MyProject.Forms.frmMDI.Close()
                NORLEBEX.My.MyProject.Forms.frmMDI.Dispose()
                Return box.AllText()
            End Using
        Finally
            ' Runs whether or not the assertions pass. WaitForExit lets the port go free before
            ' the next call starts another stub on it.
            servizio.Kill()
            servizio.WaitForExit()
        End Try
    End Function

    ''' <summary>frmMDI aperto come all'avvio: le finestre figlie si vedono (e si usano) solo dentro di lui.</summary>
    Private Shared Function ApriMDI() As frmMDI
        ' Messages raised while the window loads are answered only during Show; later steps set up
        ' their own answers.
        Using box As New MessageBoxAnswers()
            NORLEBEX.My.MyProject.Forms.frmMDI.Show()
        End Using
        Return NORLEBEX.My.MyProject.Forms.frmMDI
    End Function

    ''' <summary>
    ''' Same close and dispose as above, so the next test gets a freshly loaded main window.
    ''' </summary>
    Private Shared Sub ChiudiMDI()
        NORLEBEX.My.MyProject.Forms.frmMDI.Close()
        NORLEBEX.My.MyProject.Forms.frmMDI.Dispose()
    End Sub

    <Fact>
    Public Sub ControlloVersione_AvvisaSoloDiUnaVersionePiuNuova()
        TestEnv.Reset()
        Dim v As Version = GetType(frmMDI).Assembly.GetName().Version
        ' Builds a version one step above the running one, with each part padded to two digits by
        ' zPad. For example, Major 1, Minor 2, Revision 3 gives "01.02.04". The third part comes
        ' from Revision.
        Assert.Contains("è stata rilasciata una nuova versione", AvvioConServizio(Main.zPad(v.Major, 2) & "." & Main.zPad(v.Minor, 2) & "." & Main.zPad(v.Revision + 1, 2)))

        ' The program's own version must produce no version-check box at all.
        Dim sTesti As String = AvvioConServizio(Generic.GetAppVersion())
        Assert.DoesNotContain("CONTROLLO VERSIONE", sTesti)

        ' Senza servizio la chiamata dà l'errore della rete, non Nothing.
        Assert.ThrowsAny(Of WebException)(Function() InvokeWebService.CallWebService("http://portaleweb.example/DASM_WebService/UltimaVersioneDASM.asmx", "UltimaVersioneDASM", "GetLatestVersion", Nothing))
    End Sub

    <Fact>
    Public Sub InviaSegnalazioni_SpedisceLoZipAlSupportoOppureOffreDiSalvarlo()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        Dim lPeriodo As Long = Main.rifIDPeriodo
        ManageDB.Query_Execute("INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) VALUES (2024, 4, 0, -1, 99, 1)", "0001")
        ' The zip assertions below look for this logged error: its error file and a copy of
        ' company 0001 holding only this period.
        Generic.RegistraErrore("0001", "frmCompensi", "cmdSalva_Click", 5, "Errore di prova")
        ' The mail server's host name has to resolve only to loopback, so both send attempts reach
        ' this machine, where the stub can listen on port 25.
        Assert.True(Dns.GetHostAddresses("pop.impresasemplice.it").All(Function(a) IPAddress.IsLoopback(a)), "il file hosts deve portare il server SMTP su 127.0.0.1")
        ApriMDI()
        Dim frm As frmInviaSegnalazioni = NORLEBEX.My.MyProject.Forms.frmInviaSegnalazioni
        frm.Show()
        frm.txtEmail.Text = "ufficio@azienda.example"

        ' Nessun server: la mail non parte e si offre di salvare lo zip.
        Using box As New MessageBoxAnswers(DialogResult.No)
            ' No stub is listening yet, so sending fails. The queued No declines the offer to save
            ' the zip, so no save dialog opens.
            frm.cmdInvia.PerformClick()
            Assert.Contains("Impossibile inviare la comunicazione per email.", box.AllText())
        End Using

        ' Ogni invio ha la sua cartella al secondo: il secondo tentativo viene un secondo dopo.
        Threading.Thread.Sleep(1100)
        ' A new folder for each run, so that Single() below sees only this run's message.
        Dim sPosta As String = Path.Combine(Path.GetTempPath(), "norlebex-posta-" & Guid.NewGuid().ToString("N"))
        Dim smtp As Process = AvviaSostituto("SmtpServer.exe", """" & sPosta & """ 25")
        Try
            Using box As New MessageBoxAnswers()
                frm.cmdInvia.PerformClick()
                Assert.Contains("Comunicazione inviata con successo.", box.AllText())
            End Using
        Finally
            smtp.Kill()
            smtp.WaitForExit()
        End Try

        ' Single fails if the stub stored no message or more than one. The first, failed attempt
        ' never reached it.
        Dim sMessaggio As String = Directory.GetDirectories(sPosta).Single()
        Assert.Contains("supporto@assistenza.example", File.ReadAllText(Path.Combine(sMessaggio, "messaggio.eml")))
        Dim sCopia As String = Path.Combine(sPosta, "copia.mdb")
        Using zip As New ZipFile(Directory.GetFiles(sMessaggio, "Segnalazione_*.zip").Single())
            Dim nomi As List(Of String) = zip.Cast(Of ZipEntry).Select(Function(z) z.Name).ToList()
            Assert.Contains(nomi, Function(n) n.Contains("/dasmerrori_") AndAlso n.EndsWith(".xml"))
            ' Entries sit inside a folder, so names are matched after a "/". The period copy is
            ' extracted to copia.mdb so it can be opened by path.
            Dim voce As ZipEntry = zip.Cast(Of ZipEntry).Single(Function(z) z.Name.Contains("/0001_mdbperiodo_"))
            Using sIn As Stream = zip.GetInputStream(voce), sOut As FileStream = File.Create(sCopia)
                sIn.CopyTo(sOut)
            End Using
        End Using
        ' La copia dell'archivio tiene solo il periodo dell'errore.
        Dim dt As New DataTable
        ' OldDASM_Query_Select opens a database file by its path, not by company code.
        ManageDB.OldDASM_Query_Select("SELECT ID_Periodo FROM STORICO_AZ", sCopia, dt)
        ' Only lPeriodo must remain; the April period inserted above must not.
        Assert.Equal({lPeriodo}, dt.Rows.Cast(Of DataRow).Select(Function(r) CLng(r(0))).ToArray())
        ChiudiMDI()
        Directory.Delete(sPosta, True)
    End Sub

    <Fact>
    Public Sub InviaSegnalazioni_ZipDiUnaCartellaConSottocartelle()
        ' Una cartella che ha il nome della sua cartella madre, con una sottocartella.
        Dim sBase As String = Path.Combine(Path.GetTempPath(), "norlebex-zip-" & Guid.NewGuid().ToString("N"))
        ' The path is base\dati\dati: a folder with the same name as its parent, holding a file
        ' and a subfolder.
        Dim sCartella As String = Path.Combine(sBase, "dati", "dati")
        Directory.CreateDirectory(Path.Combine(sCartella, "sotto"))
        File.WriteAllText(Path.Combine(sCartella, "a.txt"), "a")
        File.WriteAllText(Path.Combine(sCartella, "sotto", "b.txt"), "b")
        Generic.ZipFolder(sCartella, sBase & Path.DirectorySeparatorChar, "completo", True)
        Using zip As New ZipFile(Path.Combine(sBase, "completo.zip"))
            ' Exactly one "dati/" prefix is expected, so only the last folder name becomes the
            ' root. The subfolder gets its own entry ending in "/", listed after the folder's own
            ' file and before the files it contains.
            Assert.Equal({"dati/a.txt", "dati/sotto/", "dati/sotto/b.txt"}, zip.Cast(Of ZipEntry).Select(Function(z) z.Name).ToArray())
            Assert.True(zip.GetEntry("dati/sotto/").IsDirectory)
        End Using
        Directory.Delete(sBase, True)
    End Sub

    <Fact>
    Public Sub CompattaArchivio_SalvaUnaCopiaECompattaLArchivioScelto()
        TestEnv.Reset()
        Dim sFile As String = TestEnv.NewCompany("0001", 2024, 3)
        ApriMDI()
        Dim frm As frmRipristinaArchivio = NORLEBEX.My.MyProject.Forms.frmRipristinaArchivio
        frm.Show()
        ' Yes answers the confirmation before compacting.
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            ' The test relies on company 0001's archive being the second item in lstArchivi.
            frm.lstArchivi.Items(1).Selected = True
            frm.cmdCompatta.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        ' The copy is saved under BCK_DB with the file name unchanged.
        Assert.True(File.Exists(Path.Combine(TestEnv.AppDir, "BCK_DB", "dbDASM0001C.mdb")))
        Dim dt As New DataTable
        ' After compacting, the company file still opens by code and keeps its AZIENDA data.
        ManageDB.Query_Select("SELECT Cod_Azienda FROM AZIENDA", "0001", dt)
        Assert.Equal("0001", dt.Rows(0)(0))

        ' Un archivio registrato ma assente non si compatta.
        File.Delete(sFile)
        Using box As New MessageBoxAnswers()
            frm.cmdCompatta.PerformClick()
            Assert.Contains("Archivio non trovato", box.AllText())
        End Using
        ChiudiMDI()
    End Sub

    <Fact>
    Public Sub PassaggioAdAltraAzienda_SpostaICollaboratoriNelloStessoMese()
        TestEnv.Reset()
        ' 0001 is created last, so it is the open company and the source of the move, and
        ' rifIDPeriodo is its March period. 0003 has only April, and 0002 has March.
        TestEnv.NewCompany("0003", 2024, 4)
        TestEnv.NewCompany("0002", 2024, 3)
        TestEnv.NewCompany("0001", 2024, 3)
        Dim sIns(3) As String
        sIns(0) = "INSERT INTO DIPENDENTI (Cod_fiscale, Cognome, Nome) VALUES ('RSSMRA80A01H501U', 'ROSSI', 'MARIO')"
        sIns(1) = "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flDipendente, flCoCoCo) SELECT id_Dipendente, " & Main.rifIDPeriodo & ", -1, -1, -1, 0, -1 FROM DIPENDENTI"
        sIns(2) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_Qualifica, Compenso, Imponibile, nMesi, flAssicurato, m_Infortuni, Modificato) SELECT id_Dipendente, " & Main.rifIDPeriodo & ", 1, 2024, 3, 1, 1000, 1000, 1, 0, 0, 0 FROM DIPENDENTI"
        sIns(3) = "INSERT INTO WMESIC (id_Compenso, Mese_Cop, Anno_Cop) SELECT id_Compenso, 3, 2024 FROM WCOMP"
        ManageDB.Query_Execute_Trans(sIns, "0001")

        Dim frm As frmSpostaDipendenti = NORLEBEX.My.MyProject.Forms.frmSpostaDipendenti
        frm.Show()
        ' Ticks the only collaborator in the list.
        frm.lstDipendenti.Items(0).Checked = True
        ' Azienda 0003 non ha il mese 03/2024: niente passa.
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            ' The test expects the other two companies in the combo, with 0002 at index 0 and 0003
            ' at index 1.
            frm.cbbAziende.SelectedIndex = 1
            frm.cmdSposta.PerformClick()
            Assert.Contains("L'Azienda di destinazione non ha il periodo 03/2024", box.AllText())
        End Using
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            frm.cbbAziende.SelectedIndex = 0
            frm.cmdSposta.PerformClick()
            ' The result message names each collaborator that was moved.
            Assert.Contains("ROSSI MARIO", box.AllText())
        End Using
        ' Collaborators that were moved leave the list.
        Assert.Equal(0, frm.lstDipendenti.Items.Count)
        frm.Close()

        Dim dt As New DataTable
        ' The joins require, in 0002, an active STORICO_DIP row, a WCOMP row of that same period
        ' and its WMESIC row. Exactly one such chain must exist.
        ManageDB.Query_Select("SELECT WCOMP.Compenso, WMESIC.Mese_Cop FROM ((DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente) INNER JOIN WCOMP ON WCOMP.id_Dipendente = DIPENDENTI.id_Dipendente AND WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) INNER JOIN WMESIC ON WMESIC.id_Compenso = WCOMP.id_Compenso WHERE DIPENDENTI.Cod_fiscale = 'RSSMRA80A01H501U' AND STORICO_DIP.Attivo = -1", "0002", dt)
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(1000.0, CDbl(dt.Rows(0)("Compenso")))
        dt = New DataTable
        ' UNION ALL counts WCOMP and STORICO_DIP rows together. Zero means the collaborator was
        ' moved out of 0001, not copied.
        ManageDB.Query_Select("SELECT id_Compenso FROM WCOMP UNION ALL SELECT id_Dipendente FROM STORICO_DIP", "0001", dt)
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub AggiornaTabelle_RiprendeLeTabelleDiBaseSoloDaUnModelloDellaStessaVersione()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        Dim mdi As frmMDI = NORLEBEX.My.MyProject.Forms.frmMDI
        ' Aperta un'azienda, la Finestra Principale abilita la voce.
        mdi.AggiornaTabelleToolStripMenuItem.Enabled = True
        ' The table is emptied so that refilling it can be seen.
        ManageDB.Query_Execute("DELETE * FROM TabWQUAL", "0001")
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            mdi.AggiornaTabelleToolStripMenuItem.PerformClick()
            Assert.Contains("Aggiornamento effettuato correttamente.", box.AllText())
        End Using
        Dim dtModello As New DataTable, dt As New DataTable
        ' Query_Select_Template reads the Template copy that Reset lays down.
        ManageDB.Query_Select_Template("SELECT Cod_Qualifica FROM TabWQUAL", dtModello)
        ManageDB.Query_Select("SELECT Cod_Qualifica FROM TabWQUAL", "0001", dt)
        Assert.True(dtModello.Rows.Count > 0)
        Assert.Equal(dtModello.Rows.Count, dt.Rows.Count)

        ' Un modello di un'altra versione viene rifiutato e le tabelle restano come sono.
        ManageDB.Query_Execute_Trans_MDBPeriodo({"UPDATE AZIENDA SET Versione = '05.06.03'"}, Path.Combine(TestEnv.AppDir, "Template", "dbNORLEBEXBase.mdb"))
        ManageDB.Query_Execute("DELETE * FROM TabWQUAL", "0001")
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            mdi.AggiornaTabelleToolStripMenuItem.PerformClick()
            ' Texts is compared in full: the confirmation, then the refusal, and no success
            ' message.
            Assert.Equal({"Procedere con l'aggiornamento delle tabelle di base?", "Versioni incongruenti tra applicazione ed archivio di base." & vbLf & "Impossibile effettuare l'aggiornamento"}, box.Texts)
        End Using
        dt = New DataTable
        ManageDB.Query_Select("SELECT Cod_Qualifica FROM TabWQUAL", "0001", dt)
        ' The table is left empty, as the refused update found it.
        Assert.Equal(0, dt.Rows.Count)
    End Sub

End Class
