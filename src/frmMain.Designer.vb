<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.lblAzienda = New System.Windows.Forms.Label
        Me.lblPeriodo = New System.Windows.Forms.Label
        Me.cmdDatiAzienda = New System.Windows.Forms.Button
        Me.cmdCollaboratori = New System.Windows.Forms.Button
        Me.cmdTotaliStampe = New System.Windows.Forms.Button
        Me.cmdCambiaPeriodo = New System.Windows.Forms.Button
        Me.cmdChiudiAzienda = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAzienda
        '
        Me.lblAzienda.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAzienda.Location = New System.Drawing.Point(12, 12)
        Me.lblAzienda.Name = "lblAzienda"
        Me.lblAzienda.Size = New System.Drawing.Size(476, 20)
        Me.lblAzienda.TabIndex = 0
        Me.lblAzienda.Text = "Azienda"
        '
        'lblPeriodo
        '
        Me.lblPeriodo.Location = New System.Drawing.Point(12, 38)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(476, 20)
        Me.lblPeriodo.TabIndex = 1
        Me.lblPeriodo.Text = "Periodo"
        '
        'cmdDatiAzienda
        '
        Me.cmdDatiAzienda.Image = Global.NORLEBEX.My.Resources.Resources.ImportEmployeeData
        Me.cmdDatiAzienda.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDatiAzienda.Location = New System.Drawing.Point(12, 70)
        Me.cmdDatiAzienda.Name = "cmdDatiAzienda"
        Me.cmdDatiAzienda.Size = New System.Drawing.Size(150, 38)
        Me.cmdDatiAzienda.TabIndex = 2
        Me.cmdDatiAzienda.Text = "Dati Azienda"
        Me.cmdDatiAzienda.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDatiAzienda.UseVisualStyleBackColor = True
        '
        'cmdCollaboratori
        '
        Me.cmdCollaboratori.Image = Global.NORLEBEX.My.Resources.Resources.icon_bullet_list
        Me.cmdCollaboratori.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCollaboratori.Location = New System.Drawing.Point(175, 70)
        Me.cmdCollaboratori.Name = "cmdCollaboratori"
        Me.cmdCollaboratori.Size = New System.Drawing.Size(150, 38)
        Me.cmdCollaboratori.TabIndex = 3
        Me.cmdCollaboratori.Text = "Collaboratori"
        Me.cmdCollaboratori.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCollaboratori.UseVisualStyleBackColor = True
        '
        'cmdTotaliStampe
        '
        Me.cmdTotaliStampe.Image = Global.NORLEBEX.My.Resources.Resources.print_icon
        Me.cmdTotaliStampe.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdTotaliStampe.Location = New System.Drawing.Point(338, 70)
        Me.cmdTotaliStampe.Name = "cmdTotaliStampe"
        Me.cmdTotaliStampe.Size = New System.Drawing.Size(150, 38)
        Me.cmdTotaliStampe.TabIndex = 4
        Me.cmdTotaliStampe.Text = "Totali, Stampe, Export"
        Me.cmdTotaliStampe.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdTotaliStampe.UseVisualStyleBackColor = True
        '
        'cmdCambiaPeriodo
        '
        Me.cmdCambiaPeriodo.Image = Global.NORLEBEX.My.Resources.Resources.Refresh
        Me.cmdCambiaPeriodo.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCambiaPeriodo.Location = New System.Drawing.Point(12, 121)
        Me.cmdCambiaPeriodo.Name = "cmdCambiaPeriodo"
        Me.cmdCambiaPeriodo.Size = New System.Drawing.Size(150, 38)
        Me.cmdCambiaPeriodo.TabIndex = 5
        Me.cmdCambiaPeriodo.Text = "Altro periodo"
        Me.cmdCambiaPeriodo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCambiaPeriodo.UseVisualStyleBackColor = True
        '
        'cmdChiudiAzienda
        '
        Me.cmdChiudiAzienda.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdChiudiAzienda.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdChiudiAzienda.Location = New System.Drawing.Point(338, 121)
        Me.cmdChiudiAzienda.Name = "cmdChiudiAzienda"
        Me.cmdChiudiAzienda.Size = New System.Drawing.Size(150, 38)
        Me.cmdChiudiAzienda.TabIndex = 6
        Me.cmdChiudiAzienda.Text = "Chiudi Azienda"
        Me.cmdChiudiAzienda.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdChiudiAzienda.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 172)
        Me.Controls.Add(Me.cmdChiudiAzienda)
        Me.Controls.Add(Me.cmdCambiaPeriodo)
        Me.Controls.Add(Me.cmdTotaliStampe)
        Me.Controls.Add(Me.cmdCollaboratori)
        Me.Controls.Add(Me.cmdDatiAzienda)
        Me.Controls.Add(Me.lblPeriodo)
        Me.Controls.Add(Me.lblAzienda)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Finestra Principale"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAzienda As System.Windows.Forms.Label
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents cmdDatiAzienda As System.Windows.Forms.Button
    Friend WithEvents cmdCollaboratori As System.Windows.Forms.Button
    Friend WithEvents cmdTotaliStampe As System.Windows.Forms.Button
    Friend WithEvents cmdCambiaPeriodo As System.Windows.Forms.Button
    Friend WithEvents cmdChiudiAzienda As System.Windows.Forms.Button
End Class
