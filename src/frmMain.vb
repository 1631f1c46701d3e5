''' <summary>
''' Main screen of the open company and period ("Finestra Principale"). It is the way to the
''' company data, the collaborators, totals/prints/export, another period, and back to the
''' company register.
''' </summary>
Public Class frmMain
    ''' <summary>
    ''' MDI child of frmMDI from the start: made one in Load, under Mono the form leaves a second
    ''' window behind that fails once the form is closed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        MdiParent = frmMDI
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblAzienda.Text = Trim(rifRagSocAzienda) & "  [" & rifCodAzienda & "]"
        lblPeriodo.Text = "Periodo di denuncia: " & (rifUltimoMese & "").PadLeft(2, "0"c) & "/" & rifUltimoAnno

        ' The Utility entries that frmElencoAziende disables, whether the period was opened or made by Nuova.
        Dim objToolStrip As ToolStripMenuItem
        objToolStrip = CType(MdiParent.MainMenuStrip.Items("UtilityToolStripMenuItem"), ToolStripMenuItem)
        objToolStrip.DropDownItems("GeneraScioperoToolStripMenuItem").Enabled = True
        objToolStrip.DropDownItems("RicalcoloConToolStripMenuItem").Enabled = True
        objToolStrip.DropDownItems("AggiornaTabelleToolStripMenuItem").Enabled = True
        objToolStrip.DropDownItems("SpostaNominativiToolStripMenuItem").Enabled = True
        objToolStrip.DropDownItems("TabelleDiBaseToolStripMenuItem").Enabled = True
    End Sub

    ''' <summary>
    ''' Closes the company's other windows, so none stays open on another period or company.
    ''' </summary>
    Private Sub ChiudiFinestreAzienda()
        Dim I As Integer
        For I = frmMDI.MdiChildren.Length - 1 To 0 Step -1
            If Not frmMDI.MdiChildren(I) Is Me Then frmMDI.MdiChildren(I).Close()
        Next
    End Sub

    Private Sub cmdDatiAzienda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDatiAzienda.Click
        Try
            frmDatiAzienda.ShowForm(rifCodAzienda, rifUltimoAnno, rifUltimoMese)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdDatiAzienda_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdCollaboratori_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCollaboratori.Click
        Try
            frmQuadriRedazionali.LoadParasubordinati()
            frmQuadriRedazionali.Show()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdCollaboratori_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdTotaliStampe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTotaliStampe.Click
        Try
            ' Owned by the MDI window, not modal: its Chiudi disposes the form before closing it,
            ' which under Mono leaves a dialog's modal loop waiting.
            frmTotaliStampe.Show(frmMDI)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdTotaliStampe_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdCambiaPeriodo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCambiaPeriodo.Click
        ChiudiFinestreAzienda()
        frmPeriodo.Show()
        Me.Close()
    End Sub

    Private Sub cmdChiudiAzienda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudiAzienda.Click
        ChiudiFinestreAzienda()
        frmElencoAziende.Show()
        Me.Close()
    End Sub
End Class
