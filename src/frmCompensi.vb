Partial Public Class frmCompensi
    Inherits System.Windows.Forms.Form

#Region "Variabili Locali"
    Dim objCompensi As DataTable
    Dim iRiga As Integer
    Dim bNewCompenso As Boolean
    Dim flFineLoad As Boolean
#End Region

#Region " Codice generato da Progettazione Windows Form "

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
    ''' Saves the shown payment. A new record is inserted and an existing one is updated. In both
    ''' cases the record and its months go to the database as one transaction, then totals are
    ''' recalculated and the form is reloaded.
    ''' </summary>
    Private Sub cmdSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Eseguo le verifiche superficiali dei controlli
        If Controlli() = False Then Exit Sub

        Try


            ' bNewCompenso decides between insert and update, so it must be reset whenever an
            ' existing record is loaded.
            If bNewCompenso = True Then
                Dim arrTransaction() As String
                Dim i, iNumInf As Integer
                Dim objTmpTable As DataTable


                '' INSERISCO NUOVO COMPENSO E, CONTESTUALMENTE, TUTTI I PERIODI LAVORATI

                ReDim Preserve arrTransaction(0)
                arrTransaction(0) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Cod_Qualifica, Compenso,  "
                arrTransaction(0) &= " Imponibile, nMesi, Anno_Comp, Mese_Comp, flAssicurato, Cod_Arp, m_Infortuni, Modificato ) "
                arrTransaction(0) &= " VALUES ("
                arrTransaction(0) &= objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                arrTransaction(0) &= "," & rifIDPeriodo
                ' The new row number is one past the number of loaded payments, so with 3 loaded
                ' the new one gets Riga 4. The same expression is used later to find this row
                ' again, so all of them must stay equal.
                arrTransaction(0) &= "," & objCompensi.Rows.Count + 1
                ' With nothing selected, the SQL literal NULL is written instead of a code.
                arrTransaction(0) &= "," & IIf(cbbQualifica.SelectedValue Is Nothing, "NULL", cbbQualifica.SelectedValue)
                arrTransaction(0) &= "," & Generic.Virgola(CDec(txtCompenso.Text).ToString())
                arrTransaction(0) &= "," & Generic.Virgola(CDec(txtImponibile.Text).ToString())
                ' nMesi is the count of list items, so it always matches the number of WMESIC rows
                ' written below.
                arrTransaction(0) &= "," & lstPeriodiLavorati.Items.Count
                arrTransaction(0) &= "," & cbbAnnoPagamento.SelectedItem
                arrTransaction(0) &= "," & CInt(cbbMesePagamento.SelectedItem)
                ' Checked is stored as -1 and unchecked as 0, the numeric values of True and False
                ' in Visual Basic.
                arrTransaction(0) &= "," & IIf(chkAssicurato.Checked = True, -1, 0)
                arrTransaction(0) &= "," & IIf(cbbRegimiPrevidenziali.SelectedValue Is Nothing, "NULL", cbbRegimiPrevidenziali.SelectedValue)
                arrTransaction(0) &= "," & CInt(txtNmesi_Inf.Text)
                arrTransaction(0) &= ", -1)"

                'INSERISCO TUTTI I MESI LAVORATI NELLA TABELLA WMESIC IN COLLEGAMENTO 1-1 CON IL COMPENSO APPENA INSERITO (quindi non trascuriamo il rifIDPeriodo)
                For i = 0 To lstPeriodiLavorati.Items.Count - 1
                    ReDim Preserve arrTransaction(i + 1)
                    arrTransaction(i + 1) = "INSERT INTO WMESIC (ID_Compenso, Mese_Cop, Anno_Cop)"
                    ' The new ID_Compenso is unknown while building the batch, so each month row
                    ' reads it back inside the transaction by employee, period and Riga.
                    arrTransaction(i + 1) &= " Select MAX(id_Compenso) "
                    ' The first two characters of the item are the month and the last four are the
                    ' year. An item starting "03" and ending "2024" gives month 3 and year 2024.
                    arrTransaction(i + 1) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiLavorati.Items(i).ToString(), 2))
                    arrTransaction(i + 1) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiLavorati.Items(i).ToString(), 4))
                    arrTransaction(i + 1) &= " from WCOMP "
                    arrTransaction(i + 1) &= " WHERE ID_Dipendente=" & objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                    arrTransaction(i + 1) &= " AND ID_Periodo=" & rifIDPeriodo
                    arrTransaction(i + 1) &= " AND RIGA=" & objCompensi.Rows.Count + 1
                Next

                ' After the payment insert and N month inserts the array holds N+1 statements.
                ' With 3 worked months the injury inserts therefore start at index 4.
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
                ' The ID is read again after the commit so that the form can reopen on the new
                ' record.
                Dim strSQL As String

                strSQL = "SELECT ID_Compenso FROM WCOMP "
                strSQL &= " WHERE ID_Dipendente=" & objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente")
                strSQL &= " AND ID_Periodo=" & rifIDPeriodo
                strSQL &= " AND RIGA=" & objCompensi.Rows.Count + 1
                ManageDB.Query_Select(strSQL, rifCodAzienda, objTmpTable)

                ' The confirmation appears only when the recalculation succeeds, but the form is
                ' reloaded in either case.
                If Calcola_Compensi(Nothing) = True Then
                    MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                ' If the select found no row, Rows(0) throws and the Catch below handles it.
                ShowForm(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), objTmpTable.Rows(0).Item("ID_Compenso"))

            Else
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
                arrTransaction(0) &= " WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")

                'aggiorno gestione mesi lavorati
                ReDim Preserve arrTransaction(1)
                ' Months are replaced as a whole. The delete must come before the inserts in the
                ' same batch, or the old months would remain next to the new ones.
                arrTransaction(1) &= "DELETE * FROM WMESIC WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")
                For i = 0 To lstPeriodiLavorati.Items.Count - 1
                    ReDim Preserve arrTransaction(i + 2)
                    arrTransaction(i + 2) = "INSERT INTO WMESIC (ID_Compenso, Mese_Cop, Anno_Cop) VALUES ("
                    arrTransaction(i + 2) &= objCompensi.Rows(iRiga).Item("ID_Compenso")
                    arrTransaction(i + 2) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiLavorati.Items(i).ToString(), 2))
                    arrTransaction(i + 2) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiLavorati.Items(i).ToString(), 4))
                    arrTransaction(i + 2) &= " )"

                Next i
                ' After the update, the delete and N inserts the array holds N+2 statements. With
                ' 3 months the WMESII delete goes at index 5 and the injury months start at 6.
                iNumCop = arrTransaction.Length

                'aggiorno gestione mesi infortunati
                ReDim Preserve arrTransaction(iNumCop)
                ' As with worked months, the delete must precede the reinserts.
                arrTransaction(iNumCop) &= "DELETE * FROM WMESII WHERE ID_Compenso=" & objCompensi.Rows(iRiga).Item("ID_Compenso")
                For i = 0 To lstPeriodiInfortuni.Items.Count - 1
                    ReDim Preserve arrTransaction(iNumCop + 1 + i)
                    arrTransaction(iNumCop + 1 + i) = "INSERT INTO WMESII (ID_Compenso, Mese_Inf, Anno_Inf) VALUES ("
                    arrTransaction(iNumCop + 1 + i) &= objCompensi.Rows(iRiga).Item("ID_Compenso")
                    arrTransaction(iNumCop + 1 + i) &= "," & CInt(Microsoft.VisualBasic.Left(lstPeriodiInfortuni.Items(i).ToString(), 2))
                    arrTransaction(iNumCop + 1 + i) &= "," & CInt(Microsoft.VisualBasic.Right(lstPeriodiInfortuni.Items(i).ToString(), 4))
                    arrTransaction(iNumCop + 1 + i) &= " )"

                Next

                'Inserisco tutti i periodi lavorati in WMESIC con una transaction di insert
                ManageDB.Query_Execute_Trans(arrTransaction, rifCodAzienda)


                If Calcola_Compensi(Nothing) = True Then
                    MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                ShowForm(objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"), objCompensi.Rows(iRiga).Item("ID_Compenso"))
            End If
        Catch ex As Exception
            ' Any failure, including a non-numeric amount rejected by CDec, ends up here and is
            ' logged with the VB error number and description.
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdSalva_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()
        Me.Dispose()
        Try
            frmQuadriRedazionali.LoadParasubordinati()
            frmQuadriRedazionali.SelezionaNodoTreeView("", objCompensi.Rows(iRiga).Item("Dipendenti.ID_Dipendente"))
            frmQuadriRedazionali.Show()

        Catch ex As Exception
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "cmdUscita_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", _
                 MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub chkAssicurato_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The check is ignored until loading has finished. After that, the pension scheme can be
        ' chosen only for an insured collaborator.
        If flFineLoad = True Then
            If chkAssicurato.Checked = True Then
                cbbRegimiPrevidenziali.Enabled = True
            Else
                cbbRegimiPrevidenziali.Enabled = False
            End If
        End If
    End Sub

    Private Sub cmdCompPrec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Riga 1 is the first payment. There the back button is disabled and nothing is
            ' reloaded.
            If objCompensi.Rows(iRiga).Item("Riga") = 1 Then
                cmdCompSucc.Enabled = True
                cmdCompPrec.Enabled = False
                Exit Sub
            Else
                iRiga -= 1
            End If
            ' Moving to an existing record leaves new-record mode, so the next save becomes an
            ' update.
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

End Class
