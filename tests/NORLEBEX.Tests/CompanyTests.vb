Imports System.Data
Imports System.Reflection

''' <summary>
''' An open company: Apri in the register, the period (frmPeriodo, a new month), the main screen
''' (frmMain), the collaborators (frmQuadriRedazionali) and the collaborator's card
''' (frmAnagraficaDipendente).
''' </summary>
Public Class CompanyTests

    ''' <summary>
    ''' Gives each test the program's own My.Forms default instances, so a form opened by a button
    ''' is the same object the test then reads; a closed form read again comes back as a new
    ''' instance.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.NORLEBEX.My.MyProject.MyForms
        Get
            Return Global.NORLEBEX.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Company 0001 on 05/2024 and the main window started as the program starts it.</summary>
    Private Shared Sub Azienda(Optional ByVal iMese As Integer = 5)
        ' The main window is closed before the environment is reset, so that windows left by an
        ' earlier test do not carry over into this one's Finestre counts.
        Forms.frmMDI.Close()
        TestEnv.Reset()
        ' The second argument is the year and the third the month, so the default 5 gives the
        ' 05/2024 that titles and labels are checked against.
        TestEnv.NewCompany("0001", 2024, iMese)
        ' The main window is shown inside a MessageBoxAnswers scope, as is every step here that
        ' can raise a message box, so no box waits for a real click.
        Using New MessageBoxAnswers()
            Forms.frmMDI.Show()
        End Using
    End Sub

    ''' <summary>
    ''' Reads from company 0001's archive, which every test in this class opens.
    ''' </summary>
    Private Shared Function Leggi(ByVal sSQL As String) As DataTable
        Dim dt As New DataTable
        ManageDB.Query_Select(sSQL, "0001", dt)
        Return dt
    End Function

    ''' <summary>
    ''' Joins each row's values with single spaces, so a whole row compares as one string. For
    ''' example, 2025, 1, false, -1, 99 and 3 become "2025 1 False True 99 3".
    ''' </summary>
    Private Shared Function Righe(ByVal sSQL As String) As String()
        Return Leggi(sSQL).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray.Select(Function(v) CStr(v)))).ToArray()
    End Function

    ''' <summary>The names of the windows open inside the main window.</summary>
    Private Shared Function Finestre() As String()
        ' The names are sorted, so assertions list the windows alphabetically whatever order they
        ' were opened in.
        Return Forms.frmMDI.MdiChildren.Select(Function(f) f.Name).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>What the user's click or key does to a control: its Click or KeyPress event.</summary>
    Private Shared Sub Evento(ByVal ctl As Control, ByVal sMetodo As String, ByVal e As EventArgs)
        ' Calls Control's protected On… method by reflection, which raises the event handlers as a
        ' real click or keystroke would. sMetodo must name a non-public instance method of Control
        ' taking one argument. Otherwise GetMethod returns Nothing and Invoke fails.
        GetType(Control).GetMethod(sMetodo, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, {e})
    End Sub

    Private Shared Sub Digita(ByVal txt As TextBox, ByVal sTesto As String)
        txt.Text &= sTesto
        ' The text is changed first, and then one KeyPress is raised with the first character
        ' only, so handlers see the new text once per call. An empty sTesto would fail on
        ' sTesto(0).
        Evento(txt, "OnKeyPress", New KeyPressEventArgs(sTesto(0)))
    End Sub

    ''' <summary>
    ''' Returns only the texts of the direct children, in tree order.
    ''' </summary>
    Private Shared Function Nodi(ByVal nodo As TreeNode) As String()
        Return nodo.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    <Fact>
    Public Sub Apri_DallElencoAziendeAlPeriodoSceltoEAllaFinestraPrincipale()
        Azienda()
        ' Adds a second period, 06/2024, after the company's 05/2024, so the period window has two
        ' entries to choose between.
        ManageDB.Query_Execute("INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) VALUES (2024, 6, 0, -1, 99, 1)", "0001")
        ' Keeps the ID of the 05/2024 period before the globals are cleared, so the period opened
        ' later can be matched to it.
        Dim lMaggio As Long = Main.rifIDPeriodo
        ' The current-period globals are cleared, so the values checked after Apri can only have
        ' come from the period window.
        Main.rifIDPeriodo = 0 : Main.rifUltimoMese = "" : Main.rifUltimoAnno = ""
        Dim elenco As frmElencoAziende = Forms.frmElencoAziende
        Using New MessageBoxAnswers()
            elenco.cmdApri.PerformClick()
        End Using
        Assert.Equal({"frmPeriodo"}, Finestre())

        Dim frm As frmPeriodo = Forms.frmPeriodo
        ' The newest period is listed first, so index 1 picks 05/2024 and not the one just added.
        Assert.Equal({"06/2024", "05/2024"}, frm.lstPeriodi.Items.Cast(Of String).ToArray())
        frm.lstPeriodi.SelectedIndex = 1
        frm.cmdApri.PerformClick()
        ' The month comes back as "5" without its leading zero, while the window title shows
        ' "05/2024".
        Assert.Equal({lMaggio.ToString(), "5", "2024"}, {Main.rifIDPeriodo.ToString(), Main.rifUltimoMese, Main.rifUltimoAnno})
        Assert.EndsWith("[0001]      periodo: 05/2024", Forms.frmMDI.Text)
        ' Uses And rather than AndAlso, so all four menu items are read, and each must be enabled
        ' once a period is open.
        Assert.True(Forms.frmMDI.RicalcoloConToolStripMenuItem.Enabled And Forms.frmMDI.AggiornaTabelleToolStripMenuItem.Enabled And
                    Forms.frmMDI.SpostaNominativiToolStripMenuItem.Enabled And Forms.frmMDI.TabelleDiBaseToolStripMenuItem.Enabled)
        ' Opening the period replaces the period window with the main screen.
        Assert.Equal({"frmMain"}, Finestre())
        Assert.Equal("Periodo di denuncia: 05/2024", Forms.frmMain.lblPeriodo.Text)
        Forms.frmMDI.Close()
    End Sub

    <Fact>
    Public Sub NuovoPeriodo_DopoDicembreConIDatiDellUltimoEICollaboratoriAttivi()
        ' The company starts at 12/2024, so the next period must roll over to 01/2025.
        Azienda(12)
        ' Sets a contract code that the new period's row is expected to copy.
        ManageDB.Query_Execute("UPDATE STORICO_AZ SET Cod_Contratto = 3", "0001")
        Dim idRossi As Long = Giornalista("ROSSI", "MARIO")
        ' VERDI is created with False and is the collaborator the new period must leave out.
        Giornalista("VERDI", "ANNA", False)
        Dim frm As frmPeriodo = Forms.frmPeriodo
        frm.Show()
        ' The first confirmation is answered No; its text already shows the rolled-over period
        ' 01/2025.
        Using box As New MessageBoxAnswers(DialogResult.No)
            frm.cmdNuovo.PerformClick()
            Assert.Equal({"Si conferma l'apertura della denuncia del periodo 01/2025 ?"}, box.Texts)
        End Using
        ' After No, STORICO_AZ still holds the single starting period, so refusing creates
        ' nothing.
        Assert.Single(Leggi("SELECT * FROM STORICO_AZ").Rows)

        Using New MessageBoxAnswers(DialogResult.Yes)
            frm.cmdNuovo.PerformClick()
        End Using
        ' The new row copies contribution code 99 and contract 3 from the last period. Its flGS
        ' reads back as True and its flGP as False.
        Assert.Equal({"2025 1 False True 99 3"}, Righe("SELECT Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto FROM STORICO_AZ WHERE ID_Periodo = " & Main.rifIDPeriodo))
        Assert.Equal({"1", "2025"}, {Main.rifUltimoMese, Main.rifUltimoAnno})
        ' Only the active collaborator is carried, active but neither new nor modified, with Riga 1.
        Assert.Equal({idRossi & " True False False True"}, Righe("SELECT id_Dipendente, Attivo, Nuovo, Modificato, flCoCoCo FROM STORICO_DIP WHERE ID_Periodo = " & Main.rifIDPeriodo))
        ' WCOMP holds one Riga 1 row for the carried collaborator, dated 01/2025, with qualifier
        ' 1, not insured and m_Infortuni 0.
        Assert.Equal({idRossi & " 1 2025 1 1 False 0"}, Righe("SELECT id_Dipendente, Riga, Anno_Comp, Mese_Comp, Cod_Qualifica, flAssicurato, m_Infortuni FROM WCOMP WHERE ID_Periodo = " & Main.rifIDPeriodo))
        ' Leaving the company list out of the comparison, only the main screen is open.
        Assert.Equal({"frmMain"}, Finestre().Where(Function(s) s <> "frmElencoAziende").ToArray())
        Forms.frmMDI.Close()
    End Sub

    <Fact>
    Public Sub FinestraPrincipale_ApreDatiCollaboratoriTotaliAltroPeriodoEChiude()
        Azienda()
        Dim frm As frmMain = Forms.frmMain
        frm.Show()
        ' The label shows the company name followed by two spaces and the code in brackets.
        Assert.Equal("Azienda 0001  [0001]", frm.lblAzienda.Text)

        frm.cmdDatiAzienda.PerformClick()
        ' The company-data window shows the month zero-padded as "05".
        Assert.Equal({"0001", "05", "2024"}, {Forms.frmDatiAzienda.txtPosINPGI.Text, Forms.frmDatiAzienda.txtMese.Text, Forms.frmDatiAzienda.txtAnno.Text})
        Forms.frmDatiAzienda.cmdUscita.PerformClick()
        frm.cmdCollaboratori.PerformClick()
        Assert.Equal("Collaboratori 05/2024", Forms.frmQuadriRedazionali.tvwParasubordinati.Nodes(0).Text)
        Using box As New MessageBoxAnswers()
            ' The fresh period has no compensation, so Totali e stampe warns, yet it still opens,
            ' as the next assertion shows.
            frm.cmdTotaliStampe.PerformClick()
            Assert.Contains("Non risultano compensi", box.AllText())
        End Using
        Assert.True(Forms.frmTotaliStampe.Visible)
        Forms.frmTotaliStampe.cmdUscita.PerformClick()
        ' Closing the company-data and totals windows leaves the list, the main screen and the
        ' collaborators open.
        Assert.Equal({"frmElencoAziende", "frmMain", "frmQuadriRedazionali"}, Finestre())

        ' Another period closes the company's windows.
        frm.cmdCambiaPeriodo.PerformClick()
        Assert.Equal({"frmPeriodo"}, Finestre())
        ' Reopens a period from the period window without changing its selection.
        Forms.frmPeriodo.cmdApri.PerformClick()
        Using box As New MessageBoxAnswers()
            Forms.frmMain.cmdChiudiAzienda.PerformClick()
            ' Closing the company asks for no confirmation.
            Assert.Empty(box.Texts)
        End Using
        Assert.Equal({"frmElencoAziende"}, Finestre())
        Assert.Equal("NORLEBEX", Forms.frmMDI.Text)
        ' With the company closed, the title drops company and period and the period menu items
        ' are disabled again.
        Assert.False(Forms.frmMDI.RicalcoloConToolStripMenuItem.Enabled)
        Forms.frmMDI.Close()
    End Sub

    <Fact>
    Public Sub Collaboratori_PerInizialeSoloAttiviOTuttiEApreLaScheda()
        Azienda()
        Giornalista("ROSSI", "MARIO")
        Giornalista("BRUNO", "ANNA")
        Dim idBianchi As Long = Giornalista("BIANCHI", "LUIGI")
        Giornalista("VERDI", "ANNA", False)
        Dim frm As frmQuadriRedazionali = Forms.frmQuadriRedazionali
        ' The tree is built by LoadParasubordinati before the window is shown.
        frm.LoadParasubordinati()
        frm.Show()
        Dim periodo As TreeNode = frm.tvwParasubordinati.Nodes(0)
        ' The active collaborators are grouped by surname initial: B holds BIANCHI and BRUNO, and
        ' R holds ROSSI. The inactive VERDI is absent.
        Assert.Equal({"B", "R"}, Nodi(periodo))
        Assert.Equal({"BIANCHI LUIGI", "BRUNO ANNA"}, Nodi(periodo.Nodes(0)))
        ' sSelezioneElenco holds the first and last initials of what is shown or selected. The
        ' whole B–R list gives "BR", and later the group R gives "RR" and BIANCHI alone gives
        ' "BB".
        Assert.Equal("BR", Main.sSelezioneElenco)

        ' Solo attivi off: the inactive collaborator too, in grey.
        Evento(frm.chkSoloAttivi, "OnClick", EventArgs.Empty)
        periodo = frm.tvwParasubordinati.Nodes(0)
        Assert.Equal({"B", "R", "V"}, Nodi(periodo))
        ' The third group, V, holds the inactive VERDI.
        Assert.Equal("Gray", periodo.Nodes(2).Nodes(0).ForeColor.Name)
        Assert.Equal("BV", Main.sSelezioneElenco)

        ' A group is a surname range; opening needs a collaborator.
        frm.tvwParasubordinati.SelectedNode = periodo.Nodes(1)
        Assert.Equal("RR", Main.sSelezioneElenco)
        Using box As New MessageBoxAnswers()
            frm.cmdApri.PerformClick()
            Assert.Equal({"Selezionare un collaboratore."}, box.Texts)
        End Using
        ' Selects the collaborator by ID rather than by clicking the tree node.
        frm.SelezionaNodoTreeView("", idBianchi)
        Assert.Equal("BB", Main.sSelezioneElenco)
        frm.cmdApri.PerformClick()
        Assert.Equal("BIANCHI", Forms.frmAnagraficaDipendente.txtCognome.Text)
        Forms.frmMDI.Close()
    End Sub

    <Fact>
    Public Sub Scheda_NuovoModificaDisattivaERiattiva()
        Azienda()
        Dim frm As frmQuadriRedazionali = Forms.frmQuadriRedazionali
        frm.LoadParasubordinati()
        frm.Show()
        ' Solo attivi off, so that the card reloads the collaborator once deactivated.
        Evento(frm.chkSoloAttivi, "OnClick", EventArgs.Empty)
        frm.cmdNuovo.PerformClick()
        Dim scheda As frmAnagraficaDipendente = Forms.frmAnagraficaDipendente
        ' Uses the tax code that CodiceFiscaleTests accepts for Rossi Mario, born 10/12/1985.
        Digita(scheda.txtCodiceFiscale, "RSSMRA85T10A562S") : Digita(scheda.txtCognome, "ROSSI") : Digita(scheda.txtNome, "MARIO")
        ' The birth date goes straight into the masked box and raises no KeyPress.
        Digita(scheda.txtLuogo, "ROMA") : Digita(scheda.txtProvNascita, "RM") : scheda.meDataNascita.Text = "10/12/1985" : Digita(scheda.txtSesso, "M")
        Digita(scheda.txtIndirizzo, "VIA ROMA 1") : Digita(scheda.txtCap, "00100") : Digita(scheda.txtLocResidenza, "ROMA")
        Digita(scheda.txtProvResidenza, "RM") : Digita(scheda.txtNazione, "ITALIA")
        Using box As New MessageBoxAnswers()
            scheda.cmdSalva.PerformClick()
            Assert.Equal({"Operazione effettuata correttamente"}, box.Texts)
        End Using
        ' For each period row, reads Attivo, Nuovo and the number of that collaborator's Riga 1
        ' rows in WCOMP.
        Dim sDip As String = "SELECT STORICO_DIP.Attivo, STORICO_DIP.Nuovo, (SELECT Count(*) FROM WCOMP WHERE WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente AND Riga = 1) FROM STORICO_DIP"
        Assert.Equal({"True True 1"}, Righe(sDip))

        ' Saved again while active: still one Riga 1.
        Digita(scheda.txtIndirizzo, " BIS")
        Using New MessageBoxAnswers()
            scheda.cmdSalva.PerformClick()
        End Using
        Assert.Equal({"True True 1"}, Righe(sDip))
        Assert.Equal({"VIA ROMA 1 BIS"}, Righe("SELECT Indirizzo FROM DIPENDENTI"))

        ' Unticks Attivo; the save then asks for confirmation, which is answered Yes.
        Evento(scheda.chkAttivo, "OnClick", EventArgs.Empty)
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            scheda.cmdSalva.PerformClick()
            Assert.Contains("La disattivazione del giornalista", box.AllText())
        End Using
        ' After deactivation, Nuovo stays True and the Riga 1 row is removed.
        Assert.Equal({"False True 0"}, Righe(sDip))
        Evento(scheda.chkAttivo, "OnClick", EventArgs.Empty)
        Using New MessageBoxAnswers()
            scheda.cmdSalva.PerformClick()
        End Using
        ' Reactivating brings back exactly one Riga 1 row.
        Assert.Equal({"True True 1"}, Righe(sDip))

        ' Back to the list, on the collaborator.
        scheda.cmdChiudi.PerformClick()
        Assert.Equal("ROSSI MARIO", frm.tvwParasubordinati.SelectedNode.Text)
        Forms.frmMDI.Close()
    End Sub

    <Fact>
    Public Sub Scheda_SuccessivoRestaNelleInizialiScelteERetribuzioniApreICompensi()
        Azienda()
        Dim idBianchi As Long = Giornalista("BIANCHI", "LUIGI")
        Dim idBruno As Long = Giornalista("BRUNO", "ANNA")
        Giornalista("ROSSI", "MARIO")
        Dim frm As frmQuadriRedazionali = Forms.frmQuadriRedazionali
        frm.LoadParasubordinati()
        frm.Show()
        frm.SelezionaNodoTreeView("", idBianchi)
        frm.cmdApri.PerformClick()
        Dim scheda As frmAnagraficaDipendente = Forms.frmAnagraficaDipendente
        ' BIANCHI and BRUNO form group B, so Successivo moves only within it. A second click stays
        ' on BRUNO and disables the button.
        scheda.cmdSuccessivo.PerformClick()
        Assert.Equal("BRUNO", scheda.txtCognome.Text)
        scheda.cmdSuccessivo.PerformClick()
        Assert.Equal("BRUNO", scheda.txtCognome.Text)
        Assert.False(scheda.cmdSuccessivo.Enabled)
        scheda.cmdPrecedente.PerformClick()
        Assert.Equal("BIANCHI", scheda.txtCognome.Text)
        ' Annulla on a new card shows the first active collaborator, not the inactive ALBANI.
        Giornalista("ALBANI", "ANNA", False)
        scheda.cmdNuovo.PerformClick()
        scheda.cmdAnnulla.PerformClick()
        Assert.Equal("BIANCHI", scheda.txtCognome.Text)

        ' Retribuzioni opens the compensation window for the same collaborator and closes the
        ' card.
        scheda.cmdRetribuzioni.PerformClick()
        Assert.Equal("BIANCHI LUIGI", Forms.frmCompensi.lblNomeGiornalista.Text)
        Assert.DoesNotContain("frmAnagraficaDipendente", Finestre())
        Forms.frmMDI.Close()
    End Sub

End Class
