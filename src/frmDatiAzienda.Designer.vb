<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatiAzienda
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatiAzienda))
        Me.cmdImporta = New System.Windows.Forms.Button()
        Me.cmdUscita = New System.Windows.Forms.Button()
        Me.cmdAnnulla = New System.Windows.Forms.Button()
        Me.cmdSalva = New System.Windows.Forms.Button()
        Me.lblCap = New System.Windows.Forms.Label()
        Me.lblPartitaVA = New System.Windows.Forms.Label()
        Me.lblIndirizzo = New System.Windows.Forms.Label()
        Me.txtPartitaIVA = New System.Windows.Forms.TextBox()
        Me.txtIndirizzo = New System.Windows.Forms.TextBox()
        Me.txtCap = New System.Windows.Forms.TextBox()
        Me.txtLocalita = New System.Windows.Forms.TextBox()
        Me.lblLocalita = New System.Windows.Forms.Label()
        Me.lblProv = New System.Windows.Forms.Label()
        Me.txtProvincia = New System.Windows.Forms.TextBox()
        Me.grbPeriodo = New System.Windows.Forms.GroupBox()
        Me.lblAnno = New System.Windows.Forms.Label()
        Me.lblMese = New System.Windows.Forms.Label()
        Me.txtAnno = New System.Windows.Forms.TextBox()
        Me.txtMese = New System.Windows.Forms.TextBox()
        Me.txtPosINPGI = New System.Windows.Forms.TextBox()
        Me.lblPosINPGI = New System.Windows.Forms.Label()
        Me.grbRagioneSociale = New System.Windows.Forms.GroupBox()
        Me.txtRagSoc2 = New System.Windows.Forms.TextBox()
        Me.txtRagSoc1 = New System.Windows.Forms.TextBox()
        Me.lblRagSoc1 = New System.Windows.Forms.Label()
        Me.lblRagSoc2 = New System.Windows.Forms.Label()
        Me.txtPEC = New System.Windows.Forms.TextBox()
        Me.lblPEC = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCodFiscale = New System.Windows.Forms.TextBox()
        Me.lblCodFiscale = New System.Windows.Forms.Label()
        Me.chkNO_PIVA = New System.Windows.Forms.CheckBox()
        Me.grbPeriodo.SuspendLayout()
        Me.grbRagioneSociale.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdImporta
        '
        Me.cmdImporta.Image = My.Resources.Resources.ImportEmployeeData
        Me.cmdImporta.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdImporta.Location = New System.Drawing.Point(340, 536)
        Me.cmdImporta.Name = "cmdImporta"
        Me.cmdImporta.Size = New System.Drawing.Size(114, 38)
        Me.cmdImporta.TabIndex = 23
        Me.cmdImporta.Text = "Importa"
        Me.cmdImporta.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdImporta.UseVisualStyleBackColor = True
        Me.cmdImporta.Visible = False
        '
        'cmdUscita
        '
        Me.cmdUscita.Image = My.Resources.Resources.v_ico_exit
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(494, 536)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 24
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Image = My.Resources.Resources.icon_undo
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAnnulla.Location = New System.Drawing.Point(174, 536)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(114, 38)
        Me.cmdAnnulla.TabIndex = 22
        Me.cmdAnnulla.Text = "Annulla"
        Me.cmdAnnulla.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'cmdSalva
        '
        Me.cmdSalva.Image = My.Resources.Resources.saveIcon
        Me.cmdSalva.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSalva.Location = New System.Drawing.Point(12, 536)
        Me.cmdSalva.Name = "cmdSalva"
        Me.cmdSalva.Size = New System.Drawing.Size(114, 38)
        Me.cmdSalva.TabIndex = 21
        Me.cmdSalva.Text = "Salva"
        Me.cmdSalva.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSalva.UseVisualStyleBackColor = True
        '
        'lblCap
        '
        Me.lblCap.AutoSize = True
        Me.lblCap.Location = New System.Drawing.Point(114, 274)
        Me.lblCap.Name = "lblCap"
        Me.lblCap.Size = New System.Drawing.Size(26, 13)
        Me.lblCap.TabIndex = 46
        Me.lblCap.Text = "Cap"
        '
        'lblPartitaVA
        '
        Me.lblPartitaVA.AutoSize = True
        Me.lblPartitaVA.Location = New System.Drawing.Point(86, 210)
        Me.lblPartitaVA.Name = "lblPartitaVA"
        Me.lblPartitaVA.Size = New System.Drawing.Size(57, 13)
        Me.lblPartitaVA.TabIndex = 47
        Me.lblPartitaVA.Text = "Partita IVA"
        '
        'lblIndirizzo
        '
        Me.lblIndirizzo.AutoSize = True
        Me.lblIndirizzo.Location = New System.Drawing.Point(95, 250)
        Me.lblIndirizzo.Name = "lblIndirizzo"
        Me.lblIndirizzo.Size = New System.Drawing.Size(45, 13)
        Me.lblIndirizzo.TabIndex = 48
        Me.lblIndirizzo.Text = "Indirizzo"
        '
        'txtPartitaIVA
        '
        Me.txtPartitaIVA.Location = New System.Drawing.Point(160, 203)
        Me.txtPartitaIVA.MaxLength = 11
        Me.txtPartitaIVA.Name = "txtPartitaIVA"
        Me.txtPartitaIVA.Size = New System.Drawing.Size(150, 20)
        Me.txtPartitaIVA.TabIndex = 10
        '
        'txtIndirizzo
        '
        Me.txtIndirizzo.Location = New System.Drawing.Point(160, 243)
        Me.txtIndirizzo.MaxLength = 30
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.txtIndirizzo.Size = New System.Drawing.Size(200, 20)
        Me.txtIndirizzo.TabIndex = 11
        '
        'txtCap
        '
        Me.txtCap.Location = New System.Drawing.Point(160, 267)
        Me.txtCap.MaxLength = 5
        Me.txtCap.Name = "txtCap"
        Me.txtCap.Size = New System.Drawing.Size(73, 20)
        Me.txtCap.TabIndex = 12
        Me.txtCap.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLocalita
        '
        Me.txtLocalita.Location = New System.Drawing.Point(316, 267)
        Me.txtLocalita.MaxLength = 25
        Me.txtLocalita.Name = "txtLocalita"
        Me.txtLocalita.Size = New System.Drawing.Size(177, 20)
        Me.txtLocalita.TabIndex = 13
        '
        'lblLocalita
        '
        Me.lblLocalita.AutoSize = True
        Me.lblLocalita.Location = New System.Drawing.Point(266, 274)
        Me.lblLocalita.Name = "lblLocalita"
        Me.lblLocalita.Size = New System.Drawing.Size(44, 13)
        Me.lblLocalita.TabIndex = 59
        Me.lblLocalita.Text = "Località"
        '
        'lblProv
        '
        Me.lblProv.AutoSize = True
        Me.lblProv.Location = New System.Drawing.Point(499, 274)
        Me.lblProv.Name = "lblProv"
        Me.lblProv.Size = New System.Drawing.Size(32, 13)
        Me.lblProv.TabIndex = 60
        Me.lblProv.Text = "Prov."
        '
        'txtProvincia
        '
        Me.txtProvincia.Location = New System.Drawing.Point(540, 267)
        Me.txtProvincia.MaxLength = 2
        Me.txtProvincia.Name = "txtProvincia"
        Me.txtProvincia.Size = New System.Drawing.Size(49, 20)
        Me.txtProvincia.TabIndex = 14
        Me.txtProvincia.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'grbPeriodo
        '
        Me.grbPeriodo.Controls.Add(Me.lblAnno)
        Me.grbPeriodo.Controls.Add(Me.lblMese)
        Me.grbPeriodo.Controls.Add(Me.txtAnno)
        Me.grbPeriodo.Controls.Add(Me.txtMese)
        Me.grbPeriodo.Controls.Add(Me.txtPosINPGI)
        Me.grbPeriodo.Controls.Add(Me.lblPosINPGI)
        Me.grbPeriodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grbPeriodo.Location = New System.Drawing.Point(12, 8)
        Me.grbPeriodo.Name = "grbPeriodo"
        Me.grbPeriodo.Size = New System.Drawing.Size(225, 75)
        Me.grbPeriodo.TabIndex = 68
        Me.grbPeriodo.TabStop = False
        Me.grbPeriodo.Text = "Periodo di denuncia"
        '
        'lblAnno
        '
        Me.lblAnno.AutoSize = True
        Me.lblAnno.Location = New System.Drawing.Point(124, 21)
        Me.lblAnno.Name = "lblAnno"
        Me.lblAnno.Size = New System.Drawing.Size(32, 13)
        Me.lblAnno.TabIndex = 43
        Me.lblAnno.Text = "Anno"
        '
        'lblMese
        '
        Me.lblMese.AutoSize = True
        Me.lblMese.Location = New System.Drawing.Point(10, 21)
        Me.lblMese.Name = "lblMese"
        Me.lblMese.Size = New System.Drawing.Size(33, 13)
        Me.lblMese.TabIndex = 42
        Me.lblMese.Text = "Mese"
        '
        'txtAnno
        '
        Me.txtAnno.Location = New System.Drawing.Point(162, 17)
        Me.txtAnno.MaxLength = 4
        Me.txtAnno.Name = "txtAnno"
        Me.txtAnno.Size = New System.Drawing.Size(49, 20)
        Me.txtAnno.TabIndex = 1
        Me.txtAnno.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtMese
        '
        Me.txtMese.Location = New System.Drawing.Point(59, 17)
        Me.txtMese.MaxLength = 2
        Me.txtMese.Name = "txtMese"
        Me.txtMese.Size = New System.Drawing.Size(49, 20)
        Me.txtMese.TabIndex = 0
        Me.txtMese.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtPosINPGI
        '
        Me.txtPosINPGI.Location = New System.Drawing.Point(162, 42)
        Me.txtPosINPGI.MaxLength = 4
        Me.txtPosINPGI.Name = "txtPosINPGI"
        Me.txtPosINPGI.Size = New System.Drawing.Size(49, 20)
        Me.txtPosINPGI.TabIndex = 6
        Me.txtPosINPGI.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblPosINPGI
        '
        Me.lblPosINPGI.AutoSize = True
        Me.lblPosINPGI.Location = New System.Drawing.Point(34, 47)
        Me.lblPosINPGI.Name = "lblPosINPGI"
        Me.lblPosINPGI.Size = New System.Drawing.Size(119, 13)
        Me.lblPosINPGI.TabIndex = 53
        Me.lblPosINPGI.Text = "Codice posizione INPGI"
        '
        'grbRagioneSociale
        '
        Me.grbRagioneSociale.Controls.Add(Me.txtRagSoc2)
        Me.grbRagioneSociale.Controls.Add(Me.txtRagSoc1)
        Me.grbRagioneSociale.Controls.Add(Me.lblRagSoc1)
        Me.grbRagioneSociale.Controls.Add(Me.lblRagSoc2)
        Me.grbRagioneSociale.Location = New System.Drawing.Point(14, 88)
        Me.grbRagioneSociale.Name = "grbRagioneSociale"
        Me.grbRagioneSociale.Size = New System.Drawing.Size(594, 86)
        Me.grbRagioneSociale.TabIndex = 70
        Me.grbRagioneSociale.TabStop = False
        Me.grbRagioneSociale.Text = "Ragione Sociale"
        '
        'txtRagSoc2
        '
        Me.txtRagSoc2.Location = New System.Drawing.Point(146, 49)
        Me.txtRagSoc2.MaxLength = 35
        Me.txtRagSoc2.Name = "txtRagSoc2"
        Me.txtRagSoc2.Size = New System.Drawing.Size(231, 20)
        Me.txtRagSoc2.TabIndex = 8
        '
        'txtRagSoc1
        '
        Me.txtRagSoc1.Location = New System.Drawing.Point(146, 23)
        Me.txtRagSoc1.MaxLength = 35
        Me.txtRagSoc1.Name = "txtRagSoc1"
        Me.txtRagSoc1.Size = New System.Drawing.Size(231, 20)
        Me.txtRagSoc1.TabIndex = 7
        '
        'lblRagSoc1
        '
        Me.lblRagSoc1.AutoSize = True
        Me.lblRagSoc1.Location = New System.Drawing.Point(18, 23)
        Me.lblRagSoc1.Name = "lblRagSoc1"
        Me.lblRagSoc1.Size = New System.Drawing.Size(115, 13)
        Me.lblRagSoc1.TabIndex = 57
        Me.lblRagSoc1.Text = "Ragione sociale: 1 riga"
        '
        'lblRagSoc2
        '
        Me.lblRagSoc2.AutoSize = True
        Me.lblRagSoc2.Location = New System.Drawing.Point(18, 52)
        Me.lblRagSoc2.Name = "lblRagSoc2"
        Me.lblRagSoc2.Size = New System.Drawing.Size(115, 13)
        Me.lblRagSoc2.TabIndex = 56
        Me.lblRagSoc2.Text = "Ragione sociale: 2 riga"
        '
        'txtPEC
        '
        Me.txtPEC.Location = New System.Drawing.Point(160, 301)
        Me.txtPEC.MaxLength = 47
        Me.txtPEC.Name = "txtPEC"
        Me.txtPEC.Size = New System.Drawing.Size(303, 20)
        Me.txtPEC.TabIndex = 15
        '
        'lblPEC
        '
        Me.lblPEC.AutoSize = True
        Me.lblPEC.Location = New System.Drawing.Point(65, 308)
        Me.lblPEC.Name = "lblPEC"
        Me.lblPEC.Size = New System.Drawing.Size(78, 13)
        Me.lblPEC.TabIndex = 73
        Me.lblPEC.Text = "Indirizzo P.E.C."
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 359)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(589, 49)
        Me.Label1.TabIndex = 75
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtCodFiscale
        '
        Me.txtCodFiscale.Location = New System.Drawing.Point(160, 178)
        Me.txtCodFiscale.MaxLength = 16
        Me.txtCodFiscale.Name = "txtCodFiscale"
        Me.txtCodFiscale.Size = New System.Drawing.Size(175, 20)
        Me.txtCodFiscale.TabIndex = 9
        '
        'lblCodFiscale
        '
        Me.lblCodFiscale.AutoSize = True
        Me.lblCodFiscale.Location = New System.Drawing.Point(71, 185)
        Me.lblCodFiscale.Name = "lblCodFiscale"
        Me.lblCodFiscale.Size = New System.Drawing.Size(76, 13)
        Me.lblCodFiscale.TabIndex = 77
        Me.lblCodFiscale.Text = "Codice Fiscale"
        '
        'chkNO_PIVA
        '
        Me.chkNO_PIVA.AutoSize = True
        Me.chkNO_PIVA.Location = New System.Drawing.Point(324, 204)
        Me.chkNO_PIVA.Name = "chkNO_PIVA"
        Me.chkNO_PIVA.Size = New System.Drawing.Size(172, 17)
        Me.chkNO_PIVA.TabIndex = 11
        Me.chkNO_PIVA.Text = "L'Azienda non ha la Partita IVA"
        Me.chkNO_PIVA.UseVisualStyleBackColor = True
        '
        'frmDatiAzienda
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 586)
        Me.Controls.Add(Me.chkNO_PIVA)
        Me.Controls.Add(Me.lblCodFiscale)
        Me.Controls.Add(Me.txtCodFiscale)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtPEC)
        Me.Controls.Add(Me.lblPEC)
        Me.Controls.Add(Me.cmdImporta)
        Me.Controls.Add(Me.grbRagioneSociale)
        Me.Controls.Add(Me.grbPeriodo)
        Me.Controls.Add(Me.cmdUscita)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdSalva)
        Me.Controls.Add(Me.txtProvincia)
        Me.Controls.Add(Me.lblProv)
        Me.Controls.Add(Me.lblLocalita)
        Me.Controls.Add(Me.txtLocalita)
        Me.Controls.Add(Me.txtCap)
        Me.Controls.Add(Me.txtIndirizzo)
        Me.Controls.Add(Me.txtPartitaIVA)
        Me.Controls.Add(Me.lblIndirizzo)
        Me.Controls.Add(Me.lblPartitaVA)
        Me.Controls.Add(Me.lblCap)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDatiAzienda"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dati Azienda"
        Me.grbPeriodo.ResumeLayout(False)
        Me.grbPeriodo.PerformLayout()
        Me.grbRagioneSociale.ResumeLayout(False)
        Me.grbRagioneSociale.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdUscita As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmdSalva As System.Windows.Forms.Button
    Friend WithEvents cmdImporta As System.Windows.Forms.Button
    Friend WithEvents lblCap As System.Windows.Forms.Label
    Friend WithEvents lblPartitaVA As System.Windows.Forms.Label
    Friend WithEvents lblIndirizzo As System.Windows.Forms.Label
    Friend WithEvents txtPartitaIVA As System.Windows.Forms.TextBox
    Friend WithEvents txtIndirizzo As System.Windows.Forms.TextBox
    Friend WithEvents txtCap As System.Windows.Forms.TextBox
    Friend WithEvents txtLocalita As System.Windows.Forms.TextBox
    Friend WithEvents lblLocalita As System.Windows.Forms.Label
    Friend WithEvents lblProv As System.Windows.Forms.Label
    Friend WithEvents txtProvincia As System.Windows.Forms.TextBox
    Friend WithEvents grbPeriodo As System.Windows.Forms.GroupBox
    Friend WithEvents lblAnno As System.Windows.Forms.Label
    Friend WithEvents lblMese As System.Windows.Forms.Label
    Friend WithEvents txtAnno As System.Windows.Forms.TextBox
    Friend WithEvents txtMese As System.Windows.Forms.TextBox
    Friend WithEvents txtPosINPGI As System.Windows.Forms.TextBox
    Friend WithEvents lblPosINPGI As System.Windows.Forms.Label
    Friend WithEvents grbRagioneSociale As System.Windows.Forms.GroupBox
    Friend WithEvents txtRagSoc2 As System.Windows.Forms.TextBox
    Friend WithEvents txtRagSoc1 As System.Windows.Forms.TextBox
    Friend WithEvents lblRagSoc1 As System.Windows.Forms.Label
    Friend WithEvents lblRagSoc2 As System.Windows.Forms.Label
    Friend WithEvents txtPEC As System.Windows.Forms.TextBox
    Friend WithEvents lblPEC As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtCodFiscale As System.Windows.Forms.TextBox
    Friend WithEvents lblCodFiscale As System.Windows.Forms.Label
    Friend WithEvents chkNO_PIVA As System.Windows.Forms.CheckBox
End Class
