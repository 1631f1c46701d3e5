<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ShowForm writes all six fields on every call, before Stampa() runs, and they keep their
    ''' values on the instance after the dialog returns.
    ''' </summary>
    Dim iCategoriaStampa As Integer
    Dim sPeriodo As String
    ''' <summary>
    ''' This starts as an empty DataTable, so a type 5 call on a fresh instance finds an empty table
    ''' rather than Nothing. It only becomes Nothing after a type 4, 6, 7 or 8 call that omits
    ''' objDipendenti.
    ''' </summary>
    Dim objRefDtStampa As New DataTable
    Dim strTitoloGriglia As String
    ''' <summary>
    ''' This is 0 when ShowForm's optional lIDDipendente argument is omitted, and so is
    ''' IdRichiestaL17820 for its own argument.
    ''' </summary>
    Dim IdDipendente As Long
    Dim IdRichiestaL17820 As Integer

    ''' <summary>
    ''' The designer gives every option the caption RadioButton1, so the form needs ShowForm to set
    ''' real captions before it is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' InitializeComponent never assigns components, so the Nothing check is what lets this
        ' step pass without failing.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WBAnteprima = New System.Windows.Forms.WebBrowser
        Me.cmdStampa = New System.Windows.Forms.Button
        Me.cmdChiudi = New System.Windows.Forms.Button
        Me.opbStampa1 = New System.Windows.Forms.RadioButton
        Me.opbStampa2 = New System.Windows.Forms.RadioButton
        Me.opbStampa3 = New System.Windows.Forms.RadioButton
        Me.FRAoption = New System.Windows.Forms.GroupBox
        Me.opbStampa8 = New System.Windows.Forms.RadioButton
        Me.opbStampa7 = New System.Windows.Forms.RadioButton
        Me.opbStampa6 = New System.Windows.Forms.RadioButton
        Me.opbStampa5 = New System.Windows.Forms.RadioButton
        Me.opbStampa4 = New System.Windows.Forms.RadioButton
        Me.chkPDF = New System.Windows.Forms.CheckBox
        Me.FRAoption.SuspendLayout()
        Me.SuspendLayout()
        '
        'WBAnteprima
        '
        Me.WBAnteprima.Location = New System.Drawing.Point(12, 78)
        Me.WBAnteprima.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WBAnteprima.Name = "WBAnteprima"
        Me.WBAnteprima.Size = New System.Drawing.Size(1010, 584)
        Me.WBAnteprima.TabIndex = 0
        '
        'cmdStampa
        '
        Me.cmdStampa.Image = Global.NORLEBEX.My.Resources.Resources.print_icon
        Me.cmdStampa.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdStampa.Location = New System.Drawing.Point(385, 685)
        Me.cmdStampa.Name = "cmdStampa"
        Me.cmdStampa.Size = New System.Drawing.Size(114, 38)
        Me.cmdStampa.TabIndex = 73
        Me.cmdStampa.Text = "Stampa"
        Me.cmdStampa.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStampa.UseVisualStyleBackColor = True
        '
        'cmdChiudi
        '
        Me.cmdChiudi.Image = Global.NORLEBEX.My.Resources.Resources.v_ico_exit
        Me.cmdChiudi.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdChiudi.Location = New System.Drawing.Point(525, 685)
        Me.cmdChiudi.Name = "cmdChiudi"
        Me.cmdChiudi.Size = New System.Drawing.Size(114, 38)
        Me.cmdChiudi.TabIndex = 74
        Me.cmdChiudi.Text = "Chiudi"
        Me.cmdChiudi.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdChiudi.UseVisualStyleBackColor = True
        '
        'opbStampa1
        '
        Me.opbStampa1.AutoSize = True
        Me.opbStampa1.Checked = True
        Me.opbStampa1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa1.Location = New System.Drawing.Point(15, 25)
        Me.opbStampa1.Name = "opbStampa1"
        Me.opbStampa1.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa1.TabIndex = 0
        Me.opbStampa1.TabStop = True
        Me.opbStampa1.Text = "RadioButton1"
        Me.opbStampa1.UseVisualStyleBackColor = True
        '
        'opbStampa2
        '
        Me.opbStampa2.AutoSize = True
        Me.opbStampa2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa2.Location = New System.Drawing.Point(148, 25)
        Me.opbStampa2.Name = "opbStampa2"
        Me.opbStampa2.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa2.TabIndex = 1
        Me.opbStampa2.Text = "RadioButton1"
        Me.opbStampa2.UseVisualStyleBackColor = True
        '
        'opbStampa3
        '
        Me.opbStampa3.AutoSize = True
        Me.opbStampa3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa3.Location = New System.Drawing.Point(284, 25)
        Me.opbStampa3.Name = "opbStampa3"
        Me.opbStampa3.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa3.TabIndex = 2
        Me.opbStampa3.Text = "RadioButton1"
        Me.opbStampa3.UseVisualStyleBackColor = True
        '
        'FRAoption
        '
        Me.FRAoption.Controls.Add(Me.opbStampa8)
        Me.FRAoption.Controls.Add(Me.opbStampa7)
        Me.FRAoption.Controls.Add(Me.opbStampa6)
        Me.FRAoption.Controls.Add(Me.opbStampa5)
        Me.FRAoption.Controls.Add(Me.opbStampa4)
        Me.FRAoption.Controls.Add(Me.opbStampa3)
        Me.FRAoption.Controls.Add(Me.opbStampa2)
        Me.FRAoption.Controls.Add(Me.opbStampa1)
        Me.FRAoption.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FRAoption.Location = New System.Drawing.Point(15, 12)
        Me.FRAoption.Name = "FRAoption"
        Me.FRAoption.Size = New System.Drawing.Size(1007, 60)
        Me.FRAoption.TabIndex = 75
        Me.FRAoption.TabStop = False
        '
        'opbStampa8
        '
        Me.opbStampa8.AutoSize = True
        Me.opbStampa8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa8.Location = New System.Drawing.Point(902, 25)
        Me.opbStampa8.Name = "opbStampa8"
        Me.opbStampa8.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa8.TabIndex = 7
        Me.opbStampa8.TabStop = True
        Me.opbStampa8.Text = "RadioButton1"
        Me.opbStampa8.UseVisualStyleBackColor = True
        '
        'opbStampa7
        '
        Me.opbStampa7.AutoSize = True
        Me.opbStampa7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa7.Location = New System.Drawing.Point(805, 25)
        Me.opbStampa7.Name = "opbStampa7"
        Me.opbStampa7.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa7.TabIndex = 6
        Me.opbStampa7.Text = "RadioButton1"
        Me.opbStampa7.UseVisualStyleBackColor = True
        '
        'opbStampa6
        '
        Me.opbStampa6.AutoSize = True
        Me.opbStampa6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa6.Location = New System.Drawing.Point(709, 25)
        Me.opbStampa6.Name = "opbStampa6"
        Me.opbStampa6.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa6.TabIndex = 5
        Me.opbStampa6.Text = "RadioButton1"
        Me.opbStampa6.UseVisualStyleBackColor = True
        '
        'opbStampa5
        '
        Me.opbStampa5.AutoSize = True
        Me.opbStampa5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa5.Location = New System.Drawing.Point(604, 25)
        Me.opbStampa5.Name = "opbStampa5"
        Me.opbStampa5.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa5.TabIndex = 4
        Me.opbStampa5.Text = "RadioButton1"
        Me.opbStampa5.UseVisualStyleBackColor = True
        '
        'opbStampa4
        '
        Me.opbStampa4.AutoSize = True
        Me.opbStampa4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.opbStampa4.Location = New System.Drawing.Point(435, 25)
        Me.opbStampa4.Name = "opbStampa4"
        Me.opbStampa4.Size = New System.Drawing.Size(90, 17)
        Me.opbStampa4.TabIndex = 3
        Me.opbStampa4.Text = "RadioButton1"
        Me.opbStampa4.UseVisualStyleBackColor = True
        '
        'chkPDF
        '
        Me.chkPDF.AutoSize = True
        Me.chkPDF.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkPDF.Location = New System.Drawing.Point(281, 694)
        Me.chkPDF.Name = "chkPDF"
        Me.chkPDF.Size = New System.Drawing.Size(85, 17)
        Me.chkPDF.TabIndex = 76
        Me.chkPDF.Text = "Genera PDF"
        Me.chkPDF.UseVisualStyleBackColor = True
        '
        'frmStampe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1028, 735)
        Me.Controls.Add(Me.chkPDF)
        Me.Controls.Add(Me.FRAoption)
        Me.Controls.Add(Me.cmdChiudi)
        Me.Controls.Add(Me.cmdStampa)
        Me.Controls.Add(Me.WBAnteprima)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStampe"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stampe"
        Me.FRAoption.ResumeLayout(False)
        Me.FRAoption.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WBAnteprima As System.Windows.Forms.WebBrowser
    Friend WithEvents cmdStampa As System.Windows.Forms.Button
    Friend WithEvents cmdChiudi As System.Windows.Forms.Button
    ''' <summary>
    ''' All eight options sit in FRAoption, so checking one unchecks the others in that group.
    ''' </summary>
    Friend WithEvents opbStampa1 As System.Windows.Forms.RadioButton
    Friend WithEvents opbStampa2 As System.Windows.Forms.RadioButton
    Friend WithEvents opbStampa3 As System.Windows.Forms.RadioButton
    Friend WithEvents FRAoption As System.Windows.Forms.GroupBox
    Friend WithEvents opbStampa4 As System.Windows.Forms.RadioButton
    Friend WithEvents opbStampa6 As System.Windows.Forms.RadioButton
    Friend WithEvents opbStampa5 As System.Windows.Forms.RadioButton
    Friend WithEvents opbStampa7 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' ShowForm never changes this box, so on a reused instance it keeps whatever the user last
    ''' set.
    ''' </summary>
    Friend WithEvents chkPDF As System.Windows.Forms.CheckBox
    Friend WithEvents opbStampa8 As System.Windows.Forms.RadioButton

    ''''
    ' Metodo per invocazione form
    '
    '   input:  iTipoStampa:    1 Giornalisti dipendenti
    '                           2 Giornalisti parasabordinati
    '                           3 Casagit
    ''''
    Public Sub ShowForm(ByVal iTipoStampa As Integer, ByVal sComboPeriodo As String, Optional ByVal objDipendenti As DataTable = Nothing, Optional ByVal sTitoloGriglia As String = "", Optional ByVal lIDDipendente As Long = 0, Optional ByVal lIDRichiesatL17820 As Integer = 0)

        ' For example, ShowForm(2, "mese") stores 2 and "MESE", captions the frame Giornalisti
        ' Parasubordinati, and shows only options 1 to 3.
        iCategoriaStampa = iTipoStampa
        ' The period is stored upper-cased.
        sPeriodo = UCase(sComboPeriodo)
        strTitoloGriglia = sTitoloGriglia
        IdDipendente = lIDDipendente
        IdRichiestaL17820 = lIDRichiesatL17820

        ' This is reset on every call because types 4 to 13 hide the frame.
        FRAoption.Visible = True
        ' A type outside 1 to 13 leaves the option texts as set by the designer or an earlier
        ' call.
        If iTipoStampa = 1 Then

            ' Type 1 always shows options 1 to 5, and options 6 to 8 only under IsAziendaRai.
            FRAoption.Text = "Giornalisti Dipendenti"
            opbStampa1.Text = "Denuncia Aziendale"
            opbStampa2.Text = "Dettaglio Retribuzioni"
            opbStampa3.Text = "Riepilogo Pagamenti F24"
            opbStampa4.Text = "Conguaglio Contr. Aggiuntivo"
            ' These options are shown again explicitly because types 2 and 3 hide them on the same
            ' instance.
            opbStampa3.Visible = True
            opbStampa4.Visible = True

            ' With IsAziendaRai, four difference reports appear; otherwise one option remains.
            If IsAziendaRai() Then
                opbStampa5.Text = "Diff. Retribuzioni"
                opbStampa6.Text = "Diff. Infortuni"
                opbStampa7.Text = "Diff. F. Pereq."
                opbStampa8.Text = "Diff. L.190/14"
                opbStampa5.Visible = True
                opbStampa6.Visible = True
                opbStampa7.Visible = True
                opbStampa8.Visible = True
            Else
                ' Option 5 carries a different report caption in each branch, so what the first
                ' option group's fifth choice means depends on IsAziendaRai.
                opbStampa5.Text = "Integrazioni salariali"
                opbStampa5.Visible = True
                opbStampa6.Visible = False
                opbStampa7.Visible = False
                opbStampa8.Visible = False
            End If

        ElseIf iTipoStampa = 2 Then

            FRAoption.Text = "Giornalisti Parasubordinati"
            opbStampa1.Text = "Denuncia Aziendale"
            opbStampa2.Text = "Dettaglio Compensi"
            opbStampa3.Text = "Riepilogo Pagamenti F24"
            opbStampa3.Visible = True
            ' Options 1 and 2 need no Visible line here because no branch ever hides them.
            opbStampa4.Visible = False
            opbStampa5.Visible = False
            opbStampa6.Visible = False
            opbStampa7.Visible = False
            opbStampa8.Visible = False

        ElseIf iTipoStampa = 3 Then

            FRAoption.Text = "Casagit"
            opbStampa1.Text = "Denuncia Aziendale"
            opbStampa2.Text = "Dettaglio Retribuzioni"
            ' Type 3 leaves only the first two options visible.
            opbStampa3.Visible = False
            opbStampa4.Visible = False
            opbStampa5.Visible = False
            opbStampa6.Visible = False
            opbStampa7.Visible = False
            opbStampa8.Visible = False

        ElseIf iTipoStampa = 4 Or iTipoStampa = 5 Or iTipoStampa = 6 Or iTipoStampa = 7 Or iTipoStampa = 8 Then

            ' Types 4 to 13 offer no report choice, so the option frame is hidden.
            FRAoption.Visible = False
            ' Only these types keep the caller's table. For type 5 the field keeps its earlier
            ' value, initially an empty DataTable.
            If iTipoStampa = 4 Or iTipoStampa = 6 Or iTipoStampa = 7 Or iTipoStampa = 8 Then
                objRefDtStampa = New DataTable
                ' This holds a reference to the caller's table, not a copy. If objDipendenti is
                ' omitted, the field becomes Nothing.
                objRefDtStampa = objDipendenti
            End If

        ElseIf iTipoStampa = 9 Or iTipoStampa = 10 Or iTipoStampa = 11 Or iTipoStampa = 12 Or iTipoStampa = 13 Then

            ' Types 9 to 13 change nothing else, so objRefDtStampa keeps the table from any
            ' earlier type 4, 6, 7 or 8 call on this instance.
            FRAoption.Visible = False

        End If
        ' Every call starts from the first report, whatever was selected on an earlier call.
        opbStampa1.Checked = True

        ' The preview is built before the dialog opens, and ShowDialog then blocks until the user
        ' closes the form.
        Stampa()
        ' A form shown with ShowDialog is only hidden, not disposed, when closed from the title
        ' bar, so that path leaves the instance reusable.
        Me.ShowDialog()
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        ' Closed before it is disposed, so that the window that opened it is enabled again.
        Me.Close()
        ' After this, another ShowForm call on the same instance fails, because ShowDialog on a
        ' disposed form throws ObjectDisposedException.
        Me.Dispose()
    End Sub
End Class
