<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRipristinaArchivio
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
    'Può essere modificata tramite l'utilizzo di Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lstArchivi = New System.Windows.Forms.ListView
        Me.cmdCompatta = New System.Windows.Forms.Button
        Me.cmdUscita = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstArchivi)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(507, 232)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Seleziona l'archivio da compattare"
        '
        'lstArchivi
        '
        Me.lstArchivi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstArchivi.Location = New System.Drawing.Point(15, 22)
        Me.lstArchivi.Name = "lstArchivi"
        Me.lstArchivi.Size = New System.Drawing.Size(477, 196)
        Me.lstArchivi.TabIndex = 0
        Me.lstArchivi.UseCompatibleStateImageBehavior = False
        '
        'cmdCompatta
        '
        Me.cmdCompatta.Image = My.Resources.Resources.access_logo
        Me.cmdCompatta.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCompatta.Location = New System.Drawing.Point(264, 259)
        Me.cmdCompatta.Name = "cmdCompatta"
        Me.cmdCompatta.Size = New System.Drawing.Size(114, 38)
        Me.cmdCompatta.TabIndex = 1
        Me.cmdCompatta.Text = "Compatta"
        Me.cmdCompatta.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCompatta.UseVisualStyleBackColor = True
        '
        'cmdUscita
        '
        Me.cmdUscita.Image = My.Resources.Resources.v_ico_exit
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(405, 259)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 2
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'frmRipristinaArchivio
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(531, 308)
        Me.Controls.Add(Me.cmdCompatta)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdUscita)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRipristinaArchivio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Compatta/Ripristina Archivio"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstArchivi As System.Windows.Forms.ListView
    Friend WithEvents cmdCompatta As System.Windows.Forms.Button
    Friend WithEvents cmdUscita As System.Windows.Forms.Button
End Class
