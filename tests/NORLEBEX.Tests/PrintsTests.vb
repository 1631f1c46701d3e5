Imports System.IO

''' <summary>
''' Runs the action given for a form name on each modal window of that name once it is shown. The
''' action is posted, so it may open further modal windows (driven by the same object).
''' </summary>
Public Class FinestreModali
    Implements IDisposable

    ''' <summary>
    ''' Actions are keyed by Form.Name, so the match is on the window's name and not on its caption
    ''' or type. Calling Su again with the same name replaces the earlier action.
    ''' </summary>
    Private ReadOnly azioni As New Dictionary(Of String, Action(Of Form))
    ''' <summary>
    ''' Holds windows that have already been given their action. A form stays in this set while it
    ''' is visible, so each showing gets its action once even though the timer sees the form on
    ''' every tick.
    ''' </summary>
    Private ReadOnly gestite As New HashSet(Of Form)
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, and it keeps ticking inside the message loop of
    ''' ShowDialog. That is how it sees a modal window while the code that opened the window is
    ''' still blocked.
    ''' </summary>
    Private WithEvents tmr As New Timer With {.Interval = 100}

    Public Sub New()
        ' The timer starts at construction. A window shown before its name is registered is still
        ' caught on a later tick, as long as it is still visible.
        tmr.Start()
    End Sub

    Public Sub Su(ByVal sNomeForm As String, ByVal azione As Action(Of Form))
        azioni(sNomeForm) = azione
    End Sub

    Private Sub tmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr.Tick
        ' Closed or hidden windows are dropped from the set. A reused instance, such as a My.Forms
        ' default instance shown a second time, is then handled again when it is next shown.
        gestite.RemoveWhere(Function(f) f.IsDisposed OrElse Not f.Visible)
        ' The loop runs over a snapshot, so it stays valid if forms open or close during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            ' HashSet.Add returns False for a form already in the set, so this one call both
            ' checks the window and marks it as handled.
            If f.Visible AndAlso f.Modal AndAlso azioni.ContainsKey(f.Name) AndAlso gestite.Add(f) Then
                Dim azione As Action(Of Form) = azioni(f.Name)
                Dim frm As Form = f
                ' BeginInvoke queues the action instead of running it inside Tick, so the tick
                ' returns at once. An action that opens another modal window then runs that
                ' window's loop outside the handler, and the timer keeps ticking inside it.
                f.BeginInvoke(New MethodInvoker(Sub() azione(frm)))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer is stopped before it is disposed, so no tick reaches a test that has finished.
        tmr.Stop()
        tmr.Dispose()
    End Sub
End Class

