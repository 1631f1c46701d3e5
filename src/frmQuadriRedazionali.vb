''' <summary>
''' Collaborators of the current period (rifIDPeriodo) in a TreeView: the period, then one group per
''' initial of the surname, then the collaborators. The chosen group gives Main.sSelezioneElenco,
''' the surname range frmAnagraficaDipendente keeps to when it moves to the next collaborator.
''' </summary>
Public Class frmQuadriRedazionali
    ''' <summary>
    ''' MDI child of frmMDI from the start: made one in Load, under Mono the form leaves a second
    ''' window behind that fails once the form is closed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MdiParent = frmMDI
    End Sub

    ''' <summary>
    ''' Reloads the tree with the same filters frmAnagraficaDipendente.ShowForm applies, so every
    ''' listed collaborator can be opened. Collaborators not active are grey.
    ''' </summary>
    Public Sub LoadParasubordinati()
        Try
            Dim sSQL As String
            Dim tDip As New DataTable
            Dim nodoPeriodo, nodoGruppo, nodo As TreeNode
            Dim sIniziale As String
            Dim I As Integer

            sSQL = "SELECT DIPENDENTI.id_Dipendente, DIPENDENTI.Cognome, DIPENDENTI.Nome, STORICO_DIP.Attivo "
            sSQL = sSQL & " FROM DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente "
            sSQL = sSQL & " WHERE STORICO_DIP.ID_Periodo = ?"
            If chkSoloAttivi.Checked Then
                sSQL = sSQL & " AND STORICO_DIP.Attivo = -1 "
            End If
            If rifUltimoAnno < 2015 Then
                sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1 "
            End If
            sSQL = sSQL & " ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome"
            Call Query_Select(sSQL, rifCodAzienda, tDip, rifIDPeriodo)

            tvwParasubordinati.BeginUpdate()
            tvwParasubordinati.Nodes.Clear()
            nodoPeriodo = tvwParasubordinati.Nodes.Add("PERIODO", "Collaboratori " & (rifUltimoMese & "").PadLeft(2, "0"c) & "/" & rifUltimoAnno)
            For I = 0 To tDip.Rows.Count - 1
                With tDip.Rows(I)
                    sIniziale = UCase(Microsoft.VisualBasic.Left(.Item("Cognome") & "", 1))
                    nodoGruppo = nodoPeriodo.Nodes(sIniziale)
                    If nodoGruppo Is Nothing Then nodoGruppo = nodoPeriodo.Nodes.Add(sIniziale, sIniziale)
                    nodo = nodoGruppo.Nodes.Add("ID" & .Item("id_Dipendente"), Trim(.Item("Cognome") & "") & " " & Trim(.Item("Nome") & ""))
                    nodo.Tag = .Item("id_Dipendente")
                    If .Item("Attivo") <> -1 Then nodo.ForeColor = Color.Gray
                End With
            Next
            nodoPeriodo.ExpandAll()
            tvwParasubordinati.EndUpdate()

            tvwParasubordinati.SelectedNode = nodoPeriodo
            sSelezioneElenco = GetSelezioneElenco(nodoPeriodo)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "LoadParasubordinati", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the node with key sKey or, when sKey is empty, the collaborator idDipendente. A
    ''' collaborator not in the tree (e.g. 0, never saved) leaves the selection as it is.
    ''' </summary>
    Public Sub SelezionaNodoTreeView(ByVal sKey As String, ByVal idDipendente As Long)
        If sKey = "" Then sKey = "ID" & idDipendente
        Dim nodi() As TreeNode = tvwParasubordinati.Nodes.Find(sKey, True)
        If nodi.Length > 0 Then
            tvwParasubordinati.SelectedNode = nodi(0)
            nodi(0).EnsureVisible()
            sSelezioneElenco = GetSelezioneElenco(nodi(0))
        End If
    End Sub

    ''' <summary>
    ''' Two letters, first and last initial of the range: a group gives its initial twice ("BB"), a
    ''' collaborator its group's, the period node the first and last initial listed ("AZ" if none).
    ''' </summary>
    Private Function GetSelezioneElenco(ByVal nodo As TreeNode) As String
        If nodo.Tag IsNot Nothing Then nodo = nodo.Parent
        If nodo.Parent IsNot Nothing Then Return nodo.Name & nodo.Name
        If nodo.Nodes.Count = 0 Then Return "AZ"
        Return nodo.Nodes(0).Name & nodo.Nodes(nodo.Nodes.Count - 1).Name
    End Function

    Private Sub tvwParasubordinati_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwParasubordinati.AfterSelect
        sSelezioneElenco = GetSelezioneElenco(e.Node)
    End Sub

    Private Sub tvwParasubordinati_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwParasubordinati.NodeMouseDoubleClick
        If e.Node.Tag IsNot Nothing Then cmdApri.PerformClick()
    End Sub

    Private Sub cmdApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApri.Click
        Try
            If tvwParasubordinati.SelectedNode Is Nothing OrElse tvwParasubordinati.SelectedNode.Tag Is Nothing Then
                MessageBox.Show("Selezionare un collaboratore.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            frmAnagraficaDipendente.ShowForm(tvwParasubordinati.SelectedNode.Tag, chkSoloAttivi.Checked)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdApri_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuovo.Click
        Try
            frmAnagraficaDipendente.ShowForm(0, chkSoloAttivi.Checked)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdNuovo_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads with the new filter and keeps the selected node when it is still listed.
    ''' </summary>
    Private Sub chkSoloAttivi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoloAttivi.Click
        Dim sKey As String = ""
        If tvwParasubordinati.SelectedNode IsNot Nothing Then sKey = tvwParasubordinati.SelectedNode.Name
        LoadParasubordinati()
        If sKey <> "" Then SelezionaNodoTreeView(sKey, 0)
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        Me.Close()
    End Sub
End Class
