Imports System.Data.OleDb

''' <summary>
''' Moves the checked collaborators of the open period to another registered company. Data is copied
''' to the destination first and deleted from the source only afterwards.
''' </summary>
Public Class frmSpostaDipendenti

    ''' <summary>
    ''' Le aziende registrate diverse da quella aperta, nell'ordine della combo.
    ''' </summary>
    Private dtAziende As DataTable

    ''' <summary>
    ''' The combo is filled from dtAziende row by row, so combo index N is dtAziende row N.
    ''' cmdSposta_Click relies on this when it reads the destination's code and tipoRAI.
    ''' </summary>
    Private Sub frmSpostaDipendenti_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' La finestra si apre con ShowDialog: una finestra modale non può essere figlia MDI.
        Try
            ' The month is padded to two digits, so a stored "3" shows as "03".
            Me.Text = "Passaggio ad altra Azienda - periodo " & rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno

            dtAziende = New DataTable
            ' A company is excluded only when both its code and its tipoRAI match the open one.
            ' The same code with a different tipoRAI is still offered.
            sSQL = "SELECT * FROM AZIENDE WHERE NOT (CodAzienda = ? AND tipoRAI = ?) ORDER BY RagioneSociale"
            Query_Select(sSQL, "", dtAziende, rifCodAzienda, rifTipoRAI)
            cbbAziende.Items.Clear()
            For Each dr As DataRow In dtAziende.Rows
                cbbAziende.Items.Add("[" & dr("CodAzienda") & "] " & dr("RagioneSociale"))
            Next

            LoadDipendenti()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmSpostaDipendenti_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' I collaboratori del periodo aperto; la colonna nascosta tiene l'id_Dipendente.
    ''' </summary>
    Private Sub LoadDipendenti()
        Dim dt As New DataTable

        ' Columns are rebuilt on every call because cmdSposta_Click calls this again after a
        ' transfer.
        lstDipendenti.Columns.Clear()
        lstDipendenti.Items.Clear()
        lstDipendenti.View = View.Details
        lstDipendenti.FullRowSelect = True
        lstDipendenti.GridLines = True
        lstDipendenti.Columns.Add("Nominativo", 300, HorizontalAlignment.Left)
        lstDipendenti.Columns.Add("Codice Fiscale", 150, HorizontalAlignment.Left)
        ' A zero-width column holds the id. cmdSposta_Click reads SubItems(2) as the id and
        ' SubItems(1) as the fiscal code, so the column order must not change.
        lstDipendenti.Columns.Add("", 0, HorizontalAlignment.Left)

        ' The inner join with STORICO_DIP limits the list to collaborators with a history row in
        ' the open period (rifIDPeriodo).
        sSQL = "SELECT DIPENDENTI.id_Dipendente, DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.Cod_fiscale "
        sSQL &= "FROM DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente "
        sSQL &= "WHERE STORICO_DIP.ID_Periodo = ? ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome"
        Query_Select(sSQL, rifCodAzienda, dt, rifIDPeriodo)
        For Each dr As DataRow In dt.Rows
            ' Concatenating with "" turns a DBNull fiscal code into an empty string instead of
            ' failing.
            lstDipendenti.Items.Add(New ListViewItem(New String() {Trim(dr("Cognome")) & " " & Trim(dr("Nome")), dr("Cod_fiscale") & "", dr("id_Dipendente").ToString}))
        Next
    End Sub

    Private Sub cmdSposta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSposta.Click
        Dim connSorgente As OleDbConnection = Nothing
        Dim connDestinazione As OleDbConnection = Nothing
        ' The global tipoRAI is saved here so it can be restored after the destination connection
        ' has been opened with the destination's value.
        Dim sTipoRAI As String = rifTipoRAI
        Dim dt As DataTable
        Dim lPeriodoDest As Long
        Dim sCodDest As String
        Dim sSpostati As String = ""
        Dim sPresenti As String = ""

        ' These checks and the confirmation run before any connection is opened. The confirmation
        ' defaults to No.
        If cbbAziende.SelectedIndex < 0 Then
            MessageBox.Show("Selezionare l'Azienda di destinazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If lstDipendenti.CheckedItems.Count = 0 Then
            MessageBox.Show("Selezionare i collaboratori da trasferire", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If MessageBox.Show("Si conferma il trasferimento dei collaboratori selezionati (" & lstDipendenti.CheckedItems.Count & ") all'Azienda" & vbCrLf & cbbAziende.Text & " ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
            Exit Sub
        End If

        Try
            Attesa("Passaggio ad altra Azienda")
            Me.Cursor = Cursors.WaitCursor

            sCodDest = dtAziende.Rows(cbbAziende.SelectedIndex)("CodAzienda")
            connSorgente = OpenDBConnection(rifCodAzienda)
            ' OpenDBConnection compone il nome del file col tipo globale: per la destinazione vale il suo.
            rifTipoRAI = dtAziende.Rows(cbbAziende.SelectedIndex)("tipoRAI")
            ' Finally restores the global tipoRAI even if OpenDBConnection throws, so the rest of
            ' the program keeps the open company's type.
            Try
                connDestinazione = OpenDBConnection(sCodDest)
            Finally
                rifTipoRAI = sTipoRAI
            End Try

            ' I dati passano nello stesso mese dell'Azienda di destinazione.
            dt = New DataTable
            ' The destination period is found by matching year and month, not by ID_Periodo,
            ' because period ids are separate in each company's database.
            Connection_Select("SELECT ID_Periodo FROM STORICO_AZ WHERE Anno_Rif = ? AND Mese_Rif = ?", connDestinazione, dt, CInt(rifUltimoAnno), CInt(rifUltimoMese))
            If dt.Rows.Count = 0 Then
                MessageBox.Show("L'Azienda di destinazione non ha il periodo " & rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno & "." & vbCrLf & "Impossibile effettuare il trasferimento", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Exit Sub inside the Try still runs the outer Finally, which closes both
                ' connections and resets the cursor and the wait message.
                Exit Sub
            End If
            lPeriodoDest = dt.Rows(0)("ID_Periodo")

            For Each itm As ListViewItem In lstDipendenti.CheckedItems
                ' Each collaborator is handled on its own. A False result only means the person
                ' was already present. An exception ends the loop, and anyone already moved stays
                ' moved.
                If SpostaDipendente(CLng(itm.SubItems(2).Text), itm.SubItems(1).Text, lPeriodoDest, connSorgente, connDestinazione) Then
                    sSpostati &= vbCrLf & itm.Text
                Else
                    sPresenti &= vbCrLf & itm.Text
                End If
            Next

            If sPresenti <> "" Then
                MessageBox.Show("Collaboratori già presenti nel periodo dell'Azienda di destinazione, non trasferiti:" & sPresenti, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            If sSpostati <> "" Then
                MessageBox.Show("Operazione effettuata correttamente" & vbCrLf & "Collaboratori trasferiti:" & sSpostati, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Reloading drops the moved collaborators, because their STORICO_DIP rows for the open
            ' period were deleted.
            LoadDipendenti()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdSposta_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If connSorgente IsNot Nothing AndAlso connSorgente.State <> ConnectionState.Closed Then connSorgente.Close()
            If connDestinazione IsNot Nothing AndAlso connDestinazione.State <> ConnectionState.Closed Then connDestinazione.Close()
            Attesa("")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Copia nella destinazione anagrafica (se il codice fiscale non c'è già), STORICO_DIP, compensi
    ''' (WCOMP con WMESIC, WMESII, WCONTR) e contratti (EVENTI_GS) del periodo aperto, poi li toglie
    ''' dal periodo dell'Azienda aperta. False quando il collaboratore è già nel periodo di destinazione.
    ''' </summary>
    Private Function SpostaDipendente(ByVal lIdDip As Long, ByVal sCodFiscale As String, ByVal lPeriodoDest As Long, ByVal connSorgente As OleDbConnection, ByVal connDestinazione As OleDbConnection) As Boolean
        Dim dt As New DataTable
        Dim lIdDest As Long
        Dim sCampi As String
        Dim sDel(5) As String
        Dim vDel(5)() As Object

        ' The match against the destination uses the fiscal code, since id_Dipendente values
        ' differ between databases.
        sSQL = "SELECT id_Dipendente FROM DIPENDENTI WHERE Cod_fiscale = ?"
        Connection_Select(sSQL, connDestinazione, dt, sCodFiscale)
        If dt.Rows.Count > 0 Then
            lIdDest = dt.Rows(0)("id_Dipendente")
            dt = New DataTable
            Connection_Select("SELECT id_Dipendente FROM STORICO_DIP WHERE id_Dipendente = ? AND ID_Periodo = ?", connDestinazione, dt, lIdDest, lPeriodoDest)
            ' Returning here leaves both databases untouched for this collaborator.
            If dt.Rows.Count > 0 Then Return False
        Else
            sCampi = AltriCampi("DIPENDENTI", connSorgente, "id_Dipendente")
            ' id_Dipendente is left out of the copy. The destination's id is then read back by
            ' fiscal code, taking the first matching row.
            CopyData(connDestinazione, connSorgente, "SELECT " & sCampi & " FROM DIPENDENTI WHERE id_Dipendente = ?", "SELECT " & sCampi & " FROM DIPENDENTI", lIdDip)
            dt = New DataTable
            Connection_Select(sSQL, connDestinazione, dt, sCodFiscale)
            lIdDest = dt.Rows(0)("id_Dipendente")
        End If

        sCampi = AltriCampi("STORICO_DIP", connSorgente, "id_Dipendente", "ID_Periodo")
        ' OleDb parameters are positional. The two values in the SELECT list come first, followed
        ' by the two WHERE values, giving the order lIdDest, lPeriodoDest, lIdDip, rifIDPeriodo.
        CopyData(connDestinazione, connSorgente, "SELECT ? AS id_Dipendente, ? AS ID_Periodo, " & sCampi & " FROM STORICO_DIP WHERE id_Dipendente = ? AND ID_Periodo = ?", "SELECT id_Dipendente, ID_Periodo, " & sCampi & " FROM STORICO_DIP", lIdDest, lPeriodoDest, lIdDip, rifIDPeriodo)

        Dim dtCompensi As New DataTable
        ' Ordering by Riga copies the compensations in their original row order.
        Connection_Select("SELECT id_Compenso FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ? ORDER BY Riga", connSorgente, dtCompensi, lIdDip, rifIDPeriodo)
        sCampi = AltriCampi("WCOMP", connSorgente, "id_Compenso", "id_Dipendente", "ID_Periodo")
        For Each drComp As DataRow In dtCompensi.Rows
            CopyData(connDestinazione, connSorgente, "SELECT ? AS id_Dipendente, ? AS ID_Periodo, " & sCampi & " FROM WCOMP WHERE id_Compenso = ?", "SELECT id_Dipendente, ID_Periodo, " & sCampi & " FROM WCOMP", lIdDest, lPeriodoDest, drComp("id_Compenso"))
            ' Il compenso appena inserito è l'ultimo contatore, come in frmCompensi.
            dt = New DataTable
            Connection_Select("SELECT MAX(id_Compenso) AS idNuovo FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ?", connDestinazione, dt, lIdDest, lPeriodoDest)
            For Each sTabella As String In New String() {"WMESIC", "WMESII", "WCONTR"}
                Dim sCampiFigli As String = AltriCampi(sTabella, connSorgente, "id_Compenso")
                ' Child rows are re-pointed from the source id_Compenso to the new one. For
                ' example, source compensation 57 copied as 112 moves its WMESIC, WMESII and
                ' WCONTR rows to 112.
                CopyData(connDestinazione, connSorgente, "SELECT ? AS id_Compenso, " & sCampiFigli & " FROM " & sTabella & " WHERE id_Compenso = ?", "SELECT id_Compenso, " & sCampiFigli & " FROM " & sTabella, dt.Rows(0)("idNuovo"), drComp("id_Compenso"))
            Next
        Next

        sCampi = AltriCampi("EVENTI_GS", connSorgente, "Id_Evento", "Id_Periodo", "Id_Dipendente")
        ' Here the select list puts Id_Periodo before Id_Dipendente, so the parameter order
        ' differs from the STORICO_DIP copy above.
        CopyData(connDestinazione, connSorgente, "SELECT ? AS Id_Periodo, ? AS Id_Dipendente, " & sCampi & " FROM EVENTI_GS WHERE Id_Dipendente = ? AND Id_Periodo = ?", "SELECT Id_Periodo, Id_Dipendente, " & sCampi & " FROM EVENTI_GS", lPeriodoDest, lIdDest, lIdDip, rifIDPeriodo)

        ' I figli dei compensi vanno tolti prima dei compensi che li individuano.
        sDel(0) = "DELETE * FROM WMESIC WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ?)"
        sDel(1) = "DELETE * FROM WMESII WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ?)"
        sDel(2) = "DELETE * FROM WCONTR WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ?)"
        sDel(3) = "DELETE * FROM WCOMP WHERE id_Dipendente = ? AND ID_Periodo = ?"
        sDel(4) = "DELETE * FROM EVENTI_GS WHERE Id_Dipendente = ? AND Id_Periodo = ?"
        ' STORICO_DIP goes last, after the compensations and the contracts it belongs to.
        sDel(5) = "DELETE * FROM STORICO_DIP WHERE id_Dipendente = ? AND ID_Periodo = ?"
        ' Every DELETE takes the same two parameters, the source id and the open period.
        For i As Integer = 0 To sDel.Length - 1
            vDel(i) = New Object() {lIdDip, rifIDPeriodo}
        Next
        ' The deletes run only after every copy has succeeded. If a copy throws, the source keeps
        ' all its data.
        Connection_Execute_Trans(sDel, connSorgente, vDel)

        Return True
    End Function

    ''' <summary>
    ''' Le colonne di una tabella, tolte quelle indicate, separate da virgola.
    ''' </summary>
    Private Function AltriCampi(ByVal sTabella As String, ByVal conn As OleDbConnection, ByVal ParamArray sEscluse() As String) As String
        Dim dt As New DataTable
        Dim sCampi As String = ""
        ' WHERE 1 = 0 returns no rows but still gives the table's column list.
        Connection_Select("SELECT * FROM " & sTabella & " WHERE 1 = 0", conn, dt)
        For Each col As DataColumn In dt.Columns
            ' Exclusion ignores case because EVENTI_GS spells its keys differently, such as
            ' Id_Periodo instead of ID_Periodo. The brackets keep names such as Imponib_1% valid
            ' in SQL.
            If Not sEscluse.Any(Function(s) String.Equals(s, col.ColumnName, StringComparison.OrdinalIgnoreCase)) Then
                sCampi &= If(sCampi = "", "", ", ") & "[" & col.ColumnName & "]"
            End If
        Next
        Return sCampi
    End Function

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
        ' A form shown with ShowDialog is not disposed by Close, so Dispose is called explicitly.
        Me.Dispose()
    End Sub

End Class