''' <summary>
''' Totali e Stampe (frmTotaliStampe) and the prints of frmStampe: totals into WRAG, WRDip and F24,
''' the list and its sorting, types 2, 4, 9-12, print preview and PDF.
''' </summary>
Public Class PrintsTests

    ''' <summary>
    ''' A company (period 03/2024) with three collaborators and their pay records, contribution rows
    ''' as Calcola_Compensi writes them: ROSSI insured (ALASS), BIANCHI not insured with two injury
    ''' months (ALNAS, ALAGG, INFOR), VERDI paid in 12/2023 (arrears).
    ''' </summary>
    Friend Shared Sub PreparaCompensi(ByVal sCodAzienda As String)
        ' The environment is reset and one company with one period is created. The period id read
        ' right after this ties every row below to that period.
        TestEnv.Reset()
        TestEnv.NewCompany(sCodAzienda, 2024, 3)
        Dim p As Long = Main.rifIDPeriodo
        Dim s As New List(Of String)
        ' In each record, Ass uses -1 and 0 as Access booleans. Mesic holds the coverage months
        ' and Mesii the injury months, as "year,month" text pasted straight into VALUES. Each
        ' Contr entry is "code, collaborator share, committente share".
        Dim coll = {
            New With {.Id = 1, .CF = "RSSMRA80A01H501U", .Cog = "ROSSI", .Nom = "MARIO", .Ass = -1, .Comp = 1500, .Anno = 2024, .Mese = 3, .Qual = 1, .Mesic = {"2024,3"}, .Mesii = New String() {},
                      .Contr = {"'ALASS', 120, 240"}},
            New With {.Id = 2, .CF = "BNCNNA85M41F205X", .Cog = "BIANCHI", .Nom = "ANNA", .Ass = 0, .Comp = 3200, .Anno = 2024, .Mese = 3, .Qual = 2, .Mesic = {"2024,2", "2024,3"}, .Mesii = {"2024,2", "2024,3"},
                      .Contr = {"'ALNAS', 352, 704", "'ALAGG', 7.68, 15.36", "'INFOR', 0, 1"}},
            New With {.Id = 3, .CF = "VRDLCU75C15L219Z", .Cog = "VERDI", .Nom = "LUCA", .Ass = 0, .Comp = 800, .Anno = 2023, .Mese = 12, .Qual = 3, .Mesic = {"2023,12"}, .Mesii = New String() {},
                      .Contr = {"'ALNAS', 85.33, 170.67", "'ALAGG', 1.92, 3.84"}}}
        ' Id serves as both the employee key and the pay-record key, so each collaborator has
        ' exactly one WCOMP row, with Riga 1.
        For Each c In coll
            s.Add("INSERT INTO DIPENDENTI (id_Dipendente, Cod_fiscale, Cognome, Nome, Data_nascita, Loc_nascita, Prov_nascita, Sesso, Indirizzo, Loc_residenza, Prov_residenza, Cap_residenza, Nazione_residenza, MatricolaAz) VALUES (" &
                  c.Id & ", '" & c.CF & "', '" & c.Cog & "', '" & c.Nom & "', '15/03/1980', 'ROMA', 'RM', 'M', 'Via Milano 3', 'ROMA', 'RM', '00185', 'ITALIA', '')")
            s.Add("INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flDipendente, flCoCoCo) VALUES (" & c.Id & ", " & p & ", -1, -1, 0, 0, -1)")
            ' nMesi and m_Infortuni are the lengths of the two month lists, which gives 2 and 2
            ' for collaborator 2 and 1 and 0 for the others. Cod_ARP is 1 only when Ass is -1.
            s.Add("INSERT INTO WCOMP (id_Compenso, id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_Qualifica, Compenso, Imponibile, nMesi, flAssicurato, Cod_ARP, m_Infortuni, Modificato) VALUES (" &
                  c.Id & ", " & c.Id & ", " & p & ", 1, " & c.Anno & ", " & c.Mese & ", " & c.Qual & ", " & c.Comp & ", " & c.Comp & ", " & c.Mesic.Length & ", " & c.Ass & ", " & If(c.Ass = -1, 1, 0) & ", " & c.Mesii.Length & ", 0)")
            For Each m As String In c.Mesic : s.Add("INSERT INTO WMESIC (id_Compenso, Anno_Cop, Mese_Cop) VALUES (" & c.Id & ", " & m & ")") : Next
            For Each m As String In c.Mesii : s.Add("INSERT INTO WMESII (id_Compenso, Anno_inf, Mese_inf) VALUES (" & c.Id & ", " & m & ")") : Next
            For Each w As String In c.Contr : s.Add("INSERT INTO WCONTR (ID_Compenso, Cod_Aliq, CntDIP, CntAZI) VALUES (" & c.Id & ", " & w & ")") : Next
            ' Each collaborator gets one EVENTI_GS row starting 01/01/2023 with TipoImpiego 'I'.
            ' The R row of WRDip is built from this row.
            s.Add("INSERT INTO EVENTI_GS (Id_Periodo, Id_Dipendente, Data_inizio_c, Data_fine_c, Data_fine_a, Cod_evento, TipoImpiego) VALUES (" & p & ", " & c.Id & ", '01/01/2023', '', '', '', 'I')")
        Next
        ' All the statements run in one transaction against the company's archive.
        ManageDB.Query_Execute_Trans(s.ToArray(), sCodAzienda)
    End Sub

    ''' <summary>
    ''' Reads from the company that is currently open (Main.rifCodAzienda), which NewCompany has set
    ''' inside PreparaCompensi.
    ''' </summary>
    Friend Shared Function Leggi(ByVal sSQL As String) As DataTable
        Dim dt As New DataTable
        ManageDB.Query_Select(sSQL, Main.rifCodAzienda, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Returns the text of one column for every row, in displayed order, so a sort can be checked.
    ''' </summary>
    Private Shared Function Righe(ByVal lst As ListView, ByVal iColonna As Integer) As String()
        Return lst.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(iColonna).Text).ToArray()
    End Function

    <Fact>
    Public Sub TotaliStampe_ScriveTotaliWRAGWRDipEF24_ElencoOrdinabile()
        PreparaCompensi("0001")
        Dim frm As frmTotaliStampe = NORLEBEX.My.MyProject.Forms.frmTotaliStampe
        Using box As New MessageBoxAnswers()
            frm.Show()
            ' The combo lists the arrears month, then the month being declared, then Totali, and
            ' it opens with the declared month selected.
            Assert.Equal({"12/2023", "03/2024", "Totali"}, frm.cbbPeriodo.Items.Cast(Of String).ToArray())
            Assert.Equal("03/2024", frm.cbbPeriodo.SelectedItem)
            ' The month: its four contribution codes, collaborator and committente shares.
            Assert.Equal({"QUOTE A CARICO PARASUBORDINATO ASS/PEN ALTRO ENTE|1|1.500,00|120,00", "QUOTE A CARICO COMMITTENTE ASSICURATI/PENSIONATI|1|1.500,00|240,00",
                          "QUOTE A CARICO PARASUBORDINATO NON ASS/PEN ALTRO ENTE|1|3.200,00|352,00", "QUOTE A CARICO COMMITTENTE NON ASSICURATI/PENSIONATI|1|3.200,00|704,00",
                          "CONTRIBUTO ASSICURAZIONE INFORTUNI|1|0,00|1,00", "CONTRIBUTI PER PRESTAZIONI TEMPORANEE Collaboratori|1|3.200,00|7,68",
                          "CONTRIBUTI PER PRESTAZIONI TEMPORANEE Azienda|1|3.200,00|15,36"},
                         frm.lstCompensi.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(si) si.Text))).ToArray())
            ' This is the sum of the seven rows for the month: 120 + 240 + 352 + 704 + 1 + 7,68 +
            ' 15,36 = 1.440,04.
            Assert.Equal("1.440,04", frm.txtTotaleCompensi.Text)

            ' Choosing Totali brings in the arrears record, so the non-insured committente row in
            ' WRAG now totals 3.200 + 800 = 4.000.
            frm.cbbPeriodo.SelectedItem = "Totali"
            Assert.Equal(4000.0, CDbl(Leggi("SELECT Imponibile FROM WRAG WHERE Descrizione LIKE 'QUOTE A CARICO COMMITTENTE NON%'").Rows(0)(0)))
            ' The arrears shares add 85,33 + 170,67 + 1,92 + 3,84 = 261,76, and 1.440,04 + 261,76
            ' = 1.701,80.
            Assert.Equal("1.701,80", frm.txtTotaleCompensi.Text)

            ' Sorting by Somme a debito goes by amount (1,00 before 15,36 before 1.312,00).
            Dim ordina = GetType(frmTotaliStampe).GetMethod("lstCompensi_ColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' The private handler is invoked through reflection, as a click on the header of
            ' column 3 would invoke it. In Totali, rows with the same code are merged across
            ' months: 352 + 85,33 = 437,33 and 7,68 + 1,92 = 9,60.
            ordina.Invoke(frm, {frm.lstCompensi, New ColumnClickEventArgs(3)})
            ' The order is by numeric value; a plain text sort would put 120,00 before 19,20.
            Assert.Equal({"1,00", "9,60", "19,20", "120,00", "240,00", "437,33", "874,67"}, Righe(frm.lstCompensi, 3))
            ' A second click on the same column reverses the order, so the largest amount comes
            ' first.
            ordina.Invoke(frm, {frm.lstCompensi, New ColumnClickEventArgs(3)})
            Assert.Equal("874,67", Righe(frm.lstCompensi, 3)(0))
            Assert.Empty(box.Texts)
        End Using
        ' The form is closed after the Using block, so any message raised while closing is not
        ' among the texts checked above.
        frm.Close()

        ' WRDip: one C row per pay record with its shares, I rows with the injury months, R rows with the contract.
        Dim dt As DataTable = Leggi("SELECT Nominativo, Periodo, tRec, StringaMesi, vALNAS_D, vALNAS_A, c_Infortuni FROM WRDip WHERE Cod_fiscale = 'BNCNNA85M41F205X' ORDER BY tRec")
        Assert.Equal({"C", "I", "R"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("tRec"))).ToArray())
        Assert.Equal("BIANCHI ANNA|03/2024|02/2024 03/2024|352|704|1", String.Join("|", dt.Rows(0)("Nominativo"), dt.Rows(0)("Periodo"), dt.Rows(0)("StringaMesi"), dt.Rows(0)("vALNAS_D"), dt.Rows(0)("vALNAS_A"), dt.Rows(0)("c_Infortuni")))
        Assert.Equal("02/2024 03/2024", Trim(dt.Rows(1)("StringaMesi")))
        ' The R row keeps the contract in StringaMesi: the employment type taken from EVENTI_GS,
        ' followed by its start date.
        Assert.StartsWith("I01/01/2023", CStr(dt.Rows(2)("StringaMesi")))

        ' F24: per month, obligatory (ASS/NAS) and temporary benefits (AGG + injury); arrears as CGS2/TGS2.
        dt = Leggi("SELECT Mese, Anno, Cod_Trib, Cod_Id, Importo FROM F24 ORDER BY Anno, Mese, Cod_Trib")
        ' The totals add up as follows. CGS1 1416 = 120 + 240 + 352 + 704. TGS1 24,04 = 7,68 +
        ' 15,36 + 1 for injury. CGS2 256 = 85,33 + 170,67. TGS2 5,76 = 1,92 + 3,84.
        Assert.Equal({"12|2023|CGS2|00001|256", "12|2023|TGS2|00001|5,76", "3|2024|CGS1|00001|1416", "3|2024|TGS1|00001|24,04"},
                     dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) CStr(v)))).ToArray())
    End Sub

    <Fact>
    Public Sub Stampe_DaTotaliStampe_DenunciaDettaglioF24_AnteprimaEPDF()
        PreparaCompensi("0001")
        ' VERDI's record is a correction: its taxable amount is negative.
        ManageDB.Query_Execute("UPDATE WCOMP SET Imponibile = -800 WHERE id_Compenso = 3", "0001")
        Dim frm As frmTotaliStampe = NORLEBEX.My.MyProject.Forms.frmTotaliStampe
        ' These are filled by the modal handlers, which run while frm.cmdStampa.PerformClick is
        ' still blocked, so the asserts after the Using block see their values.
        Dim pagine As New List(Of String)
        Dim iFogli As Integer
        Dim iPDF As Integer
        Dim sStampe As String = Path.Combine(TestEnv.AppDir, "Stampe")
        ' The folder is removed first, so the final GetFiles check sees only what this run wrote.
        If Directory.Exists(sStampe) Then Directory.Delete(sStampe, True)
        Using box As New MessageBoxAnswers(), modali As New FinestreModali()
            frm.Show()
            frm.cbbPeriodo.SelectedItem = "Totali"
            ' The preview of the default option is read first, then options 2 and 3. Option 1 is
            ' then printed once to preview and twice with PDF checked, which opens one PDF window
            ' per click.
            modali.Su("frmStampe", Sub(f)
                                       Dim st As frmStampe = CType(f, frmStampe)
                                       pagine.Add(st.WBAnteprima.DocumentText)
                                       st.opbStampa2.Checked = True
                                       pagine.Add(st.WBAnteprima.DocumentText)
                                       st.opbStampa3.Checked = True
                                       pagine.Add(st.WBAnteprima.DocumentText)
                                       st.opbStampa1.Checked = True
                                       st.cmdStampa.PerformClick()
                                       st.chkPDF.Checked = True
                                       st.cmdStampa.PerformClick()
                                       st.cmdStampa.PerformClick()
                                       st.cmdChiudi.PerformClick()
                                   End Sub)
            modali.Su("AnteprimaDiStampa", Sub(f)
                                               ' Counts the page panels in the preview window, then
                                               ' closes the window so that the print click can
                                               ' return.
                                               iFogli = f.Controls.OfType(Of FlowLayoutPanel).Single().Controls.Count
                                               f.Close()
                                           End Sub)
            ' The first PDF is given up (Chiudi), the second written with the proposed folder.
            modali.Su("frmGeneraPDF", Sub(f)
                                          Dim g As frmGeneraPDF = CType(f, frmGeneraPDF)
                                          iPDF += 1
                                          Assert.Equal(sStampe, g.txtCartella.Text.Replace("\", "/"))
                                          ' In the first window Chiudi gives up the PDF, so no
                                          ' file is written and no message appears. The second
                                          ' window names the file and generates it.
                                          If iPDF = 1 Then g.cmdChiudi.PerformClick() : Exit Sub
                                          g.txtNomeFile.Text = "Denuncia"
                                          g.cmdGenera.PerformClick()
                                      End Sub)
            frm.cmdStampa.PerformClick()
            frm.Close()
            ' There is exactly one message, which means the previews and the PDF that was given up
            ' raised none.
            Assert.Equal({"Operazione terminata correttamente"}, box.Texts.ToArray())
        End Using

        ' There is one page for each option read in the frmStampe handler, in the order they were
        ' read.
        Assert.Equal(3, pagine.Count)
        Assert.Contains("<td style='text-align: left; width:55%; font-family: Arial; font-size: 12'>QUOTE A CARICO COMMITTENTE NON ASSICURATI/PENSIONATI</td>", pagine(0))
        Assert.Contains("TOTALE DA VERSARE ALL'INPGI: &nbsp;&nbsp;1.701,80", pagine(0))
        ' Pay detail: each collaborator with the description of his own qualification.
        Assert.Contains("BIANCHI ANNA", pagine(1))
        Assert.Contains("Collaboratore coordinato e continuativo direttore", pagine(1))
        Assert.Contains("Collaboratore etero-organizzato", pagine(1))
        ' The corrected record shows its compensation of 800,00 next to its negative taxable
        ' amount.
        Assert.Contains(">800,00</td><td style='text-align: center; font-family: Arial; font-size: 10'>-800,00</td>", pagine(1))
        ' This is the arrears F24 row, with the same 256,00 the first test checks in the CGS2 row.
        Assert.Contains(">CGS2</td><td style='text-align: center; font-family: Arial; font-size: 12'>00001</td><td style='text-align: center; font-family: Arial; font-size: 12'>12 / 2023</td><td style='text-align: right; font-family: Arial; font-size: 12'>256,00<", pagine(2))
        Assert.True(iFogli >= 1)
        Dim sPDF As String = Path.Combine(sStampe, "Denuncia.pdf")
        ' Every PDF file begins with the four bytes "%PDF".
        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(sPDF), 0, 4))
        ' Only Denuncia.pdf is in the folder, because the first PDF, which was given up, left no
        ' file.
        Assert.Equal({sPDF}, Directory.GetFiles(sStampe))
    End Sub

    <Fact>
    Public Sub Stampe_TabelleDiBase()
        PreparaCompensi("0001")
        ' Each page is keyed by the print title that is current when its preview opens.
        Dim pagine As New Dictionary(Of String, String)
        Dim mdi As frmMDI = NORLEBEX.My.MyProject.Forms.frmMDI
        Using box As New MessageBoxAnswers(), modali As New FinestreModali()
            modali.Su("frmStampe", Sub(f)
                                       ' Concatenating "" turns a Nothing title into an empty key
                                       ' instead of failing.
                                       pagine(Main.rifTitoloStampa & "") = CType(f, frmStampe).WBAnteprima.DocumentText
                                       CType(f, frmStampe).cmdChiudi.PerformClick()
                                   End Sub)
            ' Utility > Tabelle di base, enabled once a period is open.
            mdi.TabelleDiBaseToolStripMenuItem.Enabled = True
            ' Each item opens its table in frmStampe. The handler records the page and closes the
            ' window before PerformClick returns and the next item is clicked.
            For Each voce As ToolStripMenuItem In mdi.TabelleDiBaseToolStripMenuItem.DropDownItems
                voce.PerformClick()
            Next
            Assert.Empty(box.Texts)
        End Using

        Assert.Contains(">MAL</td><td style='text-align: left; font-family: Arial; font-size: 12'>Malattia</td>", pagine("TabellaEventi"))
        Assert.Contains(">ORD</td><td style='text-align: left; font-family: Arial; font-size: 12'>Rapporto ordinario</td>", pagine("TabellaStatus"))
        ' Qualifications of the period's contract (1), the base ones in bold, with their relief.
        Assert.Contains("<b>Redattore ordinario</b>", pagine("TabellaQualifiche"))
        Assert.Contains(">Redattore a tempo determinato</td>", pagine("TabellaQualifiche"))
        Assert.Contains("Esonero contributivo legge 190/2014", pagine("TabellaQualifiche"))
        ' Base qualifications appear only in bold, so no plain cell holds the bare name.
        Assert.DoesNotContain(">Redattore<", pagine("TabellaQualifiche"))
        ' Status/events: each status once, its events under it.
        Dim sLegame As String = pagine("LegameStatusEventi")
        ' A status row carries its code and description in bold, with its first event in the same
        ' row. Later events, such as MAL, have a blank first cell.
        Assert.Contains("<b>ORD</b></td><td style='text-align: left; font-family: Arial; font-size: 12'><b>Rapporto ordinario</b></td><td style='text-align: center; font-family: Arial; font-size: 12'>CESS</td>", sLegame)
        Assert.Contains("&nbsp;</td><td style='text-align: center; font-family: Arial; font-size: 12'>MAL</td><td style='text-align: left; font-family: Arial; font-size: 12'>Malattia</td>", sLegame)
    End Sub

End Class
