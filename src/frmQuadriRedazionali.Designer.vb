<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmQuadriRedazionali
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tvwParasubordinati = New System.Windows.Forms.TreeView
        Me.chkSoloAttivi = New System.Windows.Forms.CheckBox
        Me.cmdApri = New System.Windows.Forms.Button
        Me.cmdNuovo = New System.Windows.Forms.Button
        Me.cmdChiudi = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'tvwParasubordinati
        '
        Me.tvwParasubordinati.HideSelection = False
        Me.tvwParasubordinati.Location = New System.Drawing.Point(12, 12)
        Me.tvwParasubordinati.Name = "tvwParasubordinati"
        Me.tvwParasubordinati.Size = New System.Drawing.Size(360, 380)
        Me.tvwParasubordinati.TabIndex = 0
        '
        'chkSoloAttivi
        '
        Me.chkSoloAttivi.AutoSize = True
        Me.chkSoloAttivi.Checked = True
        Me.chkSoloAttivi.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSoloAttivi.Location = New System.Drawing.Point(388, 12)
        Me.chkSoloAttivi.Name = "chkSoloAttivi"
        Me.chkSoloAttivi.Size = New System.Drawing.Size(74, 17)
        Me.chkSoloAttivi.TabIndex = 1
        Me.chkSoloAttivi.Text = "Solo attivi"
        Me.chkSoloAttivi.UseVisualStyleBackColor = True
        '
        'cmdApri
        '
        Me.cmdApri.Image = Global.NORLEBEX.My.Resources.Resources.OPENFOLD
        Me.cmdApri.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdApri.Location = New System.Drawing.Point(388, 44)
        Me.cmdApri.Name = "cmdApri"
        Me.cmdApri.Size = New System.Drawing.Size(114, 38)
        Me.cmdApri.TabIndex = 2
        Me.cmdApri.Text = "Apri"
        Me.cmdApri.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdApri.UseVisualStyleBackColor = True
        '
        'cmdNuovo
        '
        Me.cmdNuovo.Image = Global.NORLEBEX.My.Resources.Resources.nuovo_ico
        Me.cmdNuovo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdNuovo.Location = New System.Drawing.Point(388, 90)
        Me.cmdNuovo.Name = "cmdNuovo"
        Me.cmdNuovo.Size = New System.Drawing.Size(114, 38)
        Me.cmdNuovo.TabIndex = 3
        Me.cmdNuovo.Text = "Nuovo"
        Me.cmdNuovo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNuovo.UseVisualStyleBackColor = True
        '
        'cmdChiudi
        '
        Me.cmdChiudi.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdChiudi.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdChiudi.Location = New System.Drawing.Point(388, 354)
        Me.cmdChiudi.Name = "cmdChiudi"
        Me.cmdChiudi.Size = New System.Drawing.Size(114, 38)
        Me.cmdChiudi.TabIndex = 4
        Me.cmdChiudi.Text = "Chiudi"
        Me.cmdChiudi.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdChiudi.UseVisualStyleBackColor = True
        '
        'frmQuadriRedazionali
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(516, 405)
        Me.Controls.Add(Me.cmdChiudi)
        Me.Controls.Add(Me.cmdNuovo)
        Me.Controls.Add(Me.cmdApri)
        Me.Controls.Add(Me.chkSoloAttivi)
        Me.Controls.Add(Me.tvwParasubordinati)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmQuadriRedazionali"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quadri Redazionali - Collaboratori"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvwParasubordinati As System.Windows.Forms.TreeView
    Friend WithEvents chkSoloAttivi As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApri As System.Windows.Forms.Button
    Friend WithEvents cmdNuovo As System.Windows.Forms.Button
    Friend WithEvents cmdChiudi As System.Windows.Forms.Button
End Class
