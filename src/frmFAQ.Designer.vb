<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFAQ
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
        Me.lblTitolo = New System.Windows.Forms.Label
        Me.txtRisposta = New System.Windows.Forms.TextBox
        Me.cmdUscita = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblTitolo
        '
        Me.lblTitolo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitolo.Location = New System.Drawing.Point(12, 12)
        Me.lblTitolo.Name = "lblTitolo"
        Me.lblTitolo.Size = New System.Drawing.Size(595, 22)
        Me.lblTitolo.TabIndex = 0
        '
        'txtRisposta
        '
        Me.txtRisposta.BackColor = System.Drawing.SystemColors.Window
        Me.txtRisposta.Location = New System.Drawing.Point(12, 40)
        Me.txtRisposta.Multiline = True
        Me.txtRisposta.Name = "txtRisposta"
        Me.txtRisposta.ReadOnly = True
        Me.txtRisposta.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtRisposta.Size = New System.Drawing.Size(595, 220)
        Me.txtRisposta.TabIndex = 1
        Me.txtRisposta.TabStop = False
        '
        'cmdUscita
        '
        Me.cmdUscita.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(493, 270)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 2
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'frmFAQ
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(619, 320)
        Me.Controls.Add(Me.lblTitolo)
        Me.Controls.Add(Me.txtRisposta)
        Me.Controls.Add(Me.cmdUscita)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFAQ"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Le domande più frequenti"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitolo As System.Windows.Forms.Label
    Friend WithEvents txtRisposta As System.Windows.Forms.TextBox
    Friend WithEvents cmdUscita As System.Windows.Forms.Button
End Class
