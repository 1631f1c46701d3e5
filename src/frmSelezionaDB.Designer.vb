<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelezionaDB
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblRegistro = New System.Windows.Forms.Label
        Me.txtRegistro = New System.Windows.Forms.TextBox
        Me.cmdSfoglia = New System.Windows.Forms.Button
        Me.cmdConferma = New System.Windows.Forms.Button
        Me.cmdUscita = New System.Windows.Forms.Button
        Me.objOpenFile = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'lblRegistro
        '
        Me.lblRegistro.AutoSize = True
        Me.lblRegistro.Location = New System.Drawing.Point(12, 18)
        Me.lblRegistro.Name = "lblRegistro"
        Me.lblRegistro.Size = New System.Drawing.Size(90, 13)
        Me.lblRegistro.TabIndex = 0
        Me.lblRegistro.Text = "Registro aziende"
        '
        'txtRegistro
        '
        Me.txtRegistro.Location = New System.Drawing.Point(12, 36)
        Me.txtRegistro.Name = "txtRegistro"
        Me.txtRegistro.Size = New System.Drawing.Size(475, 20)
        Me.txtRegistro.TabIndex = 1
        '
        'cmdSfoglia
        '
        Me.cmdSfoglia.Location = New System.Drawing.Point(493, 34)
        Me.cmdSfoglia.Name = "cmdSfoglia"
        Me.cmdSfoglia.Size = New System.Drawing.Size(114, 24)
        Me.cmdSfoglia.TabIndex = 2
        Me.cmdSfoglia.Text = "Sfoglia..."
        Me.cmdSfoglia.UseVisualStyleBackColor = True
        '
        'cmdConferma
        '
        Me.cmdConferma.Image = Global.NORLEBEX.My.Resources.Resources.saveIcon
        Me.cmdConferma.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdConferma.Location = New System.Drawing.Point(373, 100)
        Me.cmdConferma.Name = "cmdConferma"
        Me.cmdConferma.Size = New System.Drawing.Size(114, 38)
        Me.cmdConferma.TabIndex = 4
        Me.cmdConferma.Text = "Conferma"
        Me.cmdConferma.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdConferma.UseVisualStyleBackColor = True
        '
        'cmdUscita
        '
        Me.cmdUscita.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(493, 100)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 5
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'frmSelezionaDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(619, 150)
        Me.Controls.Add(Me.lblRegistro)
        Me.Controls.Add(Me.txtRegistro)
        Me.Controls.Add(Me.cmdSfoglia)
        Me.Controls.Add(Me.cmdConferma)
        Me.Controls.Add(Me.cmdUscita)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelezionaDB"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Seleziona Registro"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRegistro As System.Windows.Forms.Label
    Friend WithEvents txtRegistro As System.Windows.Forms.TextBox
    Friend WithEvents cmdSfoglia As System.Windows.Forms.Button
    Friend WithEvents cmdConferma As System.Windows.Forms.Button
    Friend WithEvents cmdUscita As System.Windows.Forms.Button
    Friend WithEvents objOpenFile As System.Windows.Forms.OpenFileDialog
End Class
