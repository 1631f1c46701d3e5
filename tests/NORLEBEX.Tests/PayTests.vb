Imports System.Data

''' <summary>
''' Pay records (frmCompensi: save, new, delete, browse, contracts tab, checks), the contribution rules
''' of Calcola_Compensi and Utility > Ricalcolo Contributi.
''' </summary>
Public Class PayTests

    ''' <summary>
    ''' Company 0001 open on 03/2024, with the rates of these tests: ALASS 24%, ALNAS 30% and 33% from
    ''' 07/2024, ALAGG 0,72%, INFOR 7,50 euro a month, ceiling 10.000 in 2024.
    ''' </summary>
    Private Shared Sub Azienda()
        TestEnv.Reset()
        TestEnv.NewCompany("0001", 2024, 3)
        ' Both tables are emptied first, so only these rows drive the amounts. ALNAS has two rows:
        ' the expected amounts below use 30% for March and 33% for August.
        ManageDB.Query_Execute_Trans({"DELETE * FROM TabWVALI", "DELETE * FROM TabWMax",
            "INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES ('ALASS', 2023, 1, 24)",
            "INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES ('ALNAS', 2023, 1, 30)",
            "INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES ('ALNAS', 2024, 7, 33)",
            "INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES ('ALAGG', 2023, 1, 0.72)",
            "INSERT INTO TabWVALI (Cod_aliq, Anno_Dec, Mese_Dec, V_Aliq) VALUES ('INFOR', 2023, 1, 7.5)",
            "INSERT INTO TabWMax (Anno_rif, vMax) VALUES (2024, 10000)"}, "0001")
    End Sub

    ''' <summary>A pay record written directly: Riga, payment month, Imponibile (= Compenso), insured, injury months, Modificato.</summary>
    Private Shared Function Compenso(ByVal idDip As Long, ByVal iRiga As Integer, ByVal iMese As Integer, ByVal dImponibile As Double, ByVal bAssicurato As Boolean, ByVal iMesiInf As Integer, Optional ByVal iModificato As Integer = -1) As Long
        ' Imponibile is written equal to Compenso. Str always writes a dot as the decimal
        ' separator, so 1234.57 reaches the SQL unchanged. An insured record gets flAssicurato -1
        ' and Cod_ARP 2, an uninsured one 0 and NULL. Modificato defaults to -1; the tests show
        ' that Calcola_Compensi works only on records with that mark.
        ManageDB.Query_Execute("INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, Compenso, Imponibile, nMesi, flAssicurato, Cod_ARP, m_Infortuni, Modificato) VALUES (" &
            idDip & ", " & Main.rifIDPeriodo & ", " & iRiga & ", 2024, " & iMese & ", 1, " & Str(dImponibile) & ", " & Str(dImponibile) & ", 1, " & If(bAssicurato, "-1, 2", "0, NULL") & ", " & iMesiInf & ", " & iModificato & ")", "0001")
        ' The generated id is read back by collaborator and Riga, which the callers keep distinct.
        Return Leggi("SELECT id_Compenso FROM WCOMP WHERE id_Dipendente = " & idDip & " AND Riga = " & iRiga).Rows(0)(0)
    End Function

    ''' <summary>The program's default form instances (of this thread).</summary>
    Private Shared ReadOnly Property Forms As Global.NORLEBEX.My.MyProject.MyForms
        Get
            Return Global.NORLEBEX.My.MyProject.Forms
        End Get
    End Property

    Private Shared Function Leggi(ByVal sSQL As String) As DataTable
        Dim dt As New DataTable
        ' Every read goes to company 0001, the one Azienda creates.
        ManageDB.Query_Select(sSQL, "0001", dt)
        Return dt
    End Function

    ''' <summary>The WCONTR rows of a pay record as "CODE dip azi", by code.</summary>
    Private Shared Function Contributi(ByVal idCompenso As Long) As String()
        ' Ordering by code lets the arrays compare whatever the insert order. "0.00" is formatted
        ' in the current culture, and the expected strings assume that culture uses a decimal
        ' comma, as in "ALNAS 100,00 200,00".
        Return Leggi("SELECT Cod_Aliq, CntDIP, CntAZI FROM WCONTR WHERE id_Compenso = " & idCompenso & " ORDER BY Cod_Aliq").Rows.Cast(Of DataRow) _
            .Select(Function(r) CStr(r("Cod_Aliq") & " " & Format(r("CntDIP"), "0.00") & " " & Format(r("CntAZI"), "0.00"))).ToArray()
    End Function

    ''' <summary>
    ''' frmCompensi opens as a child of the main window, whose buttons answer only when it shows: the
    ''' main window is started as the program starts it.
    ''' </summary>
    Private Shared Sub Apri(ByVal idDip As Long, ByVal idCompenso As Long)
        ' The main window is shown only once and then reused. MessageBoxAnswers catches any
        ' message it raises while opening.
        If Not Forms.frmMDI.Visible Then
            Using New MessageBoxAnswers()
                Forms.frmMDI.Show()
            End Using
        End If
        Forms.frmCompensi.ShowForm(idDip, idCompenso)
    End Sub

    <Fact>
    Public Sub Salva_AggiornaLaRigaEneInserisceUnaNuovaConMesiEContributi()
        Azienda()
        Dim idDip As Long = Giornalista("ROSSI")
        Apri(idDip, 0)
        Dim frm As frmCompensi = Forms.frmCompensi
        Assert.Equal("ROSSI MARIO", frm.lblNomeGiornalista.Text)

        ' The fields are read in the current culture, so "1000,00" means a thousand.
        frm.txtCompenso.Text = "1000" : frm.txtImponibile.Text = "1000,00"
        ' Index 1 is picked before index 0, yet WMESIC ends up holding 1/2024 and 2/2024, and
        ' nMesi is 2.
        frm.lstMesi.SetSelected(1, True) : frm.lstMesi.SetSelected(0, True)
        frm.cmdIn.PerformClick()
        ' Injury months in calendar order whatever the order they are picked in; their count follows.
        frm.lstMesi_inf.SetSelected(1, True) : frm.cmdIn_inf.PerformClick()
        frm.cbbAnno_inf.SelectedItem = "2023" : frm.lstMesi_inf.SetSelected(11, True) : frm.cmdIn_inf.PerformClick()
        Assert.Equal({"12/2023", "02/2024"}, frm.lstPeriodiInfortuni.Items.Cast(Of String).ToArray())
        Assert.Equal("2", frm.txtNmesi_Inf.Text)
        ' Two injury months at INFOR 7,50 a month give 15, shown in the culture's N format.
        Assert.Equal(Format(15, "N"), frm.lblTotaleInfortuni.Text)
        Using box As New MessageBoxAnswers()
            frm.cmdSalva.PerformClick()
            Assert.Equal({"Operazione effettuata correttamente"}, box.Texts)
        End Using

        Dim r1 As DataRow = Leggi("SELECT * FROM WCOMP WHERE Riga = 1").Rows(0)
        Assert.Equal({1000.0, 1000.0, 2.0, 2.0, 0.0}, {CDbl(r1("Compenso")), CDbl(r1("Imponibile")), CDbl(r1("nMesi")), CDbl(r1("m_Infortuni")), CDbl(r1("Modificato"))})
        Assert.Equal({"1/2024", "2/2024"}, Leggi("SELECT * FROM WMESIC WHERE id_Compenso = " & r1("id_Compenso") & " ORDER BY Mese_Cop").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Mese_Cop") & "/" & r("Anno_Cop"))).ToArray())
        Assert.Equal(2, Leggi("SELECT * FROM WMESII WHERE id_Compenso = " & r1("id_Compenso")).Rows.Count)
        ' From Azienda's rates on 1000, not insured: ALNAS 30% is 300, a third (100) to the
        ' collaborator and two thirds (200) to the company. ALAGG 0,72% is 7,20, split as 2,40 and
        ' 4,80. INFOR 2 × 7,50 = 15, all on the company.
        Assert.Equal({"ALAGG 2,40 4,80", "ALNAS 100,00 200,00", "INFOR 0,00 15,00"}, Contributi(r1("id_Compenso")))

        ' A new record keeps qualification and insurance, and is saved as Riga 2.
        frm.cmdNuova.PerformClick()
        frm.txtCompenso.Text = "500" : frm.txtImponibile.Text = "500"
        frm.lstMesi.SetSelected(2, True) : frm.cmdIn.PerformClick()
        Using box As New MessageBoxAnswers()
            frm.cmdSalva.PerformClick()
            Assert.Equal({"Operazione effettuata correttamente"}, box.Texts)
        End Using
        Dim r2 As DataRow = Leggi("SELECT * FROM WCOMP WHERE Riga = 2").Rows(0)
        Assert.Equal(500.0, CDbl(r2("Compenso")))
        ' Half of the first record's amounts: ALNAS 150 as 50 and 100, ALAGG 3,60 as 1,20 and
        ' 2,40. There is no INFOR row because this record has no injury months.
        Assert.Equal({"ALAGG 1,20 2,40", "ALNAS 50,00 100,00"}, Contributi(r2("id_Compenso")))
        Assert.Equal("Riga di retribuzione n. 2 di 2", frm.lblRiga.Text)
        ' The month at index 2 is listed as 03/2024.
        Assert.Equal("03/2024", frm.lstPeriodiLavorati.Items(0))
        frm.Close()
    End Sub

    <Fact>
    Public Sub EliminaEScorri_RinumeraLeRigheETieneLUnicoCompenso()
        Azienda()
        Dim idBianchi As Long = Giornalista("BIANCHI")
        Dim idRossi As Long = Giornalista("ROSSI")
        ' ROSSI already has Riga 1 from Giornalista, so these two become Riga 2 and 3 of 3.
        Dim id2 As Long = Compenso(idRossi, 2, 3, 100, True, 1)
        Dim id3 As Long = Compenso(idRossi, 3, 3, 200, False, 0)
        ' Only Riga 2 gets a covered month, an injury month and a contribution, so the delete can
        ' be checked on every child table.
        ManageDB.Query_Execute_Trans({"INSERT INTO WMESIC (id_Compenso, Mese_Cop, Anno_Cop) VALUES (" & id2 & ", 3, 2024)",
                                      "INSERT INTO WMESII (id_Compenso, Mese_inf, Anno_inf) VALUES (" & id2 & ", 3, 2024)",
                                      "INSERT INTO WCONTR (id_Compenso, Cod_Aliq, CntDIP, CntAZI) VALUES (" & id2 & ", 'ALNAS', 10, 20)"}, "0001")
        Apri(idRossi, id2)
        Dim frm As frmCompensi = Forms.frmCompensi
        Assert.Equal("Riga di retribuzione n. 2 di 3", frm.lblRiga.Text)
        frm.cmdCompSucc.PerformClick()
        Assert.Equal("Riga di retribuzione n. 3 di 3", frm.lblRiga.Text)
        ' Riga 3 has no other scheme, Riga 2 had one.
        Assert.Null(frm.cbbRegimiPrevidenziali.SelectedValue)
        Assert.False(frm.cmdCompSucc.Enabled)
        frm.cmdCompPrec.PerformClick()
        Assert.Equal("100,00", frm.txtCompenso.Text)

        Using box As New MessageBoxAnswers(DialogResult.Yes)
            frm.cmdElimina.PerformClick()
            Assert.Equal({"Si conferma l'eliminazione del compenso?", "Operazione effettuata correttamente"}, box.Texts)
        End Using
        ' The delete moves the old Riga 3 down to Riga 2 with its Compenso of 200; Riga 1 keeps 0.
        Assert.Equal({"1:0", "2:200"}, Leggi("SELECT Riga, Compenso FROM WCOMP WHERE id_Dipendente = " & idRossi & " ORDER BY Riga").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Riga") & ":" & r("Compenso"))).ToArray())
        ' The id of the deleted record must be gone from the child tables as well as from WCOMP.
        For Each sTabella As String In {"WCONTR", "WMESIC", "WMESII", "WCOMP"}
            Assert.Empty(Leggi("SELECT * FROM " & sTabella & " WHERE id_Compenso = " & id2).Rows)
        Next
        ' The form moves to Riga 1 of the two that are left.
        Assert.Equal("Riga di retribuzione n. 1 di 2", frm.lblRiga.Text)

        ' Previous collaborator in surname order, then none before him; his only record stays.
        frm.cmdDipPrec.PerformClick()
        Assert.Equal("BIANCHI MARIO", frm.lblNomeGiornalista.Text)
        frm.cmdDipPrec.PerformClick()
        ' BIANCHI comes first by surname, so a second click leaves the button disabled.
        Assert.False(frm.cmdDipPrec.Enabled)
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            frm.cmdElimina.PerformClick()
            Assert.Equal({"Non è possibile eliminare l'unico compenso del giornalista."}, box.Texts)
        End Using
        Assert.Single(Leggi("SELECT * FROM WCOMP WHERE id_Dipendente = " & idBianchi).Rows)
        frm.Close()
    End Sub

    <Fact>
    Public Sub Contratti_SalvaModificaEdEliminaComeLiLegganoIControlli()
        Azienda()
        Dim idDip As Long = Giornalista("ROSSI")
        ' Every record gets 1000 and a covered month of 03/2024. The check for pay without months
        ' worked then finds nothing, and only the contract is left to check.
        ManageDB.Query_Execute_Trans({"UPDATE WCOMP SET Compenso = 1000, Imponibile = 1000",
            "INSERT INTO WMESIC (id_Compenso, Mese_Cop, Anno_Cop) SELECT id_Compenso, 3, 2024 FROM WCOMP"}, "0001")
        Apri(idDip, 0)
        Dim frm As frmCompensi = Forms.frmCompensi

        frm.TabControl1.SelectedTab = frm.TabPage2
        frm.cmdNuovoEvento.PerformClick()
        ' As the asserts below show, type index 0 is stored as "D" (fixed term) and end-cause
        ' index 1 is stored as A02, shown as "Scadenza del termine".
        frm.cbbTipoImpiego.SelectedIndex = 0
        frm.dtpInizioEvento.Value = New Date(2024, 2, 1)
        frm.dtpFineEvento.Checked = True
        frm.dtpFineEvento.Value = New Date(2024, 12, 31)
        frm.cbbCausaFine.SelectedIndex = 1
        Using box As New MessageBoxAnswers()
            frm.cmdSalvaEvento.PerformClick()
            Assert.Equal({"Operazione effettuata correttamente"}, box.Texts)
        End Using
        Dim ev As DataRow = Leggi("SELECT * FROM EVENTI_GS").Rows(0)
        ' Dates are stored as dd/MM/yyyy text, and Data_fine_a, which no control set, stays empty.
        Assert.Equal({Main.rifIDPeriodo & "", idDip & "", "01/02/2024", "31/12/2024", "", "A02", "D"},
                     {ev("Id_Periodo") & "", ev("Id_Dipendente") & "", ev("Data_inizio_c"), ev("Data_fine_c"), ev("Data_fine_a"), ev("Cod_evento"), ev("TipoImpiego")})
        Assert.Equal("Tempo determinato|01/02/2024|31/12/2024||Scadenza del termine", String.Join("|", frm.lstEventi.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
        ' A fixed-term contract that has an end date raises no anomaly.
        Assert.Empty(Main.ControlliPreStampe(Main.rifIDPeriodo).Rows)

        ' The selected contract is changed in place.
        frm.lstEventi.Items(0).Selected = True
        ' Type index 1 is stored as "I". Unchecking the end date empties Data_fine_c, and cause
        ' index 2 gives A03.
        frm.cbbTipoImpiego.SelectedIndex = 1
        frm.dtpFineEvento.Checked = False
        frm.cbbCausaFine.SelectedIndex = 2
        Using box As New MessageBoxAnswers()
            frm.cmdSalvaEvento.PerformClick()
        End Using
        ' A single row is updated in place: one delete below empties the table.
        ev = Leggi("SELECT * FROM EVENTI_GS").Rows(0)
        Assert.Equal({"", "A03", "I"}, {ev("Data_fine_c"), ev("Cod_evento"), ev("TipoImpiego")})

        frm.lstEventi.Items(0).Selected = True
        Using box As New MessageBoxAnswers(DialogResult.Yes)
            frm.cmdEliminaEvento.PerformClick()
            Assert.Equal({"Si conferma l'eliminazione del contratto?", "Operazione effettuata correttamente"}, box.Texts)
        End Using
        Assert.Empty(Leggi("SELECT * FROM EVENTI_GS").Rows)
        Assert.Empty(frm.lstEventi.Items)
        frm.Close()
    End Sub

    <Fact>
    Public Sub RicalcoloContributi_RiscriveIContributiDiOgniCompenso()
        Azienda()
        Dim idDip As Long = Giornalista("ROSSI")
        ' Modificato is 0 on every record, yet the recalculation below still rewrites its
        ' contributions.
        ManageDB.Query_Execute("UPDATE WCOMP SET Compenso = 1000, Imponibile = 1000, flAssicurato = -1, Cod_ARP = 1, Modificato = 0", "0001")
        Dim id1 As Long = Leggi("SELECT id_Compenso FROM WCOMP").Rows(0)(0)
        ' A stale ALNAS row that the recalculation must replace.
        ManageDB.Query_Execute("INSERT INTO WCONTR (id_Compenso, Cod_Aliq, CntDIP, CntAZI) VALUES (" & id1 & ", 'ALNAS', 1, 2)", "0001")
        Using New MessageBoxAnswers()
            If Not Forms.frmMDI.Visible Then Forms.frmMDI.Show()
        End Using
        ' The item is enabled by hand so the click below runs the recalculation.
        Forms.frmMDI.RicalcoloConToolStripMenuItem.Enabled = True

        Using box As New MessageBoxAnswers(DialogResult.Yes)
            Forms.frmMDI.RicalcoloConToolStripMenuItem.PerformClick()
            Assert.Equal({"Effettuare il ricalcolo dei contributi?", "Operazione effettuata correttamente"}, box.Texts)
        End Using
        ' Insured at 24% on 1000 gives 240, split as 80 and 160, and the stale ALNAS row is gone.
        Assert.Equal({"ALASS 80,00 160,00"}, Contributi(id1))
    End Sub

    ''' <summary>
    ''' Amounts worked out by hand (see Calcola_Compensi): rate of the payment month, yearly ceiling over
    ''' the records paid earlier in the year, insured or not, injury months, thirds rounded to the cent.
    ''' </summary>
    <Fact>
    Public Sub CalcolaCompensi_ApplicaAliquoteMassimaleEInfortuni()
        Azienda()
        Dim idRossi As Long = Giornalista("ROSSI")
        Dim idBianchi As Long = Giornalista("BIANCHI")
        ' Every record is cleared, so only the records below take part.
        ManageDB.Query_Execute("DELETE * FROM WCOMP", "0001")
        ' ROSSI, not insured: 03/2024 6.000 (2 injury months), 08/2024 6.000 (33%, 3.500 left under the
        ' ceiling), 09/2024 1.000 (ceiling reached); 02/2024 500 is not marked, so it is left as it is,
        ' but it counts for the ceiling.
        Dim idMar As Long = Compenso(idRossi, 1, 3, 6000, False, 2)
        ' In August, 6.000 from March plus 500 from February leave 3.500 under the 10.000 ceiling.
        ' At 33% that is 1.155, split as 385 and 770. ALAGG 0,72% of 3.500 is 25,20, split as 8,40
        ' and 16,80.
        Dim idAgo As Long = Compenso(idRossi, 2, 8, 6000, False, 0)
        ' By September the ceiling is spent, so both rows are still written, at 0.
        Dim idSet As Long = Compenso(idRossi, 3, 9, 1000, False, 0)
        ' With Modificato 0 it gets no contribution rows, but it still uses up 500 of the ceiling.
        Dim idFeb As Long = Compenso(idRossi, 4, 2, 500, False, 0, 0)
        ' BIANCHI, insured: 1.234,57 at 24% = 296,30 (98,77 + 197,53); an injury-only record.
        Dim idAss As Long = Compenso(idBianchi, 1, 3, 1234.57, True, 0)
        ' An amount of 0 with one injury month yields only INFOR, 7,50 on the company side.
        Dim idInf As Long = Compenso(idBianchi, 2, 3, 0, True, 1)

        ' It is called with Nothing and recomputes every marked record; here it returns True.
        Assert.True(Forms.frmCompensi.Calcola_Compensi(Nothing))

        Assert.Equal({"ALAGG 14,40 28,80", "ALNAS 600,00 1200,00", "INFOR 0,00 15,00"}, Contributi(idMar))
        Assert.Equal({"ALAGG 8,40 16,80", "ALNAS 385,00 770,00"}, Contributi(idAgo))
        Assert.Equal({"ALAGG 0,00 0,00", "ALNAS 0,00 0,00"}, Contributi(idSet))
        Assert.Empty(Contributi(idFeb))
        Assert.Equal({"ALASS 98,77 197,53"}, Contributi(idAss))
        Assert.Equal({"INFOR 0,00 7,50"}, Contributi(idInf))
        ' After the run, no record is left marked.
        Assert.Empty(Leggi("SELECT * FROM WCOMP WHERE Modificato = -1").Rows)
    End Sub

    ''' <summary>The save refuses a payment month okPeriodo does not admit, and nothing is written.</summary>
    <Fact>
    Public Sub Controlli_RifiutanoIlSalvataggio()
        Azienda()
        Dim idDip As Long = Giornalista("ROSSI")
        Apri(idDip, 0)
        Dim frm As frmCompensi = Forms.frmCompensi
        frm.txtCompenso.Text = "3000" : frm.txtImponibile.Text = "3000"
        ' Month 4 falls after the open period 03/2024.
        frm.cbbMesePagamento.SelectedItem = "4"
        Using box As New MessageBoxAnswers()
            frm.cmdSalva.PerformClick()
            Assert.Equal("Periodo successivo alla denuncia !", box.AllText())
        End Using
        ' Nothing was saved: the record made with the collaborator still holds Compenso 0.
        Assert.Equal(0.0, CDbl(Leggi("SELECT Compenso FROM WCOMP").Rows(0)(0)))
        frm.Close()
    End Sub

End Class
