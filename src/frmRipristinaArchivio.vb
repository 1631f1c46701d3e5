Public Class frmRipristinaArchivio

    Private Sub frmRipristinaArchivio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.MdiParent = frmMDI
            LoadArchivi()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmRipristinaArchivio_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Elenca il registro e gli archivi delle aziende registrate; la colonna nascosta tiene il
    ''' percorso del file.
    ''' </summary>
    Private Sub LoadArchivi()
        Dim rsAziende As DataTable
        Dim intRow As Integer

        lstArchivi.Columns.Clear()
        lstArchivi.Items.Clear()
        lstArchivi.View = View.Details
        lstArchivi.FullRowSelect = True
        lstArchivi.GridLines = True
        lstArchivi.MultiSelect = False
        lstArchivi.HideSelection = False

        lstArchivi.Columns.Add("", 40, HorizontalAlignment.Center)
        lstArchivi.Columns.Add("Archivio", 420, HorizontalAlignment.Left)
        lstArchivi.Columns.Add("", 0, HorizontalAlignment.Left)

        lstArchivi.Items.Add(New ListViewItem(New String() {"", "Registro delle Aziende", GetLocazioneDB() & GetNomeDBregistro()}))

        rsAziende = New DataTable
        sSQL = "SELECT * FROM AZIENDE ORDER BY RagioneSociale"
        Query_Select(sSQL, "", rsAziende)
        For intRow = 0 To rsAziende.Rows.Count - 1
            With rsAziende.Rows(intRow)
                lstArchivi.Items.Add(New ListViewItem(New String() {CStr(.Item("CodAzienda")), CStr(.Item("RagioneSociale")), GetLocazioneDB() & "dbDASM" & .Item("CodAzienda") & .Item("tipoRAI") & ".mdb"}))
            End With
        Next intRow

        lstArchivi.Items(0).Selected = True
    End Sub

    Private Sub cmdCompatta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCompatta.Click
        Dim sArchivio As String
        Dim sCompattato As String

        If lstArchivi.SelectedItems.Count = 0 Then
            MessageBox.Show("Selezionare l'archivio da compattare", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            sArchivio = lstArchivi.SelectedItems(0).SubItems(2).Text
            If Not IO.File.Exists(sArchivio) Then
                MessageBox.Show("Archivio non trovato:" & vbCrLf & sArchivio, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If MessageBox.Show("Si conferma la compattazione dell'archivio" & vbCrLf & lstArchivi.SelectedItems(0).SubItems(1).Text & " ?" & vbCrLf & "Prima dell'operazione ne sarà salvata una copia nella cartella BCK_DB.", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            Attesa("Compattazione archivio")
            Me.Cursor = Cursors.WaitCursor

            ' La copia compattata nasce accanto all'archivio e lo sostituisce (RepairMDB).
            sCompattato = sArchivio.Substring(0, sArchivio.Length - 4) & "_Compattato.mdb"
            If IO.File.Exists(sCompattato) Then IO.File.Delete(sCompattato)

            BackupMDB(sArchivio)
            RepairMDB(sArchivio, sCompattato)

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdCompatta_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Attesa("")
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
        Me.Dispose()

        frmElencoAziende.Show()
    End Sub

End Class
