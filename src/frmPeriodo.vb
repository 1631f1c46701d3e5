''' <summary>
''' Declaration period of the open company (rifCodAzienda): lists the STORICO_AZ periods, latest
''' first, and either opens one or starts the next month's declaration. Opening a period sets
''' rifIDPeriodo, rifUltimoMese and rifUltimoAnno and shows frmMain.
''' </summary>
Public Class frmPeriodo
    ''' <summary>
    ''' MDI child of frmMDI from the start: made one in Load, under Mono the form leaves a second
    ''' window behind that fails once the form is closed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MdiParent = frmMDI
    End Sub

    ''' <summary>
    ''' The STORICO_AZ rows in the order of lstPeriodi, so the list index is the row index.
    ''' </summary>
    Dim tPeriodi As New DataTable

    Private Sub frmPeriodo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadPeriodi()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmPeriodo_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list with the company's periods as MM/YYYY, the latest first, and selects it.
    ''' </summary>
    Private Sub LoadPeriodi()
        Dim sSQL As String
        Dim I As Integer

        tPeriodi = New DataTable
        sSQL = "SELECT ID_Periodo, Anno_rif, Mese_rif FROM STORICO_AZ "
        sSQL = sSQL & " ORDER BY Anno_rif DESC, Mese_rif DESC"
        Call Query_Select(sSQL, rifCodAzienda, tPeriodi)

        lstPeriodi.Items.Clear()
        For I = 0 To tPeriodi.Rows.Count - 1
            lstPeriodi.Items.Add(tPeriodi.Rows(I).Item("Mese_rif").ToString.PadLeft(2, "0"c) & "/" & tPeriodi.Rows(I).Item("Anno_rif"))
        Next
        If lstPeriodi.Items.Count > 0 Then lstPeriodi.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Makes the period of row iRiga the current one: globals, MDI title, then the main screen.
    ''' </summary>
    Private Sub ApriPeriodo(ByVal iRiga As Integer)
        With tPeriodi.Rows(iRiga)
            Main.rifIDPeriodo = .Item("ID_Periodo")
            Main.rifUltimoMese = CStr(.Item("Mese_rif"))
            Main.rifUltimoAnno = CStr(.Item("Anno_rif"))
        End With

        MdiParent.Text = MdiParent.Tag & "     periodo: " & Main.rifUltimoMese.PadLeft(2, "0"c) & "/" & Main.rifUltimoAnno

        frmMain.Show()
        Me.Close()
    End Sub

    Private Sub cmdApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApri.Click
        Try
            If lstPeriodi.SelectedIndex < 0 Then
                MessageBox.Show("Selezionare un periodo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ApriPeriodo(lstPeriodi.SelectedIndex)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdApri_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lstPeriodi_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPeriodi.DoubleClick
        If lstPeriodi.SelectedIndex >= 0 Then cmdApri.PerformClick()
    End Sub

    ''' <summary>
    ''' Starts the month after the latest period: a STORICO_AZ row with the latest period's
    ''' settings, and for every collaborator active in the latest period a STORICO_DIP row and WCOMP
    ''' Riga 1, as frmAnagraficaDipendente inserts them. One transaction, then the period is opened.
    ''' </summary>
    Private Sub cmdNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuovo.Click
        Try
            If tPeriodi.Rows.Count = 0 Then Exit Sub

            Dim lIDUltimo As Long
            Dim iMese, iAnno As Integer
            With tPeriodi.Rows(0)
                lIDUltimo = .Item("ID_Periodo")
                iMese = .Item("Mese_rif") + 1
                iAnno = .Item("Anno_rif")
            End With
            ' December is followed by January of the next year.
            If iMese > 12 Then
                iMese = 1
                iAnno = iAnno + 1
            End If

            If MessageBox.Show("Si conferma l'apertura della denuncia del periodo " & CStr(iMese).PadLeft(2, "0"c) & "/" & iAnno & " ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub

            Attesa("Apertura nuovo periodo")

            Dim sSQL(2) As String
            sSQL(0) = "INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) "
            sSQL(0) = sSQL(0) & " SELECT ?, ?, flGP, flGS, Cod_Contribuzione, Cod_Contratto "
            sSQL(0) = sSQL(0) & " FROM STORICO_AZ WHERE ID_Periodo = ?"

            ' The new ID_Periodo is found by the new row's year and month. A carried collaborator
            ' is active but neither new nor modified in the new period.
            sSQL(1) = "INSERT INTO STORICO_DIP (id_dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flCoCoCo) "
            sSQL(1) = sSQL(1) & " SELECT STORICO_DIP.id_dipendente, STORICO_AZ.ID_Periodo, -1, 0, 0, STORICO_DIP.flCoCoCo "
            sSQL(1) = sSQL(1) & " FROM STORICO_DIP, STORICO_AZ "
            sSQL(1) = sSQL(1) & " WHERE STORICO_DIP.ID_Periodo = ? AND STORICO_DIP.Attivo = -1 "
            sSQL(1) = sSQL(1) & " AND STORICO_AZ.Anno_Rif = ? AND STORICO_AZ.Mese_Rif = ?"

            sSQL(2) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, m_Infortuni) "
            sSQL(2) = sSQL(2) & " SELECT STORICO_DIP.id_dipendente, STORICO_DIP.ID_Periodo, 1, ?, ?, 1, 0, 0 "
            sSQL(2) = sSQL(2) & " FROM STORICO_DIP INNER JOIN STORICO_AZ ON STORICO_DIP.ID_Periodo = STORICO_AZ.ID_Periodo "
            sSQL(2) = sSQL(2) & " WHERE STORICO_AZ.Anno_Rif = ? AND STORICO_AZ.Mese_Rif = ?"

            Call Query_Execute_Trans(sSQL, rifCodAzienda, {New Object() {iAnno, iMese, lIDUltimo}, New Object() {lIDUltimo, iAnno, iMese}, New Object() {iAnno, iMese, iAnno, iMese}})

            LoadPeriodi()
            ApriPeriodo(0)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdNuovo_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Attesa("")
        End Try
    End Sub

    ''' <summary>
    ''' Back to the company register, which resets the MDI title and the Utility entries.
    ''' </summary>
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        frmElencoAziende.Show()
        Me.Close()
    End Sub
End Class
