' Edits the Gestione Separata pay records (WCOMP rows) of one collaborator in the open period,
' together with their months worked (WMESIC), injury months (WMESII), computed contributions
' (WCONTR) and the collaborator's contracts (EVENTI_GS). ShowForm must run first: it fills
' objCompensi with the collaborator's rows in Riga order and sets iRiga, and every handler reads
' the shown record through objCompensi.Rows(iRiga). CaricaCompenso copies that row into the
' controls, with flFineLoad held False meanwhile. Saving sends WCOMP plus the month rows in one
' statement batch, marks the record Modificato, runs Calcola_Compensi to rewrite WCONTR for all
' marked records, then reopens through ShowForm. bNewCompenso, set by cmdNuova and cleared by
' navigation or cancel, chooses between INSERT and UPDATE.
Partial Public Class frmCompensi
    Inherits System.Windows.Forms.Form

#Region "Variabili Locali"
    ''' <summary>
    ''' DIPENDENTI joined with WCOMP for the collaborator in rifIDPeriodo, ordered by Riga. ShowForm
    ''' replaces it; nothing else reloads it, so after a save or delete it is stale until ShowForm
    ''' runs again.
    ''' </summary>
    Dim objCompensi As DataTable
    ''' <summary>
    ''' Index into objCompensi of the shown record, 0 to Rows.Count - 1. Since Riga runs 1..n, the
    ''' shown Riga is iRiga + 1.
    ''' </summary>
    Dim iRiga As Integer
    ''' <summary>
    ''' True from cmdNuova until a save, cancel or move. While True, the controls hold a record that
    ''' is not yet in objCompensi, and cmdSalva inserts instead of updating.
    ''' </summary>
    Dim bNewCompenso As Boolean
    ''' <summary>
    ''' False while code fills the controls, so chkAssicurato_CheckedChanged ignores changes it did
    ''' not get from the user; CaricaCompenso sets the scheme combo's Enabled itself.
    ''' </summary>
    Dim flFineLoad As Boolean
#End Region

#Region " Codice generato da Progettazione Windows Form "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses of this class can attach to their events.
    ''' </summary>
    Friend WithEvents cbbAnnoPagamento As System.Windows.Forms.ComboBox
    Friend WithEvents cbbMesePagamento As System.Windows.Forms.ComboBox
    Friend WithEvents chkAssicurato As System.Windows.Forms.CheckBox
    Friend WithEvents cbbQualifica As System.Windows.Forms.ComboBox
    Friend WithEvents cbbRegimiPrevidenziali As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCompSucc As System.Windows.Forms.Button
    Friend WithEvents cmdCompPrec As System.Windows.Forms.Button
    Friend WithEvents lstPeriodiLavorati As System.Windows.Forms.ListBox
    Friend WithEvents txtImponibile As System.Windows.Forms.TextBox
    Friend WithEvents txtCompenso As System.Windows.Forms.TextBox
    Friend WithEvents lstPeriodiInfortuni As System.Windows.Forms.ListBox
    Friend WithEvents txtNmesi_Inf As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Checks the payment month, then writes the shown record and its month lists in one batch. It
    ''' recomputes contributions and reopens the form on the saved record.
    ''' </summary>
    Private Sub cmdSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalva.Click
        'Eseguo le verifiche superficiali dei controlli
        If Controlli() = False Then Exit Sub

        Try


            ' New record: its ID_Compenso does not exist yet, so the month rows locate it by
            ' collaborator, period and Riga.
            If bNewCompenso = True Then
                Dim arrTransaction() As String
                Dim i, iNumInf As Integer
                Dim objTmpTable As DataTable


                '' INSERISCO NUOVO COMPENSO E, CONTESTUALMENTE, TUTTI I PERIODI LAVORATI

                ReDim Preserve arrTransaction(0)
                ' Values are joined straight into the SQL text. The new Riga is Rows.Count + 1 (3
                ' stored records give Riga 4), which relies on Riga staying 1..n, as cmdElimina
                ' keeps it.
                arrTransaction(0) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Cod_Qualifica, Compenso,  "
                arrTransaction(0) &= " Imponibile, nMesi, Anno_Comp, Mese_Comp, flAssicurato, Cod_Arp, m_Infortuni, Modificato ) "
                arrTransaction(0) &= " VALUES ("
                arrTransaction(0) &= objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                arrTransaction(0) &= "," & rifIDPeriodo
                arrTransaction(0) &= "," & objCompensi.Rows.Count + 1
                ' IIf evaluates both branches; an empty combo writes the literal NULL into the
                ' statement.
                arrTransaction(0) &= "," & IIf(cbbQualifica.SelectedValue Is Nothing, "NULL", cbbQualifica.SelectedValue)
                ' CDec on text that is not a number raises, and the Catch below ends the save
                ' before anything is sent.
                arrTransaction(0) &= "," & Generic.Virgola(CDec(txtCompenso.Text).ToString())
                arrTransaction(0) &= "," & Generic.Virgola(CDec(txtImponibile.Text).ToString())
                ' nMesi is the count of months in the worked list, not a field the user types.
                arrTransaction(0) &= "," & lstPeriodiLavorati.Items.Count
                arrTransaction(0) &= "," & cbbAnnoPagamento.SelectedItem
                arrTransaction(0) &= "," & CInt(cbbMesePagamento.SelectedItem)
                ' flAssicurato is stored as -1 for checked and 0 for unchecked; CaricaCompenso
                ' reads it back as a Boolean.
                arrTransaction(0) &= "," & IIf(chkAssicurato.Checked = True, -1, 0)
                arrTransaction(0) &= "," & IIf(cbbRegimiPrevidenziali.SelectedValue Is Nothing, "NULL", cbbRegimiPrevidenziali.SelectedValue)
                arrTransaction(0) &= "," & CInt(txtNmesi_Inf.Text)
                ' Modificato = -1 puts the record in Calcola_Compensi's "Modificato = -1"
                ' selection.
                arrTransaction(0) &= ", -1)"

                'INSERISCO TUTTI I MESI LAVORATI NELLA TABELLA WMESIC IN COLLEGAMENTO 1-1 CON IL COMPENSO APPENA INSERITO (quindi non trascuriamo il rifIDPeriodo)
                For i = 0 To lstPeriodiLavorati.Items.Count - 1
                    ReDim Preserve arrTransaction(i + 1)
                    arrTransaction(i + 1) = "INSERT INTO WMESIC (ID_Compenso, Mese_Cop, Anno_Cop)"
                    ' INSERT ... SELECT reads the new ID_Compenso from WCOMP. It only finds it
                    ' because the WCOMP insert at index 0 runs before these statements in array
                    ' order.
                    arrTransaction(i + 1) &= " Select MAX(id_Compenso) "
                    arrTransaction(i + 1) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiLavorati.Items(i).ToString(), 2))
                    arrTransaction(i + 1) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiLavorati.Items(i).ToString(), 4))
                    arrTransaction(i + 1) &= " from WCOMP "
                    arrTransaction(i + 1) &= " WHERE ID_Dipendente=" & objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                    arrTransaction(i + 1) &= " AND ID_Periodo=" & rifIDPeriodo
                    arrTransaction(i + 1) &= " AND RIGA=" & objCompensi.Rows.Count + 1
                Next

                ' Injury inserts start right after the worked months. For example, 3 worked months
                ' fill indices 0..3, so Length is 4 and the first injury insert goes to index 4.
                iNumInf = arrTransaction.Length
                For i = 0 To lstPeriodiInfortuni.Items.Count - 1
                    ReDim Preserve arrTransaction(iNumInf + i)
                    arrTransaction(iNumInf + i) = "INSERT INTO WMESII (ID_Compenso, Mese_inf, Anno_inf)"
                    arrTransaction(iNumInf + i) &= " Select MAX(id_Compenso) "
                    arrTransaction(iNumInf + i) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiInfortuni.Items(i).ToString(), 2))
                    arrTransaction(iNumInf + i) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiInfortuni.Items(i).ToString(), 4))
                    arrTransaction(iNumInf + i) &= " from WCOMP "
                    arrTransaction(iNumInf + i) &= " WHERE ID_Dipendente=" & objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                    arrTransaction(iNumInf + i) &= " AND ID_Periodo=" & rifIDPeriodo
                    arrTransaction(iNumInf + i) &= " AND RIGA=" & objCompensi.Rows.Count + 1
                Next

                'Inserisco tutti i periodi lavorati in WMESIC con una transaction di insert

                ManageDB.Query_Execute_Trans(arrTransaction, rifCodAzienda)


                ''    IMPORTANTE!!!!!
                ''    Dopo questa insert, eseguo la rilettura dell'ID assegnato al Compenso, poi
                ''    chiamo la procedura di calcolo senza passare nulla (ricalcolo tutto) e poi visualizzo.

                'Eseguo select sul compenso appena creato
                objTmpTable = New DataTable
                Dim strSQL As String

                ' objCompensi does not hold the new row, so its ID is read back by the same key.
                ' Rows.Count is still the old count, matching the Riga just written.
                strSQL = "SELECT ID_Compenso FROM WCOMP "
                strSQL &= " WHERE ID_Dipendente=" & objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                strSQL &= " AND ID_Periodo=" & rifIDPeriodo
                strSQL &= " AND RIGA=" & objCompensi.Rows.Count + 1
                ManageDB.Query_Select(strSQL, rifCodAzienda, objTmpTable)

                ' Nothing makes Calcola_Compensi open and close its own connection. ShowForm still
                ' runs when it returns False, after its error message.
                If Calcola_Compensi(Nothing) = True Then
                    MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                ' Reopens on the new record. This reloads objCompensi, so the new row and its Riga
                ' become part of the navigation.
                ShowForm(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), objTmpTable.Rows(0).Item("ID_Compenso"))

            Else
                ' Existing record: ID_Compenso is known, so the months are replaced wholesale,
                ' deleted and reinserted, rather than compared.
                Dim arrTransaction() As String
                Dim i, iNumCop As Integer


                ReDim Preserve arrTransaction(0)
                arrTransaction(0) = "UPDATE WCOMP SET "
                arrTransaction(0) &= " Cod_Qualifica=" & IIf(cbbQualifica.SelectedValue Is Nothing, "NULL", cbbQualifica.SelectedValue)
                arrTransaction(0) &= " ,Compenso=" & Generic.Virgola(CDec(txtCompenso.Text).ToString())
                arrTransaction(0) &= " ,Imponibile=" & Generic.Virgola(CDec(txtImponibile.Text).ToString())
                arrTransaction(0) &= " ,nMesi=" & lstPeriodiLavorati.Items.Count
                arrTransaction(0) &= " ,Anno_Comp=" & cbbAnnoPagamento.SelectedItem
                arrTransaction(0) &= " ,Mese_Comp=" & CInt(cbbMesePagamento.SelectedItem)
                arrTransaction(0) &= " ,flAssicurato=" & IIf(chkAssicurato.Checked = True, -1, 0)
                arrTransaction(0) &= " ,Cod_Arp=" & IIf(cbbRegimiPrevidenziali.SelectedValue Is Nothing, "NULL", cbbRegimiPrevidenziali.SelectedValue)
                arrTransaction(0) &= " ,m_Infortuni=" & CInt(txtNmesi_Inf.Text)
                arrTransaction(0) &= " ,Modificato=-1"
                ' Riga, collaborator and period are not touched by an update; only the editable
                ' fields change.
                arrTransaction(0) &= " WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")

                'aggiorno gestione mesi lavorati
                ReDim Preserve arrTransaction(1)
                ' Index 1 starts as Nothing after ReDim, and &= on Nothing yields just the DELETE
                ' text.
                arrTransaction(1) &= "DELETE * FROM WMESIC WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")
                For i = 0 To lstPeriodiLavorati.Items.Count - 1
                    ' Indices 0 and 1 hold the update and the delete, so worked month i goes to
                    ' index i + 2.
                    ReDim Preserve arrTransaction(i + 2)
                    arrTransaction(i + 2) = "INSERT INTO WMESIC (ID_Compenso, Mese_Cop, Anno_Cop) VALUES ("
                    arrTransaction(i + 2) &= objCompensi.Rows(iRiga).Item("ID_Compenso")
                    arrTransaction(i + 2) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiLavorati.Items(i).ToString(), 2))
                    arrTransaction(i + 2) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiLavorati.Items(i).ToString(), 4))
                    arrTransaction(i + 2) &= " )"

                Next i
                ' Points to the first free slot. For example, 2 worked months fill 0..3, so Length
                ' 4 puts the injury DELETE at 4 and its inserts at 5 onward.
                iNumCop = arrTransaction.Length

                'aggiorno gestione mesi infortunati
                ReDim Preserve arrTransaction(iNumCop)
                arrTransaction(iNumCop) &= "DELETE * FROM WMESII WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")
                For i = 0 To lstPeriodiInfortuni.Items.Count - 1
                    ' The DELETE holds iNumCop, so injury month i goes to iNumCop + 1 + i.
                    ReDim Preserve arrTransaction(iNumCop + 1 + i)
                    arrTransaction(iNumCop + 1 + i) = "INSERT INTO WMESII (ID_Compenso, Mese_Inf, Anno_Inf) VALUES ("
                    arrTransaction(iNumCop + 1 + i) &= objCompensi.Rows(iRiga).Item("ID_Compenso")
                    arrTransaction(iNumCop + 1 + i) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiInfortuni.Items(i).ToString(), 2))
                    arrTransaction(iNumCop + 1 + i) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiInfortuni.Items(i).ToString(), 4))
                    arrTransaction(iNumCop + 1 + i) &= " )"

                Next

                'Inserisco tutti i periodi lavorati in WMESIC con una transaction di insert
                ManageDB.Query_Execute_Trans(arrTransaction, rifCodAzienda)


                ' The update set Modificato = -1, so this rewrites the record's WCONTR rows from
                ' the new amounts.
                If Calcola_Compensi(Nothing) = True Then
                    MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ' Reopens on the same ID_Compenso, so the controls show what was stored, not what
                ' was typed.
                ShowForm(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), objCompensi.Rows(iRiga).Item("ID_Compenso"))
            End If
        Catch ex As Exception
            ' Err is filled from the caught exception; the error is recorded and the user gets a
            ' generic message.
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdSalva_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Closes this form and returns to frmQuadriRedazionali, reloading its collaborators and
    ''' selecting this one's node. objCompensi is a plain field, so it can still be read after Close
    ''' and Dispose.
    ''' </summary>
    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click

        Me.Close()
        Me.Dispose()
        Try
            frmQuadriRedazionali.LoadParasubordinati()
            ' The collaborator ID comes from the shown record; ShowForm must have run for
            ' objCompensi to exist.
            frmQuadriRedazionali.SelezionaNodoTreeView("", objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"))
            frmQuadriRedazionali.Show()

        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdUscita_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' The pension scheme combo is usable only for an insured record.
    ''' </summary>
    Private Sub chkAssicurato_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAssicurato.CheckedChanged
        ' Skipped during loading; CaricaCompenso sets Enabled from the loaded value instead.
        If flFineLoad = True Then
            If chkAssicurato.Checked = True Then
                cbbRegimiPrevidenziali.Enabled = True
            Else
                cbbRegimiPrevidenziali.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves to the previous record unless Riga 1 is shown. With Riga numbered 1..n, Riga = 1 is
    ''' the same test as iRiga = 0.
    ''' </summary>
    Private Sub cmdCompPrec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCompPrec.Click
        Try
            If objCompensi.Rows(iRiga).Item("Riga") = 1 Then
                cmdCompSucc.Enabled = True
                cmdCompPrec.Enabled = False
                Exit Sub
            Else
                iRiga -= 1
            End If
            ' Moving discards a pending new record without saving it.
            bNewCompenso = False
            cmdCompSucc.Enabled = True
            cmdCompPrec.Enabled = True
            CaricaCompenso()
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdCompPrec_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "Metodi"

    ''' <summary>
    ''' Opens the pay records of a collaborator in the open period: fills the combos, loads his WCOMP
    ''' rows in Riga order into objCompensi (row index = Riga - 1, as cmdCompPrec and the save's
    ''' "Rows.Count + 1" expect), positions on idCompenso (the first row for 0) and shows it.
    ''' </summary>
    Public Sub ShowForm(ByVal idDipendente As Long, ByVal idCompenso As Long)
        ' Shown as a child of frmMDI before the data loads. flFineLoad stays False until
        ' CaricaCompenso finishes.
        MdiParent = frmMDI
        Show()
        flFineLoad = False
        Try
            Dim strSQL As String
            Dim i As Integer

            ' Must run before CaricaCompenso, which selects codes and years in these combos.
            CaricaCombo()

            ' DIPENDENTI and WCOMP share id_Dipendente, so it comes back as "DIPENDENTI.id_Dipendente",
            ' the name the save reads.
            strSQL = "SELECT DIPENDENTI.*, WCOMP.* FROM DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente "
            strSQL &= " WHERE WCOMP.ID_Periodo=? AND DIPENDENTI.id_Dipendente=?"
            strSQL &= " ORDER BY WCOMP.Riga"
            objCompensi = New DataTable
            ' The ? placeholders are filled in order: rifIDPeriodo, then idDipendente.
            Query_Select(strSQL, rifCodAzienda, objCompensi, rifIDPeriodo, idDipendente)

            ' iRiga stays 0 when idCompenso matches no row, which is how SpostaDipendente's 0
            ' opens the first record.
            iRiga = 0
            For i = 0 To objCompensi.Rows.Count - 1
                If objCompensi.Rows(i).Item("ID_Compenso") = idCompenso Then iRiga = i
            Next
            bNewCompenso = False

            ' Contracts load before the record; both read only idDipendente and objCompensi, so
            ' their order does not change the result.
            CaricaEventi(idDipendente)
            CaricaCompenso()
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "ShowForm", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Qualifications (TabWQUAL), other pension schemes (TabWARP), contract end causes
    ''' (TAB_EVENTIGS) and the years okPeriodo admits: the declaration year and the five before it.
    ''' </summary>
    Private Sub CaricaCombo()
        ' Each combo gets its own DataTable, and SelezionaCodice later reads it back through
        ' DataSource.
        Dim tTabella As New DataTable
        Dim iAnno As Integer

        Query_Select("SELECT Cod_Qualifica, Des_Qualifica FROM TabWQUAL ORDER BY Cod_Qualifica", rifCodAzienda, tTabella)
        ' DisplayMember and ValueMember are set before DataSource, so the first binding already
        ' uses them.
        cbbQualifica.DisplayMember = "Des_Qualifica"
        cbbQualifica.ValueMember = "Cod_Qualifica"
        cbbQualifica.DataSource = tTabella

        tTabella = New DataTable
        Query_Select("SELECT Cod_ARP, Descrizione FROM TabWARP ORDER BY Cod_ARP", rifCodAzienda, tTabella)
        cbbRegimiPrevidenziali.DisplayMember = "Descrizione"
        cbbRegimiPrevidenziali.ValueMember = "Cod_ARP"
        cbbRegimiPrevidenziali.DataSource = tTabella

        tTabella = New DataTable
        Query_Select("SELECT Cod_evento, Des_evento FROM TAB_EVENTIGS ORDER BY Cod_evento", rifCodAzienda, tTabella)
        cbbCausaFine.DisplayMember = "Des_evento"
        cbbCausaFine.ValueMember = "Cod_evento"
        cbbCausaFine.DataSource = tTabella

        ' The lists are cleared first because ShowForm, and so this method, runs again for every
        ' collaborator move, save and delete.
        cbbAnnoPagamento.Items.Clear()
        cbbAnno.Items.Clear()
        cbbAnno_inf.Items.Clear()
        ' rifUltimoAnno - 5 to rifUltimoAnno inclusive gives six year strings in each of the three
        ' combos.
        For iAnno = CInt(rifUltimoAnno) - 5 To CInt(rifUltimoAnno)
            cbbAnnoPagamento.Items.Add(CStr(iAnno))
            cbbAnno.Items.Add(CStr(iAnno))
            cbbAnno_inf.Items.Add(CStr(iAnno))
        Next
        ' The month pickers start on the declaration year.
        cbbAnno.SelectedItem = rifUltimoAnno
        cbbAnno_inf.SelectedItem = rifUltimoAnno
    End Sub

    ''' <summary>
    ''' Shows row iRiga of objCompensi. The months worked and the injury months are listed as
    ''' "MM/yyyy", the text the save reads back (month in the first two characters, year in the last
    ''' four).
    ''' </summary>
    Private Sub CaricaCompenso()
        ' Turned off so that setting chkAssicurato below does not reach its CheckedChanged logic.
        flFineLoad = False
        With objCompensi.Rows(iRiga)
            lblNomeGiornalista.Text = getNominativo(.Item("Dipendenti.ID_Dipendente"))
            ' For example, iRiga 1 of 3 rows reads "n. 2 di 3".
            lblRiga.Text = "Riga di retribuzione n. " & .Item("Riga") & " di " & objCompensi.Rows.Count

            ' The month is matched as its unpadded text, for example 3 as "3", the same form
            ' cmdNuova uses.
            cbbMesePagamento.SelectedItem = CStr(.Item("Mese_Comp"))
            ' A year outside the six listed is added at the top so an older record still shows its
            ' year. It stays in the list until CaricaCombo clears it.
            If Not cbbAnnoPagamento.Items.Contains(CStr(.Item("Anno_Comp"))) Then cbbAnnoPagamento.Items.Insert(0, CStr(.Item("Anno_Comp")))
            cbbAnnoPagamento.SelectedItem = CStr(.Item("Anno_Comp"))
            ' A null amount shows as 0.00, so a save writes 0 instead of NULL.
            txtCompenso.Text = Format(IIf(.IsNull("Compenso"), 0, .Item("Compenso")), "0.00")
            txtImponibile.Text = Format(IIf(.IsNull("Imponibile"), 0, .Item("Imponibile")), "0.00")

            SelezionaCodice(cbbQualifica, .Item("Cod_Qualifica"))
            ' Stored -1 converts to True and 0 to False.
            chkAssicurato.Checked = .Item("flAssicurato")
            SelezionaCodice(cbbRegimiPrevidenziali, .Item("Cod_ARP"))
            cbbRegimiPrevidenziali.Enabled = chkAssicurato.Checked

            ' The same ID fills both lists, each in calendar order from the query's ORDER BY.
            CaricaPeriodi(lstPeriodiLavorati, "SELECT Mese_Cop, Anno_Cop FROM WMESIC WHERE ID_Compenso=? ORDER BY Anno_Cop, Mese_Cop", .Item("ID_Compenso"))
            CaricaPeriodi(lstPeriodiInfortuni, "SELECT Mese_Inf, Anno_Inf FROM WMESII WHERE ID_Compenso=? ORDER BY Anno_Inf, Mese_Inf", .Item("ID_Compenso"))
            ' The count comes from m_Infortuni, not from the list. It follows the list again only
            ' after cmdIn_inf or cmdOut_inf.
            txtNmesi_Inf.Text = IIf(.IsNull("m_Infortuni"), 0, .Item("m_Infortuni"))
        End With
        ' Runs after the month, year and injury count are set, since it reads those three
        ' controls.
        MostraValoreInfortuni()

        ' For example, with 3 rows and iRiga 2, Prec is on and Succ is off; with a single row both
        ' are off.
        cmdCompPrec.Enabled = iRiga > 0
        cmdCompSucc.Enabled = iRiga < objCompensi.Rows.Count - 1
        ' Re-enabled because cmdNuova disables it for a record not yet stored.
        cmdElimina.Enabled = True
        flFineLoad = True
    End Sub

    ''' <summary>
    ''' Selects the combo row whose code equals vCodice compared as VB values (SelectedValue would
    ''' need the very same numeric type); none for a null or an unknown code.
    ''' </summary>
    Private Sub SelezionaCodice(ByVal cbbCodici As ComboBox, ByVal vCodice As Object)
        ' CaricaCombo binds each combo to a DataTable, so the cast holds for all three combos
        ' passed here.
        Dim tCodici As DataTable = cbbCodici.DataSource
        ' A bound combo moved off a row goes to row 0 on the first -1: the second one clears it.
        cbbCodici.SelectedIndex = -1
        cbbCodici.SelectedIndex = -1
        If vCodice Is DBNull.Value Then Exit Sub
        For i As Integer = 0 To tCodici.Rows.Count - 1
            ' Compares every row without stopping, so with duplicate codes the last match stays
            ' selected.
            If tCodici.Rows(i).Item(cbbCodici.ValueMember) = vCodice Then cbbCodici.SelectedIndex = i
        Next
    End Sub

    ''' <summary>
    ''' Fills a list from a two-column query: month in column 0, year in column 1.
    ''' </summary>
    Private Sub CaricaPeriodi(ByVal lstPeriodi As ListBox, ByVal strSQL As String, ByVal ParamArray valori() As Object)
        Dim tMesi As New DataTable
        Query_Select(strSQL, rifCodAzienda, tMesi, valori)
        lstPeriodi.Items.Clear()
        For Each rMese As DataRow In tMesi.Rows
            ' Pads the month to two digits: 3 gives Right("003", 2) = "03", so the item reads
            ' "03/" plus the year, the layout the save parses.
            lstPeriodi.Items.Add(Microsoft.VisualBasic.Right("00" & rMese.Item(0), 2) & "/" & rMese.Item(1))
        Next
    End Sub

    ''' <summary>
    ''' The injury contribution the shown record will carry: number of injury months times the
    ''' INFOR amount of the payment month (the rule of Calcola_Compensi).
    ''' </summary>
    Private Sub MostraValoreInfortuni()
        ' And evaluates all three tests, but none can fail; CInt is used only inside the branch.
        ' Example: 3 months at 10 a month shows 30.00, formatted with the current culture's
        ' separators.
        If IsNumeric(txtNmesi_Inf.Text) And cbbAnnoPagamento.Text <> "" And cbbMesePagamento.Text <> "" Then
            lblTotaleInfortuni.Text = Format(CInt(txtNmesi_Inf.Text) * getAliquota("INFOR", CInt(cbbAnnoPagamento.Text), CInt(cbbMesePagamento.Text), Nothing), "N")
        Else
            lblTotaleInfortuni.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Checks before a save: the payment month is chosen and okPeriodo admits it (within the five
    ''' years before the declaration and not after it).
    ''' </summary>
    Private Function Controlli() As Boolean
        Try
            ' Both combos must have text before okPeriodo can check the pair.
            If cbbMesePagamento.Text = "" Or cbbAnnoPagamento.Text = "" Then
                MessageBox.Show("Selezionare il periodo di pagamento.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cbbMesePagamento.Focus()
                Return False
            End If
            ' okPeriodo gives its own message.
            If Not okPeriodo(cbbMesePagamento.Text, cbbAnnoPagamento.Text) Then
                cbbMesePagamento.Focus()
                Return False
            End If
            Return True
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "Controlli", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the WCONTR rows of every WCOMP row marked Modificato, then clears the mark. Uses the
    ''' caller's open connection (Ricalcolo Contributi) or, with Nothing (the save), one of its own.
    '''
    ''' Rules of the Gestione Separata contribution, one record at a time, all rates of the payment
    ''' month (Anno_Comp/Mese_Comp): the TabWVALI row of the code with the latest Anno_Dec/Mese_Dec
    ''' not after it.
    ''' - Base: Imponibile, cut to the yearly ceiling TabWMax.vMax of Anno_Comp less the Imponibile
    '''   of the collaborator's records paid earlier in that year (earlier Mese_Comp, then earlier
    '''   period, then lower Riga). No TabWMax row for the year: no ceiling.
    ''' - Rate codes: TabWAssAli maps the insurance position to its codes, Cod_Ass 'S' (flAssicurato:
    '''   insured or pensioner with another scheme, ALASS) and 'N' (not insured: ALNAS and ALAGG,
    '''   the additional rate of the temporary benefits). Written when Imponibile > 0.
    ''' - Each code: total = base * V_Aliq / 100 rounded to the cent; the collaborator's third
    '''   CntDIP = total / 3 rounded to the cent, the committente's two thirds CntAZI = total - CntDIP.
    ''' - INFOR (injury insurance, committente only): CntAZI = m_Infortuni * V_Aliq (euro a month)
    '''   rounded to the cent, CntDIP = 0. Written when m_Infortuni > 0.
    ''' Example: Imponibile 1000, ALNAS 24 and ALAGG 0,72, 2 injury months at INFOR 7,50: ALNAS 240,00
    ''' = 80,00 + 160,00; ALAGG 7,20 = 2,40 + 4,80; INFOR 0 + 15,00.
    ''' </summary>
    Public Function Calcola_Compensi(ByVal objConn As System.Data.OleDb.OleDbConnection) As Boolean
        ' Only a connection this call opened is closed in Finally; a caller's connection is left
        ' open.
        Dim blnCloseConnection As Boolean = False
        Try
            If objConn Is Nothing Then
                objConn = OpenDBConnection(rifCodAzienda)
                blnCloseConnection = True
            End If

            Dim tCompensi As New DataTable
            ' Takes every marked record of the company database, not only this collaborator's, so
            ' marks left by other saves are processed here too.
            Connection_Select("SELECT * FROM WCOMP WHERE Modificato = -1", objConn, tCompensi)

            For Each rComp As DataRow In tCompensi.Rows
                Dim arrTransaction() As String
                Dim arrValori()() As Object
                Dim iAnno As Integer = rComp.Item("Anno_Comp")
                Dim iMese As Integer = rComp.Item("Mese_Comp")
                ' Null amounts count as 0, so such a record gets no rate rows, only the DELETE and
                ' the reset.
                Dim dImponibile As Decimal = IIf(rComp.IsNull("Imponibile"), 0, rComp.Item("Imponibile"))
                Dim iMesiInf As Integer = IIf(rComp.IsNull("m_Infortuni"), 0, rComp.Item("m_Infortuni"))
                ' With no TabWMax row for the year, the whole Imponibile is the base.
                Dim dBase As Decimal = dImponibile
                Dim dTotale, dDip As Decimal
                Dim tTabella As New DataTable

                Connection_Select("SELECT vMax FROM TabWMax WHERE Anno_rif=?", objConn, tTabella, iAnno)
                If tTabella.Rows.Count > 0 Then
                    Dim tPrec As New DataTable
                    Dim strSQL As String
                    ' Sums the collaborator's records paid earlier in Anno_Comp. The seven ? are
                    ' filled in order: id, year, month, month, period, period, Riga.
                    strSQL = "SELECT Sum(Imponibile) AS Totale FROM WCOMP WHERE id_Dipendente=?"
                    strSQL &= " AND Anno_Comp=? AND (Mese_Comp<? OR (Mese_Comp=?"
                    strSQL &= " AND (ID_Periodo<? OR (ID_Periodo=? AND Riga<?))))"
                    Connection_Select(strSQL, objConn, tPrec, rComp.Item("id_Dipendente"), iAnno, iMese, iMese, rComp.Item("ID_Periodo"), rComp.Item("ID_Periodo"), rComp.Item("Riga"))
                    ' Remaining room under the ceiling. For example, vMax 100000 with 95000
                    ' already paid leaves 5000, so an Imponibile of 8000 gets a base of 5000.
                    dBase = CDec(tTabella.Rows(0).Item("vMax")) - IIf(tPrec.Rows(0).IsNull("Totale"), 0, tPrec.Rows(0).Item("Totale"))
                    ' If earlier records already pass the ceiling, the difference is negative and
                    ' the base is clamped to 0. The Min keeps the base at most the Imponibile.
                    dBase = Math.Max(0D, Math.Min(dImponibile, dBase))
                End If

                ' Both arrays restart for each record. arrValori holds one parameter array per
                ' statement, at the same index.
                ReDim arrTransaction(0)
                ReDim arrValori(0)
                ' Old contributions are deleted first, so a recalculation replaces rows instead of
                ' adding to them.
                arrTransaction(0) = "DELETE * FROM WCONTR WHERE ID_Compenso=?"
                arrValori(0) = {rComp.Item("ID_Compenso")}
                If dImponibile > 0 Then
                    tTabella = New DataTable
                    Connection_Select("SELECT Cod_Aliq FROM TabWAssAli WHERE Cod_Ass=?", objConn, tTabella, IIf(CBool(rComp.Item("flAssicurato")), "S", "N"))
                    For Each rCod As DataRow In tTabella.Rows
                        ' AwayFromZero rounds a half cent up, for example 0.125 to 0.13, where
                        ' Math.Round's default would give 0.12.
                        dTotale = Math.Round(dBase * getAliquota(rCod.Item("Cod_Aliq"), iAnno, iMese, objConn) / 100, 2, MidpointRounding.AwayFromZero)
                        ' CntAZI is total minus the rounded third, so the two parts always add
                        ' back to the total. For example, 100.00 splits into 33.33 and 66.67.
                        dDip = Math.Round(dTotale / 3, 2, MidpointRounding.AwayFromZero)
                        ' ReDim Preserve to the old Length adds one slot, so the new statement
                        ' goes at Length - 1.
                        ReDim Preserve arrTransaction(arrTransaction.Length)
                        ReDim Preserve arrValori(arrValori.Length)
                        arrTransaction(arrTransaction.Length - 1) = "INSERT INTO WCONTR (ID_Compenso, Cod_Aliq, CntDIP, CntAZI) VALUES (?,?,?,?)"
                        arrValori(arrValori.Length - 1) = {rComp.Item("ID_Compenso"), rCod.Item("Cod_Aliq"), CDbl(dDip), CDbl(dTotale - dDip)}
                    Next
                End If
                If iMesiInf > 0 Then
                    ' INFOR is a monthly amount, not a percentage, so there is no division by 100
                    ' here.
                    dTotale = Math.Round(iMesiInf * getAliquota("INFOR", iAnno, iMese, objConn), 2, MidpointRounding.AwayFromZero)
                    ReDim Preserve arrTransaction(arrTransaction.Length)
                    ReDim Preserve arrValori(arrValori.Length)
                    arrTransaction(arrTransaction.Length - 1) = "INSERT INTO WCONTR (ID_Compenso, Cod_Aliq, CntDIP, CntAZI) VALUES (?,'INFOR',0,?)"
                    arrValori(arrValori.Length - 1) = {rComp.Item("ID_Compenso"), CDbl(dTotale)}
                End If
                ' The reset is in the same batch as the new WCONTR rows for this record.
                ReDim Preserve arrTransaction(arrTransaction.Length)
                ReDim Preserve arrValori(arrValori.Length)
                arrTransaction(arrTransaction.Length - 1) = "UPDATE WCOMP SET Modificato=0 WHERE ID_Compenso=?"
                arrValori(arrValori.Length - 1) = {rComp.Item("ID_Compenso")}

                ' If this call raises, the Catch ends the whole loop. Records already done keep
                ' Modificato = 0, and the rest stay marked for the next call.
                Connection_Execute_Trans(arrTransaction, objConn, arrValori)
            Next
            Return True
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "Calcola_Compensi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        Finally
            ' The State check skips Close when the connection is already closed.
            If blnCloseConnection AndAlso objConn.State <> ConnectionState.Closed Then objConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' V_Aliq of the TabWVALI row of the code in force in the given month (latest Anno_Dec/Mese_Dec
    ''' not after it); 0 when there is none. objConn Nothing: through Query_Select.
    ''' </summary>
    Private Function getAliquota(ByVal sCodAliq As String, ByVal iAnno As Integer, ByVal iMese As Integer, ByVal objConn As System.Data.OleDb.OleDbConnection) As Decimal
        Dim tAliquota As New DataTable
        Dim strSQL As String
        ' Year*100 + month turns a month into one comparable number. Month 12 of one year gives
        ' year*100 + 12, which is smaller than month 1 of the next year at (year + 1)*100 + 1, so
        ' calendar order is kept.
        strSQL = "SELECT V_Aliq FROM TabWVALI WHERE Cod_aliq=? AND (Anno_Dec*100+Mese_Dec)<=?"
        ' Newest first, so Rows(0) is the rate in force.
        strSQL &= " ORDER BY Anno_Dec DESC, Mese_Dec DESC"
        If objConn Is Nothing Then
            Query_Select(strSQL, rifCodAzienda, tAliquota, sCodAliq, iAnno * 100 + iMese)
        Else
            Connection_Select(strSQL, objConn, tAliquota, sCodAliq, iAnno * 100 + iMese)
        End If
        ' A missing rate gives 0, so the contribution rows are written with zero amounts instead
        ' of failing.
        If tAliquota.Rows.Count = 0 Then Return 0
        Return CDec(tAliquota.Rows(0).Item("V_Aliq"))
    End Function

#End Region

#Region "Pulsanti"

    ''' <summary>
    ''' The contracts list shows one EVENTI_GS row a line under the headings Label3-Label7.
    ''' </summary>
    Private Sub frmCompensi_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The five columns match the five texts CaricaEventi puts in each item: the type plus four
        ' subitems.
        lstEventi.View = View.Details
        lstEventi.HeaderStyle = ColumnHeaderStyle.None
        lstEventi.FullRowSelect = True
        lstEventi.MultiSelect = False
        lstEventi.HideSelection = False
        lstEventi.Columns.Add("Tipo impiego", 128)
        lstEventi.Columns.Add("Inizio contratto", 100)
        lstEventi.Columns.Add("Fine contratto", 100)
        lstEventi.Columns.Add("Fine anticipata", 100)
        lstEventi.Columns.Add("Causa fine", 165)
    End Sub

    Private Sub cmdCompSucc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCompSucc.Click
        Try
            ' Guard for the last row, in case the button is still enabled there.
            If iRiga >= objCompensi.Rows.Count - 1 Then
                cmdCompSucc.Enabled = False
                Exit Sub
            End If
            iRiga += 1
            bNewCompenso = False
            CaricaCompenso()
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdCompSucc_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A new pay record of the collaborator, paid in the declaration month. Qualification and
    ''' insurance stay as shown; amounts and months are cleared. The save inserts it as Riga
    ''' Rows.Count + 1.
    ''' </summary>
    Private Sub cmdNuova_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuova.Click
        ' Until saved, the record exists only in the controls; objCompensi and iRiga still point
        ' at the record shown before.
        bNewCompenso = True
        lblRiga.Text = "Nuova riga di retribuzione n. " & objCompensi.Rows.Count + 1
        ' CInt then CStr drops a leading zero, for example "03" to "3", to match the unpadded
        ' month items.
        cbbMesePagamento.SelectedItem = CStr(CInt(rifUltimoMese))
        cbbAnnoPagamento.SelectedItem = rifUltimoAnno
        txtCompenso.Text = Format(0, "0.00")
        txtImponibile.Text = Format(0, "0.00")
        lstPeriodiLavorati.Items.Clear()
        lstPeriodiInfortuni.Items.Clear()
        txtNmesi_Inf.Text = "0"
        MostraValoreInfortuni()
        ' Nothing is stored to delete yet; CaricaCompenso enables it again.
        cmdElimina.Enabled = False
        txtCompenso.Focus()
    End Sub

    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        Try
            ' Reloads the shown row from objCompensi, discarding edits and a pending new record
            ' without reading the database.
            bNewCompenso = False
            CaricaCompenso()
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdAnnulla_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the shown pay record with its WCONTR, WMESIC and WMESII rows, and moves the later
    ''' records one Riga up so that the numbering stays 1..n for the save's "Rows.Count + 1". Riga 1
    ''' of a collaborator alone is kept (deactivating the collaborator removes it).
    ''' </summary>
    Private Sub cmdElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdElimina.Click
        Try
            ' A collaborator with one record cannot lose it here.
            If objCompensi.Rows.Count = 1 Then
                MessageBox.Show("Non è possibile eliminare l'unico compenso del giornalista.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If MessageBox.Show("Si conferma l'eliminazione del compenso?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            ' Four fixed statements, indices 0..3. The child tables are deleted before WCOMP, all
            ' with the same ID parameter.
            Dim arrTransaction(3) As String
            Dim arrValori(3)() As Object
            Dim i As Integer
            Dim lIDCompenso As Long = objCompensi.Rows(iRiga).Item("ID_Compenso")

            arrTransaction(0) = "DELETE * FROM WCONTR WHERE ID_Compenso=?"
            arrTransaction(1) = "DELETE * FROM WMESIC WHERE ID_Compenso=?"
            arrTransaction(2) = "DELETE * FROM WMESII WHERE ID_Compenso=?"
            arrTransaction(3) = "DELETE * FROM WCOMP WHERE ID_Compenso=?"
            arrValori(0) = {lIDCompenso}
            arrValori(1) = {lIDCompenso}
            arrValori(2) = {lIDCompenso}
            arrValori(3) = {lIDCompenso}
            ' Each later row i, now Riga i + 1, becomes Riga i. For example, with 4 rows and iRiga
            ' 1 deleted, rows 2 and 3 become Riga 2 and 3.
            For i = iRiga + 1 To objCompensi.Rows.Count - 1
                ReDim Preserve arrTransaction(arrTransaction.Length)
                ReDim Preserve arrValori(arrValori.Length)
                arrTransaction(arrTransaction.Length - 1) = "UPDATE WCOMP SET Riga=? WHERE ID_Compenso=?"
                arrValori(arrValori.Length - 1) = {i, objCompensi.Rows(i).Item("ID_Compenso")}
            Next
            ManageDB.Query_Execute_Trans(arrTransaction, rifCodAzienda, arrValori)

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' objCompensi still holds the old rows. The form reopens on the record before the
            ' deleted one, or on the first one, with the old row 1 now Riga 1. The check at 585
            ' guarantees at least two rows, so row 1 exists.
            ShowForm(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), objCompensi.Rows(IIf(iRiga > 0, iRiga - 1, 1)).Item("ID_Compenso"))
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdElimina_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdDipPrec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDipPrec.Click
        ' A successful move means the other direction is possible again. A failed one means this
        ' end is reached.
        If SpostaDipendente(-1) Then cmdDipSucc.Enabled = True Else cmdDipPrec.Enabled = False
    End Sub

    Private Sub cmdDipSucc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDipSucc.Click
        If SpostaDipendente(1) Then cmdDipPrec.Enabled = True Else cmdDipSucc.Enabled = False
    End Sub

    ''' <summary>
    ''' Opens the previous (-1) or next (1) active collaborator of the period in surname and name
    ''' order, on his first pay record. False when there is none.
    ''' </summary>
    Private Function SpostaDipendente(ByVal iVerso As Integer) As Boolean
        Try
            Dim tDip As New DataTable
            Dim strSQL As String
            Dim i As Integer

            ' Only collaborators active in the period, per STORICO_DIP. id_Dipendente breaks ties
            ' between equal names, so the order is stable between calls.
            strSQL = "SELECT DIPENDENTI.id_Dipendente FROM DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente "
            strSQL &= " WHERE STORICO_DIP.ID_Periodo=? AND STORICO_DIP.Attivo = -1"
            strSQL &= " ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.id_Dipendente"
            Query_Select(strSQL, rifCodAzienda, tDip, rifIDPeriodo)
            For i = 0 To tDip.Rows.Count - 1
                ' Finds the shown collaborator's position. If he is not among the active ones, the
                ' loop ends and the result is False.
                If tDip.Rows(i).Item(0) = objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente") Then
                    If i + iVerso < 0 Or i + iVerso >= tDip.Rows.Count Then Return False
                    ' 0 matches no ID_Compenso, so ShowForm opens the new collaborator's first
                    ' record.
                    ShowForm(tDip.Rows(i + iVerso).Item(0), 0)
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "SpostaDipendente", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Sub cbbAnno_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbbAnno.SelectedIndexChanged
        ' Refills the months offered for the worked list.
        ElencoMesi(lstMesi, cbbAnno.Text)
    End Sub

    Private Sub cbbAnno_inf_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbbAnno_inf.SelectedIndexChanged
        ElencoMesi(lstMesi_inf, cbbAnno_inf.Text)
    End Sub

    ''' <summary>
    ''' The twelve months "MM/yyyy" of the chosen year to pick from.
    ''' </summary>
    Private Sub ElencoMesi(ByVal lstMesiAnno As ListBox, ByVal sAnno As String)
        Dim i As Integer
        lstMesiAnno.Items.Clear()
        ' A cleared year, for example after Items.Clear in CaricaCombo, leaves the list empty.
        If sAnno = "" Then Exit Sub
        For i = 1 To 12
            ' "0" & i then the last two characters: 9 gives "09" and 10 gives "10".
            lstMesiAnno.Items.Add(Microsoft.VisualBasic.Right("0" & i, 2) & "/" & sAnno)
        Next
    End Sub

    Private Sub cmdIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIn.Click, cmdAllIn.Click
        ' One handler serves both buttons; sender tells apart "all" from "selected".
        AggiungiMesi(lstMesi, lstPeriodiLavorati, lstOrdinamento, sender Is cmdAllIn)
    End Sub

    Private Sub cmdOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOut.Click, cmmdAllOut.Click
        TogliMesi(lstPeriodiLavorati, sender Is cmmdAllOut)
    End Sub

    Private Sub cmdIn_inf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIn_inf.Click, cmdAllIn_inf.Click
        AggiungiMesi(lstMesi_inf, lstPeriodiInfortuni, lstOrdinamento_Inf, sender Is cmdAllIn_inf)
        ' The injury count follows the list after each change, and the shown amount is recomputed
        ' from it.
        txtNmesi_Inf.Text = lstPeriodiInfortuni.Items.Count
        MostraValoreInfortuni()
    End Sub

    Private Sub cmdOut_inf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOut_inf.Click, cmmdAllOut_inf.Click
        TogliMesi(lstPeriodiInfortuni, sender Is cmmdAllOut_inf)
        txtNmesi_Inf.Text = lstPeriodiInfortuni.Items.Count
        MostraValoreInfortuni()
    End Sub

    ''' <summary>
    ''' Adds the chosen months (all with bTutti) not yet in lstPeriodi, and keeps lstPeriodi in
    ''' calendar order through the hidden sorted list lstOrd, whose items are "yyyyMM".
    ''' </summary>
    Private Sub AggiungiMesi(ByVal lstDa As ListBox, ByVal lstPeriodi As ListBox, ByVal lstOrd As ListBox, ByVal bTutti As Boolean)
        Dim sMese As String
        lstOrd.Items.Clear()
        For Each sMese In lstPeriodi.Items
            ' "MM/yyyy" becomes "yyyyMM", so text order in lstOrd is calendar order. For example,
            ' month 12 of one year sorts before month 1 of the next.
            lstOrd.Items.Add(Microsoft.VisualBasic.Right(sMese, 4) & Microsoft.VisualBasic.Left(sMese, 2))
        Next
        ' IIf returns Object, so the For Each is late-bound over either collection.
        For Each sMese In IIf(bTutti, lstDa.Items, lstDa.SelectedItems)
            ' Months already in the list are skipped, so each month appears once.
            If Not lstOrd.Items.Contains(Microsoft.VisualBasic.Right(sMese, 4) & Microsoft.VisualBasic.Left(sMese, 2)) Then
                lstOrd.Items.Add(Microsoft.VisualBasic.Right(sMese, 4) & Microsoft.VisualBasic.Left(sMese, 2))
            End If
        Next
        ' Rebuilt from lstOrd, so the added months merge into calendar order instead of going at
        ' the end.
        lstPeriodi.Items.Clear()
        For Each sMese In lstOrd.Items
            ' Back to "MM/yyyy", the form CaricaPeriodi produces and the save parses.
            lstPeriodi.Items.Add(Microsoft.VisualBasic.Right(sMese, 2) & "/" & Microsoft.VisualBasic.Left(sMese, 4))
        Next
    End Sub

    Private Sub TogliMesi(ByVal lstPeriodi As ListBox, ByVal bTutti As Boolean)
        If bTutti Then
            lstPeriodi.Items.Clear()
        Else
            ' Removes from the highest selected index down, so the lower indices still to be
            ' removed keep their positions.
            For i As Integer = lstPeriodi.SelectedIndices.Count - 1 To 0 Step -1
                lstPeriodi.Items.RemoveAt(lstPeriodi.SelectedIndices(i))
            Next
        End If
    End Sub

#End Region

#Region "Contratti di collaborazione"

    ''' <summary>
    ''' The collaborator's contracts (EVENTI_GS, all periods, as the checks and the prints read
    ''' them) in start date order; each list item carries its row in Tag.
    ''' </summary>
    Private Sub CaricaEventi(ByVal idDipendente As Long)
        Dim tEventi As New DataTable
        Dim strSQL As String

        ' LEFT JOIN keeps contracts with no matching cause, for example Cod_evento '', with an
        ' empty description.
        strSQL = "SELECT EVENTI_GS.*, TAB_EVENTIGS.Des_evento FROM EVENTI_GS LEFT JOIN TAB_EVENTIGS ON EVENTI_GS.Cod_evento = TAB_EVENTIGS.Cod_evento "
        strSQL &= " WHERE EVENTI_GS.Id_Dipendente=?"
        ' The dates are stored as text, so they are sorted as dates to get start order.
        strSQL &= " ORDER BY cDate(EVENTI_GS.Data_inizio_c)"
        Query_Select(strSQL, rifCodAzienda, tEventi, idDipendente)

        lstEventi.Items.Clear()
        For Each rEvento As DataRow In tEventi.Rows
            ' "D" is fixed-term; any other value shows as open-ended.
            Dim itmEvento As New ListViewItem(CStr(IIf(rEvento.Item("TipoImpiego") = "D", "Tempo determinato", "Tempo indeterminato")))
            ' & "" turns a null date into an empty cell instead of failing.
            itmEvento.SubItems.Add(rEvento.Item("Data_inizio_c") & "")
            itmEvento.SubItems.Add(rEvento.Item("Data_fine_c") & "")
            itmEvento.SubItems.Add(rEvento.Item("Data_fine_a") & "")
            itmEvento.SubItems.Add(rEvento.Item("Des_evento") & "")
            ' The DataRow in Tag is what MostraEvento, the save and the delete read back.
            itmEvento.Tag = rEvento
            lstEventi.Items.Add(itmEvento)
        Next
        ' After Items.Clear nothing is selected, so the fields are cleared for a new contract.
        MostraEvento()
    End Sub

    ''' <summary>
    ''' Puts the selected contract in the fields, or clears them for a new one.
    ''' </summary>
    Private Sub MostraEvento()
        If lstEventi.SelectedItems.Count = 0 Then
            ' Cleared state, which the save treats as a new contract because nothing is selected.
            cbbTipoImpiego.SelectedIndex = -1
            dtpInizioEvento.Value = Today
            dtpFineEvento.Value = Today
            ' An unchecked picker means no end date; the save writes '' for it.
            dtpFineEvento.Checked = False
            dtpFineAnticipata.Value = Today
            dtpFineAnticipata.Checked = False
            SelezionaCodice(cbbCausaFine, DBNull.Value)
        Else
            Dim rEvento As DataRow = lstEventi.SelectedItems(0).Tag
            ' Index 0 is "D" and 1 is "I", the same mapping cmdSalvaEvento uses.
            cbbTipoImpiego.SelectedIndex = IIf(rEvento.Item("TipoImpiego") = "D", 0, 1)
            dtpInizioEvento.Value = CDate(rEvento.Item("Data_inizio_c"))
            ' An empty text or null date leaves the picker unchecked, and its Value is not set.
            dtpFineEvento.Checked = (rEvento.Item("Data_fine_c") & "") <> ""
            If dtpFineEvento.Checked Then dtpFineEvento.Value = CDate(rEvento.Item("Data_fine_c"))
            dtpFineAnticipata.Checked = (rEvento.Item("Data_fine_a") & "") <> ""
            If dtpFineAnticipata.Checked Then dtpFineAnticipata.Value = CDate(rEvento.Item("Data_fine_a"))
            SelezionaCodice(cbbCausaFine, rEvento.Item("Cod_evento"))
        End If
    End Sub

    Private Sub lstEventi_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstEventi.SelectedIndexChanged
        ' Also fires when the selection is cleared, which resets the fields.
        MostraEvento()
    End Sub

    Private Sub cmdNuovoEvento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuovoEvento.Click
        ' Clearing fires SelectedIndexChanged only if something was selected; the explicit
        ' MostraEvento covers the case where nothing was.
        lstEventi.SelectedItems.Clear()
        MostraEvento()
        cbbTipoImpiego.Focus()
    End Sub

    Private Sub cmdAnnullaEvento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnullaEvento.Click
        ' The Tag row changes only after a save reloads the list, so this brings back the stored
        ' values.
        MostraEvento()
    End Sub

    ''' <summary>
    ''' Saves the fields as a new contract of the collaborator in the open period (nothing selected)
    ''' or over the selected one. Dates are "dd/MM/yyyy" texts, an end not given is ''.
    ''' </summary>
    Private Sub cmdSalvaEvento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalvaEvento.Click
        Try
            If cbbTipoImpiego.SelectedIndex < 0 Then
                MessageBox.Show("Selezionare il tipo di impiego.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cbbTipoImpiego.Focus()
                Exit Sub
            End If

            Dim strSQL As String
            Dim valori() As Object
            ' Index 0 maps to "D", otherwise "I", mirroring MostraEvento.
            Dim sTipo As String = IIf(cbbTipoImpiego.SelectedIndex = 0, "D", "I")
            ' Dates are stored as text in this day/month/year layout, the one CaricaEventi sorts
            ' with cDate.
            Dim sInizio As String = Format(dtpInizioEvento.Value, "dd/MM/yyyy")
            Dim sFine As String = IIf(dtpFineEvento.Checked, Format(dtpFineEvento.Value, "dd/MM/yyyy"), "")
            Dim sFineA As String = IIf(dtpFineAnticipata.Checked, Format(dtpFineAnticipata.Value, "dd/MM/yyyy"), "")
            ' No cause is '' (a NULL would drop the contract from ControlliPreStampe's "Cod_evento <> 'A01'").
            Dim sCausa As String = IIf(cbbCausaFine.SelectedValue Is Nothing, "", cbbCausaFine.SelectedValue & "")

            If lstEventi.SelectedItems.Count = 0 Then
                strSQL = "INSERT INTO EVENTI_GS (Id_Periodo, Id_Dipendente, Data_inizio_c, Data_fine_c, Data_fine_a, Cod_evento, TipoImpiego) VALUES (?,?,?,?,?,?,?)"
                ' A new contract is tied to rifIDPeriodo, although CaricaEventi lists the
                ' collaborator's contracts from every period.
                valori = {rifIDPeriodo, objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), sInizio, sFine, sFineA, sCausa, sTipo}
            Else
                strSQL = "UPDATE EVENTI_GS SET Data_inizio_c=?, Data_fine_c=?, Data_fine_a=?"
                strSQL &= ", Cod_evento=?, TipoImpiego=?"
                strSQL &= " WHERE Id_Evento=?"
                ' An update keeps the contract's period and collaborator and changes only the
                ' fields in the SET list.
                valori = {sInizio, sFine, sFineA, sCausa, sTipo, CType(lstEventi.SelectedItems(0).Tag, DataRow).Item("Id_Evento")}
            End If
            Query_Execute(strSQL, rifCodAzienda, True, valori)

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloading clears the selection, so the fields go back to the empty state.
            CaricaEventi(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"))
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdSalvaEvento_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdEliminaEvento_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEliminaEvento.Click
        Try
            If lstEventi.SelectedItems.Count = 0 Then
                MessageBox.Show("Selezionare il contratto da eliminare.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            If MessageBox.Show("Si conferma l'eliminazione del contratto?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
            ' Deletes only the selected contract, by its Id_Evento from the Tag row.
            Query_Execute("DELETE * FROM EVENTI_GS WHERE Id_Evento=?", rifCodAzienda, True, {CType(lstEventi.SelectedItems(0).Tag, DataRow).Item("Id_Evento")})

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Reloads the list so the deleted contract disappears and the fields are cleared.
            CaricaEventi(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"))
        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdEliminaEvento_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
