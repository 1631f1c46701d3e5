Imports System.IO
Imports System.Data
Imports System.Reflection
Imports NORLEBEX.My.MyProject

''' <summary>
''' Start and company register: frmMDI_Load, Seleziona Registro, the company list (periods, sorting,
''' Allinea, Aggiungi, Elimina, Nuova, Apri), company data, Info, FAQ, Elimina denunce precedenti.
''' </summary>
Public Class RegisterTests

    ''' <summary>
    ''' Like Leggi in PrintsTests, but with the archive code given explicitly. In these tests an
    ''' empty code goes with the register's own tables, such as AZIENDE.
    ''' </summary>
    Private Shared Function Leggi(ByVal sSQL As String, ByVal sCod As String) As DataTable
        Dim dt As New DataTable
        ManageDB.Query_Select(sSQL, sCod, dt)
        Return dt
    End Function

    ''' <summary>frmMDI shown as at start; the texts of the messages it showed.</summary>
    Private Shared Function Avvio() As String
        ' frmMDI is shown inside MessageBoxAnswers, so start-up messages are answered
        ' automatically and their text is returned instead of blocking the test.
        Using box As New MessageBoxAnswers()
            Forms.frmMDI.Show()
            Return box.AllText()
        End Using
    End Function

    Private Shared Sub Chiudi()
        ' The start company code is restored before closing, so closing runs with the code the
        ' environment started with.
        Main.rifCodAzienda = TestEnv.CodAvvio
        Using box As New MessageBoxAnswers()
            Forms.frmMDI.Close()
            ' Once the form is disposed, My.Forms creates a new frmMDI on next access, so each
            ' Avvio starts from a fresh form.
            Forms.frmMDI.Dispose()
        End Using
    End Sub

    ''' <summary>
    ''' Answers the next modal window that is not a message box (InputBox, file dialog): its text box
    ''' gets sTesto and it closes with dr.
    ''' </summary>
    Private Class RispostaFinestra
        Implements IDisposable
        ''' <summary>
        ''' A 50 ms WinForms timer that keeps ticking inside the modal loop blocking the caller.
        ''' </summary>
        Private WithEvents tmr As New Timer With {.Interval = 50}
        Private ReadOnly sTesto As String
        Private ReadOnly dr As DialogResult
        Public Sub New(ByVal sTesto As String, ByVal dr As DialogResult)
            Me.sTesto = sTesto : Me.dr = dr
            tmr.Start()
        End Sub
        Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                ' Message boxes are recognised by the type name of their form and left to
                ' MessageBoxAnswers.
                If f.Visible AndAlso f.Modal AndAlso f.GetType().Name <> "MessageBoxForm" Then
                    ' Only the form's direct children are searched, so a text box nested inside a
                    ' panel is not filled.
                    For Each c As Control In f.Controls
                        If TypeOf c Is TextBox Then c.Text = sTesto
                    Next
                    ' OK as the user gives it, with the window's default button (a file dialog's Open).
                    If dr = DialogResult.OK AndAlso f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick() Else f.DialogResult = dr
                    ' Stopping the timer after the first window makes this a one-shot answer;
                    ' later modal windows in the same Using block are left alone.
                    tmr.Stop()
                End If
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            tmr.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub Avvio_MostraLElencoAziendeOppureLaSceltaDelRegistro()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        Avvio()
        ' With one company registered, start opens the company list as an MDI child, and column 2
        ' shows its period.
        Dim frm As frmElencoAziende = Forms.frmElencoAziende
        Assert.True(frm.Visible)
        Assert.Same(Forms.frmMDI, frm.MdiParent)
        Assert.Equal("0001", frm.lstElencoAziende.Items(0).Text)
        Assert.Equal("03/2024", frm.lstElencoAziende.Items(0).SubItems(2).Text)
        Chiudi()

        ' A registry without its VERSIONE row.
        ManageDB.Query_Execute("DELETE * FROM VERSIONE", "", True)
        Assert.Contains("File di inizializzazione mancante o errato.", Avvio())
        ' After the message, start falls back to register selection.
        Assert.True(Forms.frmSelezionaDB.Visible)
        Chiudi()
    End Sub

    <Fact>
    Public Sub SelezionaRegistro_UnRegistroEsistenteOppureUnFileNonValido()
        TestEnv.Reset()
        Avvio()
        ' A valid register is copied into another folder, so it can be chosen there by its path.
        Dim sCartella As String = Path.Combine(TestEnv.AppDir, "DB", "Altro")
        Directory.CreateDirectory(sCartella)
        File.Copy(Path.Combine(TestEnv.AppDir, "DB", TestEnv.NomeRegistro), Path.Combine(sCartella, "Registro.mdb"))
        Using box As New MessageBoxAnswers()
            Forms.frmMDI.SelezionaRegistroToolStripMenuItem.PerformClick()
            Forms.frmSelezionaDB.txtRegistro.Text = Path.Combine(sCartella, "Registro.mdb")
            Forms.frmSelezionaDB.cmdConferma.PerformClick()
            Assert.Empty(box.Texts)
        End Using
        ' The register location and name are taken from the chosen file, with a trailing backslash
        ' on the folder. The ini file then reads as valid and the company list is shown.
        Assert.Equal(sCartella & "\", Generic.GetLocazioneDB())
        Assert.Equal("Registro.mdb", Generic.GetNomeDBregistro())
        Assert.False(Generic.IsInvalidFileIni())
        Assert.True(Forms.frmElencoAziende.Visible)

        ' The company template is no registry.
        Using box As New MessageBoxAnswers()
            Forms.frmMDI.SelezionaRegistroToolStripMenuItem.PerformClick()
            Forms.frmSelezionaDB.txtRegistro.Text = Path.Combine(TestEnv.AppDir, "Template", "dbNORLEBEXBase.mdb")
            Forms.frmSelezionaDB.cmdConferma.PerformClick()
            Assert.Contains("DB di registro selezionato non valido.", box.AllText())
        End Using
        Chiudi()
    End Sub

    <Fact>
    Public Sub ElencoAziende_OrdinaAllineaEAvvisaDelFileMancante()
        TestEnv.Reset()
        TestEnv.NewCompany("0002", 2023, 11)
        TestEnv.NewCompany("0001", 2024, 3)
        Avvio()
        Dim frm As frmElencoAziende = Forms.frmElencoAziende
        Dim lst As ListView = frm.lstElencoAziende
        ' ListView.OnColumnClick is protected. Invoking it raises ColumnClick just as a header
        ' click would, which runs the form's sort handler.
        Dim ColumnClick As MethodInfo = GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' Column 2 is the period. The first click puts 0002, which has the earlier period, first,
        ' and the second click reverses the order.
        ColumnClick.Invoke(lst, {New ColumnClickEventArgs(2)})
        Assert.Equal("0002", lst.Items(0).Text)
        ColumnClick.Invoke(lst, {New ColumnClickEventArgs(2)})
        Assert.Equal("0001", lst.Items(0).Text)

        ' Allinea reads each file again: a new period of 0001, the file of 0002 gone.
        ManageDB.Query_Execute("INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) VALUES (2024, 6, 0, -1, 99, 1)", "0001", True)
        ' Deleting the archive file of 0002 leaves its register row in place.
        File.Delete(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0002C.mdb"))
        Using box As New MessageBoxAnswers()
            frm.cmdAllinea.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        Dim periodi As New Dictionary(Of String, String)
        ' Periods are indexed by code, so the checks do not depend on row order.
        For Each itm As ListViewItem In lst.Items
            periodi(itm.Text) = itm.SubItems(2).Text
        Next
        Assert.Equal("06/2024", periodi("0001"))
        Assert.Equal("", periodi("0002"))

        ' Opening a company whose archive file is gone raises an error message.
        lst.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "0002").Selected = True
        Using box As New MessageBoxAnswers()
            frm.cmdApri.PerformClick()
            Assert.Contains("Db Azienda mancante o errato", box.AllText())
        End Using
        Chiudi()
    End Sub

    <Fact>
    Public Sub Aggiungi_RegistraUnArchivioEsistenteSeIlCodiceCorrisponde()
        TestEnv.Reset()
        ' Company 0152 keeps its archives by type: an "A" archive made outside the register.
        Dim sFuori As String = Path.Combine(TestEnv.AppDir, "dbDASM0152A.mdb")
        ' NewCompany returns the path of the archive it creates. That archive is copied under the
        ' type letter A, and the C archive and the register rows are removed, so the register
        ' starts empty.
        File.Copy(TestEnv.NewCompany("0152", 2024, 4), sFuori, True)
        File.Delete(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0152C.mdb"))
        ManageDB.Query_Execute("DELETE * FROM AZIENDE", "", True)
        Avvio()
        Dim frm As frmElencoAziende = Forms.frmElencoAziende
        ' The file name is set beforehand, and RispostaFinestra confirms the open dialog with its
        ' default button.
        Using box As New MessageBoxAnswers(), dlg As New RispostaFinestra("", DialogResult.OK)
            frm.objOpenFile.FileName = sFuori
            frm.cmdAggiungi.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        ' The archive is copied into DB and registered with the type letter taken from its file
        ' name.
        Assert.True(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0152A.mdb")))
        Assert.Equal("A", Leggi("SELECT * FROM AZIENDE", "").Rows(0)("tipoRAI"))
        Assert.Equal("04/2024", frm.lstElencoAziende.Items(0).SubItems(2).Text)

        ' The archive already in the DB folder replaces itself: nothing is copied.
        Using box As New MessageBoxAnswers(DialogResult.Yes), dlg As New RispostaFinestra("", DialogResult.OK)
            frm.objOpenFile.FileName = Path.Combine(TestEnv.AppDir, "DB", "dbDASM0152A.mdb")
            frm.cmdAggiungi.PerformClick()
            ' The replacement question is the only message; it is answered Yes, and no success
            ' message follows.
            Assert.Equal({"Azienda già presente nel registro. Procedere con la sostituzione?"}, box.Texts)
        End Using

        ' Replaced by an archive of another company: the registered archive stays as it was.
        Dim sEstraneo As String = Path.Combine(TestEnv.AppDir, "DB", "Altro", "dbDASM0152A.mdb")
        Directory.CreateDirectory(Path.GetDirectoryName(sEstraneo))
        ' The template, which holds another company code, is placed in a subfolder under 0152's
        ' file name.
        File.Copy(Path.Combine(TestEnv.AppDir, "Template", "dbNORLEBEXBase.mdb"), sEstraneo)
        Using box As New MessageBoxAnswers(DialogResult.Yes), dlg As New RispostaFinestra("", DialogResult.OK)
            frm.objOpenFile.FileName = sEstraneo
            frm.cmdAggiungi.PerformClick()
            Assert.Contains("Codice Azienda non corrispondente", box.AllText())
        End Using
        Assert.True(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0152A.mdb")))
        ' The registered archive still holds 0152 in AZIENDA.
        Assert.Equal("0152", Leggi("SELECT Cod_Azienda FROM AZIENDA", "0152").Rows(0)(0))

        ' The same archive under another company's name.
        Dim sAltro As String = Path.Combine(TestEnv.AppDir, "dbDASM0004C.mdb")
        ' This file has the same content as 0152's archive but is named for 0004. The code in the
        ' name must match the code stored inside the archive.
        File.Copy(sFuori, sAltro, True)
        Using box As New MessageBoxAnswers(), dlg As New RispostaFinestra("", DialogResult.OK)
            frm.objOpenFile.FileName = sAltro
            frm.cmdAggiungi.PerformClick()
            Assert.Contains("Codice Azienda non corrispondente", box.AllText())
        End Using
        Assert.False(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0004C.mdb")))
        ' The rejected file is neither copied nor registered, so the register still has its single
        ' row.
        Assert.Equal(1, Leggi("SELECT * FROM AZIENDE", "").Rows.Count)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Elimina_SalvaLArchivioInBckDbELoCancella()
        TestEnv.Reset()
        Dim sFile As String = TestEnv.NewCompany("0001", 2024, 3)
        Avvio()
        ' Two questions are asked before deletion, and both are answered Yes.
        Using box As New MessageBoxAnswers(DialogResult.Yes, DialogResult.Yes)
            Forms.frmElencoAziende.cmdElimina.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        ' The archive is moved, not just deleted: it disappears from DB and appears under the same
        ' name in BCK_DB, and its register row and list row are removed.
        Assert.False(File.Exists(sFile))
        Assert.True(File.Exists(Path.Combine(TestEnv.AppDir, "BCK_DB", "dbDASM0001C.mdb")))
        Assert.Equal(0, Leggi("SELECT * FROM AZIENDE", "").Rows.Count)
        Assert.Equal(0, Forms.frmElencoAziende.lstElencoAziende.Items.Count)
        Chiudi()

        ' Right after start, the row of a missing archive: the failed backup is logged, the row goes.
        ManageDB.Query_Execute("INSERT INTO AZIENDE (CodAzienda, RagioneSociale, UltimoMese, UltimoAnno, tipoRAI) VALUES ('0001', 'Azienda 0001', '03', '2024', 'C')", "", True)
        Avvio()
        Using box As New MessageBoxAnswers(DialogResult.Yes, DialogResult.Yes)
            Forms.frmElencoAziende.cmdElimina.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        Assert.Equal(0, Leggi("SELECT * FROM AZIENDE", "").Rows.Count)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Nuova_CreaLArchivioSoloConDatiCorretti()
        TestEnv.Reset()
        ' Started on an empty register, whose list sets no rifTipoRAI; then 0001 is registered.
        Avvio()
        TestEnv.NewCompany("0001", 2024, 3)
        ' NewCompany set these values, so both are cleared to leave no company open, as on the
        ' empty-register start.
        Main.rifCodAzienda = "" : Main.rifTipoRAI = ""
        ' Without the template the list stays.
        Dim sTemplate As String = Path.Combine(TestEnv.AppDir, "Template", "dbNORLEBEXBase.mdb")
        ' The template is renamed away and later renamed back, which triggers the missing-template
        ' path without losing the file.
        File.Move(sTemplate, sTemplate & ".bak")
        Using box As New MessageBoxAnswers()
            Forms.frmElencoAziende.cmdNuova.PerformClick()
            Assert.Contains("File 'dbNORLEBEXBase.mdb' non trovato", box.AllText())
        End Using
        Assert.True(Forms.frmElencoAziende.Visible)
        File.Move(sTemplate & ".bak", sTemplate)

        Forms.frmElencoAziende.cmdNuova.PerformClick()
        Dim frm As frmDatiAzienda = Forms.frmDatiAzienda
        frm.txtMese.Text = "5" : frm.txtAnno.Text = "2024"
        frm.txtRagSoc1.Text = "Nuova Srl" : frm.txtPartitaIVA.Text = "12345678903"
        ' Each call sets the INPGI position and the fiscal code, re-enables Salva, and returns the
        ' text of every message the save raised.
        Dim Salva = Function(sCod As String, sCF As String) As String
                        frm.txtPosINPGI.Text = sCod : frm.txtCodFiscale.Text = sCF
                        frm.cmdSalva.Enabled = True
                        Using box As New MessageBoxAnswers()
                            frm.cmdSalva.PerformClick()
                            Return box.AllText()
                        End Using
                    End Function
        ' Four invalid saves are tried in turn: a three-character position, a fiscal code the form
        ' rejects, a code already in the register, and a code whose archive file exists but is not
        ' registered. None of them creates the 0005 file.
        Assert.Contains("La posizione INPGI deve essere di 4 caratteri", Salva("005", "RSSMRA85T10A562S"))
        Assert.Contains("Cod. fiscale formalmente errato.", Salva("0005", "RSSMRA85T10A562A"))
        Assert.Contains("L'azienda risulta già presente nel registro.", Salva("0001", "RSSMRA85T10A562S"))
        Assert.False(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0005C.mdb")))
        File.Copy(sTemplate, Path.Combine(TestEnv.AppDir, "DB", "dbDASM0006C.mdb"))
        Assert.Contains("Il dB dell'azienda risulta già presente.", Salva("0006", "RSSMRA85T10A562S"))

        ' With valid data the archive is created from the template and registered as type C. The
        ' month is stored with two digits ("5" becomes "05"). A single period row is written with
        ' Cod_Contribuzione 99, and its id becomes the current period.
        Assert.Contains("Operazione effettuata correttamente", Salva("0005", "RSSMRA85T10A562S"))
        Assert.True(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0005C.mdb")))
        Dim dt As DataTable = Leggi("SELECT * FROM AZIENDE WHERE CodAzienda = '0005'", "")
        Assert.Equal("C", dt.Rows(0)("tipoRAI"))
        Assert.Equal("05", dt.Rows(0)("UltimoMese"))
        dt = Leggi("SELECT * FROM STORICO_AZ", "0005")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(99, CInt(dt.Rows(0)("Cod_Contribuzione")))
        Assert.Equal(CLng(dt.Rows(0)("ID_Periodo")), Main.rifIDPeriodo)
        Assert.Equal("Nuova Srl", Leggi("SELECT Ragione_Sociale1 FROM AZIENDA", "0005").Rows(0)(0))
        Assert.Equal("0005", Main.rifCodAzienda)
        ' Chiudi leads to the main screen, with the company's Utility items.
        frm.cmdUscita.PerformClick()
        ' And evaluates both sides, so both conditions must hold.
        Assert.True(Forms.frmMain.Visible And Forms.frmMDI.TabelleDiBaseToolStripMenuItem.Enabled)
        Chiudi()
    End Sub

    <Fact>
    Public Sub DatiAzienda_ModificaLAziendaAperta()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        Avvio()
        Dim frm As frmDatiAzienda = Forms.frmDatiAzienda
        ' ShowForm opens the stored data for the given code, year and month, and in this mode the
        ' INPGI position field cannot be edited.
        frm.ShowForm("0001", 2024, 3)
        Assert.Equal("Azienda 0001", frm.txtRagSoc1.Text)
        Assert.False(frm.txtPosINPGI.Enabled)
        frm.txtIndirizzo.Text = "Via Nuova 2"
        frm.cmdSalva.Enabled = True
        ' The Yes answer goes to the question the save asks before writing.
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            frm.cmdSalva.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        Assert.Equal("Via Nuova 2", Leggi("SELECT Indirizzo FROM AZIENDA", "0001").Rows(0)(0))
        Chiudi()
    End Sub

    <Fact>
    Public Sub Apri_ApreLAziendaSeNonEGestionePrincipale()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        ' With no company code set, Apri opens the first listed company with no message. The
        ' period window opens, and the MDI title shows the company's name and code.
        Main.rifCodAzienda = ""
        Avvio()
        Using box As New MessageBoxAnswers()
            Forms.frmElencoAziende.cmdApri.PerformClick()
            Assert.Empty(box.Texts)
        End Using
        Assert.True(Forms.frmPeriodo.Visible)
        Assert.Contains("Azienda 0001  [0001]", Forms.frmMDI.Text)
        Assert.Equal("0001", Main.rifCodAzienda)
        Chiudi()

        ' Setting flGP on every period makes Apri refuse the company, and the list stays open.
        ManageDB.Query_Execute("UPDATE STORICO_AZ SET flGP = -1", "0001", True)
        Avvio()
        Using box As New MessageBoxAnswers()
            Forms.frmElencoAziende.cmdApri.PerformClick()
            Assert.Contains("Operazione non consentita", box.AllText())
        End Using
        Assert.True(Forms.frmElencoAziende.Visible)
        Chiudi()
    End Sub

    <Fact>
    Public Sub Info_MostraVersioneERegistro()
        TestEnv.Reset()
        Avvio()
        Forms.frmMDI.InfoDASMToolStripMenuItem.PerformClick()
        Assert.True(Forms.frmInfo.Visible)
        Assert.Equal("Versione " & Generic.GetAppVersion(), Forms.frmInfo.lblVersione.Text)
        Assert.EndsWith("dbRegistro.mdb", Forms.frmInfo.lblRegistro.Text)
        Chiudi()
    End Sub

    <Fact>
    Public Sub FAQ_MostraLaRispostaDiOgniArgomentoDelMenu()
        TestEnv.Reset()
        ' The answers ship beside the program, which the test runner may run from a copy.
        Dim sBuild As String = Path.GetDirectoryName(New Uri(GetType(Generic).Assembly.CodeBase).LocalPath)
        ' FAQ.txt is copied only when it is missing, so a copy left by an earlier test is reused.
        If Not File.Exists(Path.Combine(TestEnv.AppDir, "FAQ.txt")) Then File.Copy(Path.Combine(sBuild, "FAQ.txt"), Path.Combine(TestEnv.AppDir, "FAQ.txt"))
        Avvio()
        Using box As New MessageBoxAnswers()
            Forms.frmMDI.mnuFaq5.PerformClick()
            Assert.True(Forms.frmFAQ.Visible)
            Assert.Equal("Finestra Principale", Forms.frmFAQ.lblTitolo.Text)
            ' For each sampled topic number n, the title must equal the text of the menu item
            ' mnuFaq n, and the answer must not be empty.
            For Each n As Integer In {0, 1, 3, 5, 6, 10}
                Forms.frmFAQ.ShowForm(n)
                Assert.Equal(Forms.frmMDI.mnuFaq.DropDownItems("mnuFaq" & n).Text, Forms.frmFAQ.lblTitolo.Text)
                Assert.NotEqual("", Forms.frmFAQ.txtRisposta.Text)
            Next
            Assert.Empty(box.Texts)
        End Using
        Chiudi()
    End Sub

    <Fact>
    Public Sub EliminaDenuncePrecedenti_CancellaIPeriodiFinoAllAnnoIndicato()
        TestEnv.Reset()
        ' Take Y as the current year. The company starts with a December period in Y-2, and a
        ' January period in Y is added. Deleting up to Y-2 must leave only the Y period.
        Dim iAnno As Integer = Now.Year - 2
        TestEnv.NewCompany("0001", iAnno, 12)
        ' The id of the December period, read before the January period is inserted.
        Dim lVecchio As Long = Main.rifIDPeriodo
        Dim sSQL As New List(Of String) From {
            "INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) VALUES (" & Now.Year & ", 1, 0, -1, 99, 1)",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flDipendente, flCoCoCo) VALUES (1, " & lVecchio & ", -1, -1, -1, 0, -1)",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, m_Infortuni) VALUES (1, " & lVecchio & ", 1, " & iAnno & ", 12, 1, 0, 0)",
            "INSERT INTO WMESIC (id_Compenso, Mese_Cop, Anno_Cop) SELECT MAX(id_Compenso), 12, " & iAnno & " FROM WCOMP",
            "INSERT INTO WMESII (id_Compenso, Mese_inf, Anno_inf) SELECT MAX(id_Compenso), 12, " & iAnno & " FROM WCOMP",
            "INSERT INTO WCONTR (id_Compenso, Cod_Aliq, CntDIP, CntAZI) SELECT MAX(id_Compenso), 'ALASS', 1, 2 FROM WCOMP",
            "INSERT INTO EVENTI_GS (Id_Periodo, Id_Dipendente, Data_inizio_c, Data_fine_c, Data_fine_a, Cod_evento, TipoImpiego) VALUES (" & lVecchio & ", 1, '01/12/" & iAnno & "', '', '', '', 'D')"}
        ManageDB.Query_Execute_Trans(sSQL.ToArray(), "0001")
        Avvio()
        ' RispostaFinestra types the year into the input window and confirms it, and both
        ' questions are answered Yes.
        Using box As New MessageBoxAnswers(DialogResult.Yes, DialogResult.Yes), dlg As New RispostaFinestra(CStr(iAnno), DialogResult.OK)
            Forms.frmMDI.EliminaDenuncePrecedentiToolStripMenuItem.PerformClick()
            Assert.Contains("Operazione effettuata correttamente", box.AllText())
        End Using
        ' Every table that holds rows of the old period must be empty, including the detail tables
        ' hanging off WCOMP.
        For Each sTab As String In {"WCONTR", "WMESIC", "WMESII", "WCOMP", "EVENTI_GS", "STORICO_DIP"}
            Assert.Equal(0, Leggi("SELECT * FROM " & sTab, "0001").Rows.Count)
        Next
        Dim dt As DataTable = Leggi("SELECT * FROM STORICO_AZ", "0001")
        ' Only the period of the current year remains in STORICO_AZ.
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(Now.Year, CInt(dt.Rows(0)("Anno_rif")))
        Chiudi()
    End Sub

End Class
