<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPeriodo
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
        Me.lblPeriodi = New System.Windows.Forms.Label
        Me.lstPeriodi = New System.Windows.Forms.ListBox
        Me.cmdApri = New System.Windows.Forms.Button
        Me.cmdNuovo = New System.Windows.Forms.Button
        Me.cmdAnnulla = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblPeriodi
        '
        Me.lblPeriodi.AutoSize = True
        Me.lblPeriodi.Location = New System.Drawing.Point(12, 9)
        Me.lblPeriodi.Name = "lblPeriodi"
        Me.lblPeriodi.Size = New System.Drawing.Size(150, 13)
        Me.lblPeriodi.TabIndex = 0
        Me.lblPeriodi.Text = "Periodi di denuncia dell'Azienda"
        '
        'lstPeriodi
        '
        Me.lstPeriodi.FormattingEnabled = True
        Me.lstPeriodi.Location = New System.Drawing.Point(12, 28)
        Me.lstPeriodi.Name = "lstPeriodi"
        Me.lstPeriodi.Size = New System.Drawing.Size(234, 173)
        Me.lstPeriodi.TabIndex = 1
        '
        'cmdApri
        '
        Me.cmdApri.Image = Global.NORLEBEX.My.Resources.Resources.OPENFOLD
        Me.cmdApri.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdApri.Location = New System.Drawing.Point(262, 28)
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
        Me.cmdNuovo.Location = New System.Drawing.Point(262, 74)
        Me.cmdNuovo.Name = "cmdNuovo"
        Me.cmdNuovo.Size = New System.Drawing.Size(114, 38)
        Me.cmdNuovo.TabIndex = 3
        Me.cmdNuovo.Text = "Nuovo periodo"
        Me.cmdNuovo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNuovo.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAnnulla.Location = New System.Drawing.Point(262, 163)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(114, 38)
        Me.cmdAnnulla.TabIndex = 4
        Me.cmdAnnulla.Text = "Elenco Aziende"
        Me.cmdAnnulla.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'frmPeriodo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 215)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdNuovo)
        Me.Controls.Add(Me.cmdApri)
        Me.Controls.Add(Me.lstPeriodi)
        Me.Controls.Add(Me.lblPeriodi)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPeriodo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Periodo di denuncia"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPeriodi As System.Windows.Forms.Label
    Friend WithEvents lstPeriodi As System.Windows.Forms.ListBox
    Friend WithEvents cmdApri As System.Windows.Forms.Button
    Friend WithEvents cmdNuovo As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
End Class
