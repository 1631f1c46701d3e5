<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompensi
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell’editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompensi))
        Me.lblGiornalista = New System.Windows.Forms.Label
        Me.lblNomeGiornalista = New System.Windows.Forms.Label
        Me.grpMensilità = New System.Windows.Forms.GroupBox
        Me.txtImponibile = New System.Windows.Forms.TextBox
        Me.txtCompenso = New System.Windows.Forms.TextBox
        Me.lstPeriodiLavorati = New System.Windows.Forms.ListBox
        Me.lstMesi = New System.Windows.Forms.ListBox
        Me.cmmdAllOut = New System.Windows.Forms.Button
        Me.cmdOut = New System.Windows.Forms.Button
        Me.cmdAllIn = New System.Windows.Forms.Button
        Me.cmdIn = New System.Windows.Forms.Button
        Me.lblPeriodiLavorati = New System.Windows.Forms.Label
        Me.cbbAnno = New System.Windows.Forms.ComboBox
        Me.cbbRegimiPrevidenziali = New System.Windows.Forms.ComboBox
        Me.lblAltriRegimi = New System.Windows.Forms.Label
        Me.chkAssicurato = New System.Windows.Forms.CheckBox
        Me.cbbQualifica = New System.Windows.Forms.ComboBox
        Me.lblQualifica = New System.Windows.Forms.Label
        Me.lblRetribuzione = New System.Windows.Forms.Label
        Me.lblCompenso = New System.Windows.Forms.Label
        Me.cbbAnnoPagamento = New System.Windows.Forms.ComboBox
        Me.cbbMesePagamento = New System.Windows.Forms.ComboBox
        Me.lblPeriodo = New System.Windows.Forms.Label
        Me.lblRiga = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.grpInfortuni = New System.Windows.Forms.GroupBox
        Me.lblTotaleInfortuni = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmmdAllOut_inf = New System.Windows.Forms.Button
        Me.lstPeriodiInfortuni = New System.Windows.Forms.ListBox
        Me.lstOrdinamento_Inf = New System.Windows.Forms.ListBox
        Me.cmdOut_inf = New System.Windows.Forms.Button
        Me.cmdAllIn_inf = New System.Windows.Forms.Button
        Me.txtNmesi_Inf = New System.Windows.Forms.TextBox
        Me.cmdIn_inf = New System.Windows.Forms.Button
        Me.lblMesiInfortuni = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lstMesi_inf = New System.Windows.Forms.ListBox
        Me.cbbAnno_inf = New System.Windows.Forms.ComboBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.grpEventi = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cbbTipoImpiego = New System.Windows.Forms.ComboBox
        Me.dtpFineAnticipata = New System.Windows.Forms.DateTimePicker
        Me.cbbCausaFine = New System.Windows.Forms.ComboBox
        Me.dtpInizioEvento = New System.Windows.Forms.DateTimePicker
        Me.lstEventi = New System.Windows.Forms.ListView
        Me.cmdNuovoEvento = New System.Windows.Forms.Button
        Me.cmdSalvaEvento = New System.Windows.Forms.Button
        Me.cmdAnnullaEvento = New System.Windows.Forms.Button
        Me.cmdEliminaEvento = New System.Windows.Forms.Button
        Me.dtpFineEvento = New System.Windows.Forms.DateTimePicker
        Me.lstOrdinamento = New System.Windows.Forms.ListBox
        Me.cmdCompSucc = New System.Windows.Forms.Button
        Me.cmdCompPrec = New System.Windows.Forms.Button
        Me.cmdAnnulla = New System.Windows.Forms.Button
        Me.cmdNuova = New System.Windows.Forms.Button
        Me.cmdDipPrec = New System.Windows.Forms.Button
        Me.cmdDipSucc = New System.Windows.Forms.Button
        Me.cmdUscita = New System.Windows.Forms.Button
        Me.cmdElimina = New System.Windows.Forms.Button
        Me.cmdSalva = New System.Windows.Forms.Button
        Me.grpMensilità.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.grpInfortuni.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.grpEventi.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblGiornalista
        '
        Me.lblGiornalista.AutoSize = True
        Me.lblGiornalista.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGiornalista.ForeColor = System.Drawing.Color.Black
        Me.lblGiornalista.Location = New System.Drawing.Point(12, 12)
        Me.lblGiornalista.Name = "lblGiornalista"
        Me.lblGiornalista.Size = New System.Drawing.Size(67, 13)
        Me.lblGiornalista.TabIndex = 18
        Me.lblGiornalista.Text = "Giornalista"
        '
        'lblNomeGiornalista
        '
        Me.lblNomeGiornalista.AutoSize = True
        Me.lblNomeGiornalista.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNomeGiornalista.ForeColor = System.Drawing.Color.Blue
        Me.lblNomeGiornalista.Location = New System.Drawing.Point(85, 9)
        Me.lblNomeGiornalista.Name = "lblNomeGiornalista"
        Me.lblNomeGiornalista.Size = New System.Drawing.Size(154, 18)
        Me.lblNomeGiornalista.TabIndex = 19
        Me.lblNomeGiornalista.Text = "Qui apparirà il nome "
        '
        'grpMensilità
        '
        Me.grpMensilità.Controls.Add(Me.txtImponibile)
        Me.grpMensilità.Controls.Add(Me.txtCompenso)
        Me.grpMensilità.Controls.Add(Me.lstPeriodiLavorati)
        Me.grpMensilità.Controls.Add(Me.lstMesi)
        Me.grpMensilità.Controls.Add(Me.cmmdAllOut)
        Me.grpMensilità.Controls.Add(Me.cmdOut)
        Me.grpMensilità.Controls.Add(Me.cmdAllIn)
        Me.grpMensilità.Controls.Add(Me.cmdIn)
        Me.grpMensilità.Controls.Add(Me.lblPeriodiLavorati)
        Me.grpMensilità.Controls.Add(Me.cbbAnno)
        Me.grpMensilità.Controls.Add(Me.cbbRegimiPrevidenziali)
        Me.grpMensilità.Controls.Add(Me.lblAltriRegimi)
        Me.grpMensilità.Controls.Add(Me.chkAssicurato)
        Me.grpMensilità.Controls.Add(Me.cbbQualifica)
        Me.grpMensilità.Controls.Add(Me.lblQualifica)
        Me.grpMensilità.Controls.Add(Me.lblRetribuzione)
        Me.grpMensilità.Controls.Add(Me.lblCompenso)
        Me.grpMensilità.Controls.Add(Me.cbbAnnoPagamento)
        Me.grpMensilità.Controls.Add(Me.cbbMesePagamento)
        Me.grpMensilità.Controls.Add(Me.lblPeriodo)
        Me.grpMensilità.Controls.Add(Me.lblRiga)
        Me.grpMensilità.Location = New System.Drawing.Point(15, 41)
        Me.grpMensilità.Name = "grpMensilità"
        Me.grpMensilità.Size = New System.Drawing.Size(653, 269)
        Me.grpMensilità.TabIndex = 1
        Me.grpMensilità.TabStop = False
        '
        'txtImponibile
        '
        Me.txtImponibile.Location = New System.Drawing.Point(222, 108)
        Me.txtImponibile.MaxLength = 9
        Me.txtImponibile.Name = "txtImponibile"
        Me.txtImponibile.Size = New System.Drawing.Size(98, 20)
        Me.txtImponibile.TabIndex = 3
        Me.txtImponibile.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtCompenso
        '
        Me.txtCompenso.Location = New System.Drawing.Point(222, 76)
        Me.txtCompenso.MaxLength = 9
        Me.txtCompenso.Name = "txtCompenso"
        Me.txtCompenso.Size = New System.Drawing.Size(98, 20)
        Me.txtCompenso.TabIndex = 2
        Me.txtCompenso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lstPeriodiLavorati
        '
        Me.lstPeriodiLavorati.FormattingEnabled = True
        Me.lstPeriodiLavorati.Location = New System.Drawing.Point(506, 66)
        Me.lstPeriodiLavorati.Name = "lstPeriodiLavorati"
        Me.lstPeriodiLavorati.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstPeriodiLavorati.Size = New System.Drawing.Size(90, 160)
        Me.lstPeriodiLavorati.TabIndex = 10
        '
        'lstMesi
        '
        Me.lstMesi.FormattingEnabled = True
        Me.lstMesi.Location = New System.Drawing.Point(361, 67)
        Me.lstMesi.Name = "lstMesi"
        Me.lstMesi.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMesi.Size = New System.Drawing.Size(87, 160)
        Me.lstMesi.TabIndex = 5
        '
        'cmmdAllOut
        '
        Me.cmmdAllOut.Location = New System.Drawing.Point(458, 199)
        Me.cmmdAllOut.Name = "cmmdAllOut"
        Me.cmmdAllOut.Size = New System.Drawing.Size(35, 26)
        Me.cmmdAllOut.TabIndex = 9
        Me.cmmdAllOut.Text = "<<"
        Me.cmmdAllOut.UseVisualStyleBackColor = True
        '
        'cmdOut
        '
        Me.cmdOut.Location = New System.Drawing.Point(458, 168)
        Me.cmdOut.Name = "cmdOut"
        Me.cmdOut.Size = New System.Drawing.Size(35, 26)
        Me.cmdOut.TabIndex = 8
        Me.cmdOut.Text = "<"
        Me.cmdOut.UseVisualStyleBackColor = True
        '
        'cmdAllIn
        '
        Me.cmdAllIn.Location = New System.Drawing.Point(458, 102)
        Me.cmdAllIn.Name = "cmdAllIn"
        Me.cmdAllIn.Size = New System.Drawing.Size(35, 26)
        Me.cmdAllIn.TabIndex = 7
        Me.cmdAllIn.Text = ">>"
        Me.cmdAllIn.UseVisualStyleBackColor = True
        '
        'cmdIn
        '
        Me.cmdIn.Location = New System.Drawing.Point(458, 70)
        Me.cmdIn.Name = "cmdIn"
        Me.cmdIn.Size = New System.Drawing.Size(35, 26)
        Me.cmdIn.TabIndex = 6
        Me.cmdIn.Text = ">"
        Me.cmdIn.UseVisualStyleBackColor = True
        '
        'lblPeriodiLavorati
        '
        Me.lblPeriodiLavorati.AutoSize = True
        Me.lblPeriodiLavorati.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodiLavorati.Location = New System.Drawing.Point(504, 50)
        Me.lblPeriodiLavorati.Name = "lblPeriodiLavorati"
        Me.lblPeriodiLavorati.Size = New System.Drawing.Size(76, 13)
        Me.lblPeriodiLavorati.TabIndex = 16
        Me.lblPeriodiLavorati.Text = "Periodi lavorati"
        '
        'cbbAnno
        '
        Me.cbbAnno.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbAnno.FormattingEnabled = True
        Me.cbbAnno.Items.AddRange(New Object() {""})
        Me.cbbAnno.Location = New System.Drawing.Point(361, 38)
        Me.cbbAnno.Name = "cbbAnno"
        Me.cbbAnno.Size = New System.Drawing.Size(88, 21)
        Me.cbbAnno.TabIndex = 4
        '
        'cbbRegimiPrevidenziali
        '
        Me.cbbRegimiPrevidenziali.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbRegimiPrevidenziali.FormattingEnabled = True
        Me.cbbRegimiPrevidenziali.Location = New System.Drawing.Point(47, 233)
        Me.cbbRegimiPrevidenziali.Name = "cbbRegimiPrevidenziali"
        Me.cbbRegimiPrevidenziali.Size = New System.Drawing.Size(555, 21)
        Me.cbbRegimiPrevidenziali.TabIndex = 13
        '
        'lblAltriRegimi
        '
        Me.lblAltriRegimi.AutoSize = True
        Me.lblAltriRegimi.ForeColor = System.Drawing.Color.Black
        Me.lblAltriRegimi.Location = New System.Drawing.Point(59, 217)
        Me.lblAltriRegimi.Name = "lblAltriRegimi"
        Me.lblAltriRegimi.Size = New System.Drawing.Size(115, 13)
        Me.lblAltriRegimi.TabIndex = 11
        Me.lblAltriRegimi.Text = "Altri regimi previdenziali"
        '
        'chkAssicurato
        '
        Me.chkAssicurato.AutoSize = True
        Me.chkAssicurato.ForeColor = System.Drawing.Color.Black
        Me.chkAssicurato.Location = New System.Drawing.Point(44, 177)
        Me.chkAssicurato.Name = "chkAssicurato"
        Me.chkAssicurato.Size = New System.Drawing.Size(207, 17)
        Me.chkAssicurato.TabIndex = 12
        Me.chkAssicurato.Text = "Assicurato o pensionato c/o altro Ente"
        Me.chkAssicurato.UseVisualStyleBackColor = True
        '
        'cbbQualifica
        '
        Me.cbbQualifica.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbQualifica.FormattingEnabled = True
        Me.cbbQualifica.Items.AddRange(New Object() {""})
        Me.cbbQualifica.Location = New System.Drawing.Point(47, 146)
        Me.cbbQualifica.Name = "cbbQualifica"
        Me.cbbQualifica.Size = New System.Drawing.Size(279, 21)
        Me.cbbQualifica.TabIndex = 11
        '
        'lblQualifica
        '
        Me.lblQualifica.AutoSize = True
        Me.lblQualifica.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQualifica.Location = New System.Drawing.Point(55, 130)
        Me.lblQualifica.Name = "lblQualifica"
        Me.lblQualifica.Size = New System.Drawing.Size(48, 13)
        Me.lblQualifica.TabIndex = 8
        Me.lblQualifica.Text = "Qualifica"
        '
        'lblRetribuzione
        '
        Me.lblRetribuzione.AutoSize = True
        Me.lblRetribuzione.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRetribuzione.Location = New System.Drawing.Point(92, 111)
        Me.lblRetribuzione.Name = "lblRetribuzione"
        Me.lblRetribuzione.Size = New System.Drawing.Size(115, 13)
        Me.lblRetribuzione.TabIndex = 6
        Me.lblRetribuzione.Text = "Retribuzione imponibile"
        '
        'lblCompenso
        '
        Me.lblCompenso.AutoSize = True
        Me.lblCompenso.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompenso.Location = New System.Drawing.Point(92, 82)
        Me.lblCompenso.Name = "lblCompenso"
        Me.lblCompenso.Size = New System.Drawing.Size(111, 13)
        Me.lblCompenso.TabIndex = 4
        Me.lblCompenso.Text = "Compenso corrisposto"
        '
        'cbbAnnoPagamento
        '
        Me.cbbAnnoPagamento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbAnnoPagamento.FormattingEnabled = True
        Me.cbbAnnoPagamento.Items.AddRange(New Object() {""})
        Me.cbbAnnoPagamento.Location = New System.Drawing.Point(95, 38)
        Me.cbbAnnoPagamento.Name = "cbbAnnoPagamento"
        Me.cbbAnnoPagamento.Size = New System.Drawing.Size(70, 21)
        Me.cbbAnnoPagamento.TabIndex = 1
        '
        'cbbMesePagamento
        '
        Me.cbbMesePagamento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbMesePagamento.FormattingEnabled = True
        Me.cbbMesePagamento.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12"})
        Me.cbbMesePagamento.Location = New System.Drawing.Point(41, 38)
        Me.cbbMesePagamento.Name = "cbbMesePagamento"
        Me.cbbMesePagamento.Size = New System.Drawing.Size(48, 21)
        Me.cbbMesePagamento.TabIndex = 0
        '
        'lblPeriodo
        '
        Me.lblPeriodo.AutoSize = True
        Me.lblPeriodo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPeriodo.Location = New System.Drawing.Point(44, 21)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(110, 13)
        Me.lblPeriodo.TabIndex = 1
        Me.lblPeriodo.Text = "Periodo di pagamento"
        '
        'lblRiga
        '
        Me.lblRiga.AutoSize = True
        Me.lblRiga.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRiga.ForeColor = System.Drawing.Color.Blue
        Me.lblRiga.Location = New System.Drawing.Point(27, 0)
        Me.lblRiga.Name = "lblRiga"
        Me.lblRiga.Size = New System.Drawing.Size(271, 13)
        Me.lblRiga.TabIndex = 0
        Me.lblRiga.Text = "Qui apparirà il numero della riga di retribuzione"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(18, 316)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(650, 249)
        Me.TabControl1.TabIndex = 17
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.grpInfortuni)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(642, 223)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Contributo assicurazione infortuni"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'grpInfortuni
        '
        Me.grpInfortuni.Controls.Add(Me.lblTotaleInfortuni)
        Me.grpInfortuni.Controls.Add(Me.Label2)
        Me.grpInfortuni.Controls.Add(Me.cmmdAllOut_inf)
        Me.grpInfortuni.Controls.Add(Me.lstPeriodiInfortuni)
        Me.grpInfortuni.Controls.Add(Me.lstOrdinamento_Inf)
        Me.grpInfortuni.Controls.Add(Me.cmdOut_inf)
        Me.grpInfortuni.Controls.Add(Me.cmdAllIn_inf)
        Me.grpInfortuni.Controls.Add(Me.txtNmesi_Inf)
        Me.grpInfortuni.Controls.Add(Me.cmdIn_inf)
        Me.grpInfortuni.Controls.Add(Me.lblMesiInfortuni)
        Me.grpInfortuni.Controls.Add(Me.Label1)
        Me.grpInfortuni.Controls.Add(Me.lstMesi_inf)
        Me.grpInfortuni.Controls.Add(Me.cbbAnno_inf)
        Me.grpInfortuni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpInfortuni.Location = New System.Drawing.Point(0, 0)
        Me.grpInfortuni.Name = "grpInfortuni"
        Me.grpInfortuni.Size = New System.Drawing.Size(592, 218)
        Me.grpInfortuni.TabIndex = 44
        Me.grpInfortuni.TabStop = False
        '
        'lblTotaleInfortuni
        '
        Me.lblTotaleInfortuni.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTotaleInfortuni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotaleInfortuni.ForeColor = System.Drawing.Color.DimGray
        Me.lblTotaleInfortuni.Location = New System.Drawing.Point(173, 109)
        Me.lblTotaleInfortuni.Name = "lblTotaleInfortuni"
        Me.lblTotaleInfortuni.Size = New System.Drawing.Size(95, 18)
        Me.lblTotaleInfortuni.TabIndex = 40
        Me.lblTotaleInfortuni.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(453, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 13)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Periodi assicurati"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmmdAllOut_inf
        '
        Me.cmmdAllOut_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmmdAllOut_inf.Location = New System.Drawing.Point(396, 178)
        Me.cmmdAllOut_inf.Name = "cmmdAllOut_inf"
        Me.cmmdAllOut_inf.Size = New System.Drawing.Size(35, 26)
        Me.cmmdAllOut_inf.TabIndex = 38
        Me.cmmdAllOut_inf.Text = "<<"
        Me.cmmdAllOut_inf.UseVisualStyleBackColor = True
        '
        'lstPeriodiInfortuni
        '
        Me.lstPeriodiInfortuni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstPeriodiInfortuni.FormattingEnabled = True
        Me.lstPeriodiInfortuni.Location = New System.Drawing.Point(455, 44)
        Me.lstPeriodiInfortuni.Name = "lstPeriodiInfortuni"
        Me.lstPeriodiInfortuni.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstPeriodiInfortuni.Size = New System.Drawing.Size(90, 160)
        Me.lstPeriodiInfortuni.TabIndex = 41
        '
        'lstOrdinamento_Inf
        '
        Me.lstOrdinamento_Inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstOrdinamento_Inf.FormattingEnabled = True
        Me.lstOrdinamento_Inf.Location = New System.Drawing.Point(56, 29)
        Me.lstOrdinamento_Inf.Name = "lstOrdinamento_Inf"
        Me.lstOrdinamento_Inf.Size = New System.Drawing.Size(120, 30)
        Me.lstOrdinamento_Inf.Sorted = True
        Me.lstOrdinamento_Inf.TabIndex = 43
        Me.lstOrdinamento_Inf.Visible = False
        '
        'cmdOut_inf
        '
        Me.cmdOut_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOut_inf.Location = New System.Drawing.Point(396, 146)
        Me.cmdOut_inf.Name = "cmdOut_inf"
        Me.cmdOut_inf.Size = New System.Drawing.Size(35, 26)
        Me.cmdOut_inf.TabIndex = 37
        Me.cmdOut_inf.Text = "<"
        Me.cmdOut_inf.UseVisualStyleBackColor = True
        '
        'cmdAllIn_inf
        '
        Me.cmdAllIn_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAllIn_inf.Location = New System.Drawing.Point(396, 76)
        Me.cmdAllIn_inf.Name = "cmdAllIn_inf"
        Me.cmdAllIn_inf.Size = New System.Drawing.Size(35, 26)
        Me.cmdAllIn_inf.TabIndex = 36
        Me.cmdAllIn_inf.Text = ">>"
        Me.cmdAllIn_inf.UseVisualStyleBackColor = True
        '
        'txtNmesi_Inf
        '
        Me.txtNmesi_Inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNmesi_Inf.Location = New System.Drawing.Point(71, 109)
        Me.txtNmesi_Inf.MaxLength = 2
        Me.txtNmesi_Inf.Name = "txtNmesi_Inf"
        Me.txtNmesi_Inf.Size = New System.Drawing.Size(27, 20)
        Me.txtNmesi_Inf.TabIndex = 31
        Me.txtNmesi_Inf.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cmdIn_inf
        '
        Me.cmdIn_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdIn_inf.Location = New System.Drawing.Point(396, 44)
        Me.cmdIn_inf.Name = "cmdIn_inf"
        Me.cmdIn_inf.Size = New System.Drawing.Size(35, 26)
        Me.cmdIn_inf.TabIndex = 35
        Me.cmdIn_inf.Text = ">"
        Me.cmdIn_inf.UseVisualStyleBackColor = True
        '
        'lblMesiInfortuni
        '
        Me.lblMesiInfortuni.AutoSize = True
        Me.lblMesiInfortuni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMesiInfortuni.Location = New System.Drawing.Point(21, 112)
        Me.lblMesiInfortuni.Name = "lblMesiInfortuni"
        Me.lblMesiInfortuni.Size = New System.Drawing.Size(45, 13)
        Me.lblMesiInfortuni.TabIndex = 34
        Me.lblMesiInfortuni.Text = "N. mesi "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(130, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 39
        Me.Label1.Text = "Valore"
        '
        'lstMesi_inf
        '
        Me.lstMesi_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMesi_inf.FormattingEnabled = True
        Me.lstMesi_inf.Location = New System.Drawing.Point(288, 48)
        Me.lstMesi_inf.Name = "lstMesi_inf"
        Me.lstMesi_inf.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstMesi_inf.Size = New System.Drawing.Size(87, 160)
        Me.lstMesi_inf.TabIndex = 33
        '
        'cbbAnno_inf
        '
        Me.cbbAnno_inf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbAnno_inf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbbAnno_inf.FormattingEnabled = True
        Me.cbbAnno_inf.Location = New System.Drawing.Point(288, 20)
        Me.cbbAnno_inf.Name = "cbbAnno_inf"
        Me.cbbAnno_inf.Size = New System.Drawing.Size(88, 21)
        Me.cbbAnno_inf.TabIndex = 32
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.grpEventi)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(642, 223)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Contratti di collaborazione"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'grpEventi
        '
        Me.grpEventi.Controls.Add(Me.Label7)
        Me.grpEventi.Controls.Add(Me.Label6)
        Me.grpEventi.Controls.Add(Me.Label5)
        Me.grpEventi.Controls.Add(Me.Label4)
        Me.grpEventi.Controls.Add(Me.Label3)
        Me.grpEventi.Controls.Add(Me.cbbTipoImpiego)
        Me.grpEventi.Controls.Add(Me.dtpFineAnticipata)
        Me.grpEventi.Controls.Add(Me.cbbCausaFine)
        Me.grpEventi.Controls.Add(Me.dtpInizioEvento)
        Me.grpEventi.Controls.Add(Me.lstEventi)
        Me.grpEventi.Controls.Add(Me.cmdNuovoEvento)
        Me.grpEventi.Controls.Add(Me.cmdSalvaEvento)
        Me.grpEventi.Controls.Add(Me.cmdAnnullaEvento)
        Me.grpEventi.Controls.Add(Me.cmdEliminaEvento)
        Me.grpEventi.Controls.Add(Me.dtpFineEvento)
        Me.grpEventi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpEventi.Location = New System.Drawing.Point(0, 0)
        Me.grpEventi.Name = "grpEventi"
        Me.grpEventi.Size = New System.Drawing.Size(636, 220)
        Me.grpEventi.TabIndex = 9
        Me.grpEventi.TabStop = False
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label7.Location = New System.Drawing.Point(435, 9)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(165, 20)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Causa fine"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label6.Location = New System.Drawing.Point(335, 9)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 20)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Fine anticipata"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(235, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 20)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Fine contratto"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(135, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Inizio contratto"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(6, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 20)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Tipo impiego"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbbTipoImpiego
        '
        Me.cbbTipoImpiego.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbTipoImpiego.FormattingEnabled = True
        Me.cbbTipoImpiego.Items.AddRange(New Object() {"Tempo determinato", "Tempo indeterminato"})
        Me.cbbTipoImpiego.Location = New System.Drawing.Point(8, 142)
        Me.cbbTipoImpiego.Name = "cbbTipoImpiego"
        Me.cbbTipoImpiego.Size = New System.Drawing.Size(127, 21)
        Me.cbbTipoImpiego.TabIndex = 0
        '
        'dtpFineAnticipata
        '
        Me.dtpFineAnticipata.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFineAnticipata.Location = New System.Drawing.Point(337, 142)
        Me.dtpFineAnticipata.Name = "dtpFineAnticipata"
        Me.dtpFineAnticipata.ShowCheckBox = True
        Me.dtpFineAnticipata.Size = New System.Drawing.Size(96, 20)
        Me.dtpFineAnticipata.TabIndex = 3
        '
        'cbbCausaFine
        '
        Me.cbbCausaFine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbCausaFine.FormattingEnabled = True
        Me.cbbCausaFine.Location = New System.Drawing.Point(437, 142)
        Me.cbbCausaFine.Name = "cbbCausaFine"
        Me.cbbCausaFine.Size = New System.Drawing.Size(165, 21)
        Me.cbbCausaFine.TabIndex = 4
        '
        'dtpInizioEvento
        '
        Me.dtpInizioEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpInizioEvento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpInizioEvento.Location = New System.Drawing.Point(139, 142)
        Me.dtpInizioEvento.Name = "dtpInizioEvento"
        Me.dtpInizioEvento.Size = New System.Drawing.Size(96, 20)
        Me.dtpInizioEvento.TabIndex = 1
        '
        'lstEventi
        '
        Me.lstEventi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstEventi.Location = New System.Drawing.Point(6, 30)
        Me.lstEventi.Name = "lstEventi"
        Me.lstEventi.Size = New System.Drawing.Size(621, 102)
        Me.lstEventi.TabIndex = 8
        Me.lstEventi.UseCompatibleStateImageBehavior = False
        '
        'cmdNuovoEvento
        '
        Me.cmdNuovoEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNuovoEvento.Location = New System.Drawing.Point(153, 191)
        Me.cmdNuovoEvento.Name = "cmdNuovoEvento"
        Me.cmdNuovoEvento.Size = New System.Drawing.Size(80, 22)
        Me.cmdNuovoEvento.TabIndex = 5
        Me.cmdNuovoEvento.Text = "Nuovo"
        Me.cmdNuovoEvento.UseVisualStyleBackColor = True
        '
        'cmdSalvaEvento
        '
        Me.cmdSalvaEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSalvaEvento.Location = New System.Drawing.Point(404, 191)
        Me.cmdSalvaEvento.Name = "cmdSalvaEvento"
        Me.cmdSalvaEvento.Size = New System.Drawing.Size(75, 23)
        Me.cmdSalvaEvento.TabIndex = 8
        Me.cmdSalvaEvento.Text = "Salva"
        Me.cmdSalvaEvento.UseVisualStyleBackColor = True
        '
        'cmdAnnullaEvento
        '
        Me.cmdAnnullaEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnnullaEvento.Location = New System.Drawing.Point(239, 191)
        Me.cmdAnnullaEvento.Name = "cmdAnnullaEvento"
        Me.cmdAnnullaEvento.Size = New System.Drawing.Size(75, 23)
        Me.cmdAnnullaEvento.TabIndex = 6
        Me.cmdAnnullaEvento.Text = "Annulla"
        Me.cmdAnnullaEvento.UseVisualStyleBackColor = True
        '
        'cmdEliminaEvento
        '
        Me.cmdEliminaEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEliminaEvento.Location = New System.Drawing.Point(320, 191)
        Me.cmdEliminaEvento.Name = "cmdEliminaEvento"
        Me.cmdEliminaEvento.Size = New System.Drawing.Size(75, 23)
        Me.cmdEliminaEvento.TabIndex = 7
        Me.cmdEliminaEvento.Text = "Elimina"
        Me.cmdEliminaEvento.UseVisualStyleBackColor = True
        '
        'dtpFineEvento
        '
        Me.dtpFineEvento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpFineEvento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFineEvento.Location = New System.Drawing.Point(238, 142)
        Me.dtpFineEvento.Name = "dtpFineEvento"
        Me.dtpFineEvento.ShowCheckBox = True
        Me.dtpFineEvento.Size = New System.Drawing.Size(96, 20)
        Me.dtpFineEvento.TabIndex = 2
        '
        'lstOrdinamento
        '
        Me.lstOrdinamento.FormattingEnabled = True
        Me.lstOrdinamento.Location = New System.Drawing.Point(499, 9)
        Me.lstOrdinamento.Name = "lstOrdinamento"
        Me.lstOrdinamento.Size = New System.Drawing.Size(90, 30)
        Me.lstOrdinamento.Sorted = True
        Me.lstOrdinamento.TabIndex = 17
        Me.lstOrdinamento.Visible = False
        '
        'cmdCompSucc
        '
        Me.cmdCompSucc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCompSucc.Image = My.Resources.Resources.iconEuro
        Me.cmdCompSucc.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCompSucc.Location = New System.Drawing.Point(143, 630)
        Me.cmdCompSucc.Name = "cmdCompSucc"
        Me.cmdCompSucc.Size = New System.Drawing.Size(114, 38)
        Me.cmdCompSucc.TabIndex = 19
        Me.cmdCompSucc.Text = "Comp. Successivo"
        Me.cmdCompSucc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCompSucc.UseVisualStyleBackColor = True
        '
        'cmdCompPrec
        '
        Me.cmdCompPrec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCompPrec.Image = My.Resources.Resources.iconEuro
        Me.cmdCompPrec.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdCompPrec.Location = New System.Drawing.Point(20, 630)
        Me.cmdCompPrec.Name = "cmdCompPrec"
        Me.cmdCompPrec.Size = New System.Drawing.Size(114, 38)
        Me.cmdCompPrec.TabIndex = 18
        Me.cmdCompPrec.Text = "Comp. precedente"
        Me.cmdCompPrec.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdCompPrec.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnnulla.Image = CType(resources.GetObject("cmdAnnulla.Image"), System.Drawing.Image)
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdAnnulla.Location = New System.Drawing.Point(347, 573)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(114, 38)
        Me.cmdAnnulla.TabIndex = 15
        Me.cmdAnnulla.Text = "Annulla"
        Me.cmdAnnulla.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'cmdNuova
        '
        Me.cmdNuova.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNuova.Image = CType(resources.GetObject("cmdNuova.Image"), System.Drawing.Image)
        Me.cmdNuova.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdNuova.Location = New System.Drawing.Point(20, 573)
        Me.cmdNuova.Name = "cmdNuova"
        Me.cmdNuova.Size = New System.Drawing.Size(114, 38)
        Me.cmdNuova.TabIndex = 16
        Me.cmdNuova.Text = "Nuovo"
        Me.cmdNuova.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdNuova.UseVisualStyleBackColor = True
        '
        'cmdDipPrec
        '
        Me.cmdDipPrec.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDipPrec.Image = CType(resources.GetObject("cmdDipPrec.Image"), System.Drawing.Image)
        Me.cmdDipPrec.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDipPrec.Location = New System.Drawing.Point(266, 630)
        Me.cmdDipPrec.Name = "cmdDipPrec"
        Me.cmdDipPrec.Size = New System.Drawing.Size(114, 38)
        Me.cmdDipPrec.TabIndex = 20
        Me.cmdDipPrec.Text = "Dip. precedente"
        Me.cmdDipPrec.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDipPrec.UseVisualStyleBackColor = True
        '
        'cmdDipSucc
        '
        Me.cmdDipSucc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDipSucc.Image = CType(resources.GetObject("cmdDipSucc.Image"), System.Drawing.Image)
        Me.cmdDipSucc.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdDipSucc.Location = New System.Drawing.Point(389, 630)
        Me.cmdDipSucc.Name = "cmdDipSucc"
        Me.cmdDipSucc.Size = New System.Drawing.Size(114, 38)
        Me.cmdDipSucc.TabIndex = 21
        Me.cmdDipSucc.Text = "Dip. Successivo"
        Me.cmdDipSucc.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdDipSucc.UseVisualStyleBackColor = True
        '
        'cmdUscita
        '
        Me.cmdUscita.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUscita.Image = CType(resources.GetObject("cmdUscita.Image"), System.Drawing.Image)
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(512, 630)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 22
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'cmdElimina
        '
        Me.cmdElimina.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdElimina.Image = CType(resources.GetObject("cmdElimina.Image"), System.Drawing.Image)
        Me.cmdElimina.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdElimina.Location = New System.Drawing.Point(512, 573)
        Me.cmdElimina.Name = "cmdElimina"
        Me.cmdElimina.Size = New System.Drawing.Size(114, 38)
        Me.cmdElimina.TabIndex = 17
        Me.cmdElimina.Text = "Elimina"
        Me.cmdElimina.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdElimina.UseVisualStyleBackColor = True
        '
        'cmdSalva
        '
        Me.cmdSalva.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSalva.Image = CType(resources.GetObject("cmdSalva.Image"), System.Drawing.Image)
        Me.cmdSalva.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdSalva.Location = New System.Drawing.Point(184, 573)
        Me.cmdSalva.Name = "cmdSalva"
        Me.cmdSalva.Size = New System.Drawing.Size(114, 38)
        Me.cmdSalva.TabIndex = 14
        Me.cmdSalva.Text = "Salva"
        Me.cmdSalva.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSalva.UseVisualStyleBackColor = True
        '
        'frmCompensi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 677)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.lstOrdinamento)
        Me.Controls.Add(Me.cmdCompSucc)
        Me.Controls.Add(Me.cmdCompPrec)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdNuova)
        Me.Controls.Add(Me.cmdDipPrec)
        Me.Controls.Add(Me.cmdDipSucc)
        Me.Controls.Add(Me.cmdUscita)
        Me.Controls.Add(Me.cmdElimina)
        Me.Controls.Add(Me.cmdSalva)
        Me.Controls.Add(Me.grpMensilità)
        Me.Controls.Add(Me.lblNomeGiornalista)
        Me.Controls.Add(Me.lblGiornalista)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompensi"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Compensi"
        Me.grpMensilità.ResumeLayout(False)
        Me.grpMensilità.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.grpInfortuni.ResumeLayout(False)
        Me.grpInfortuni.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.grpEventi.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblGiornalista As System.Windows.Forms.Label
    Friend WithEvents lblNomeGiornalista As System.Windows.Forms.Label
    Friend WithEvents grpMensilità As System.Windows.Forms.GroupBox
    Friend WithEvents lstMesi As System.Windows.Forms.ListBox
    Friend WithEvents cmmdAllOut As System.Windows.Forms.Button
    Friend WithEvents cmdOut As System.Windows.Forms.Button
    Friend WithEvents cmdAllIn As System.Windows.Forms.Button
    Friend WithEvents cmdIn As System.Windows.Forms.Button
    Friend WithEvents lblPeriodiLavorati As System.Windows.Forms.Label
    Friend WithEvents cbbAnno As System.Windows.Forms.ComboBox
    Friend WithEvents lblAltriRegimi As System.Windows.Forms.Label
    Friend WithEvents lblQualifica As System.Windows.Forms.Label
    Friend WithEvents lblRetribuzione As System.Windows.Forms.Label
    Friend WithEvents lblCompenso As System.Windows.Forms.Label
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents lblRiga As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents grpInfortuni As System.Windows.Forms.GroupBox
    Friend WithEvents lblTotaleInfortuni As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmmdAllOut_inf As System.Windows.Forms.Button
    Friend WithEvents lstOrdinamento_Inf As System.Windows.Forms.ListBox
    Friend WithEvents cmdOut_inf As System.Windows.Forms.Button
    Friend WithEvents cmdAllIn_inf As System.Windows.Forms.Button
    Friend WithEvents cmdIn_inf As System.Windows.Forms.Button
    Friend WithEvents lblMesiInfortuni As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstMesi_inf As System.Windows.Forms.ListBox
    Friend WithEvents cbbAnno_inf As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents grpEventi As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbbTipoImpiego As System.Windows.Forms.ComboBox
    Friend WithEvents dtpFineAnticipata As System.Windows.Forms.DateTimePicker
    Friend WithEvents cbbCausaFine As System.Windows.Forms.ComboBox
    Friend WithEvents dtpInizioEvento As System.Windows.Forms.DateTimePicker
    Friend WithEvents lstEventi As System.Windows.Forms.ListView
    Friend WithEvents cmdNuovoEvento As System.Windows.Forms.Button
    Friend WithEvents cmdSalvaEvento As System.Windows.Forms.Button
    Friend WithEvents cmdAnnullaEvento As System.Windows.Forms.Button
    Friend WithEvents cmdEliminaEvento As System.Windows.Forms.Button
    Friend WithEvents dtpFineEvento As System.Windows.Forms.DateTimePicker
    Friend WithEvents lstOrdinamento As System.Windows.Forms.ListBox
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmdNuova As System.Windows.Forms.Button
    Friend WithEvents cmdDipPrec As System.Windows.Forms.Button
    Friend WithEvents cmdDipSucc As System.Windows.Forms.Button
    Friend WithEvents cmdUscita As System.Windows.Forms.Button
    Friend WithEvents cmdElimina As System.Windows.Forms.Button
    Friend WithEvents cmdSalva As System.Windows.Forms.Button

End Class
