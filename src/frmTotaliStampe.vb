' Shows totals of compensation paid to parasubordinate journalists, one competence month at a time
' or for all months together. On load the period combo is filled with the distinct month/year
' pairs found in WCOMP for the current period, followed by a "Totali" entry. The most recent month
' is then selected. VisualizzaPeriodo turns the selected entry into month and year strings, or
' into empty strings for "Totali". It passes them to AggiornaRiepilogoParasubordinati and then
' calls VisualizzaCompensi. The okFineLoad flag keeps the combo's change handler idle until
' loading has finished, so the first refresh runs only once.
Imports System.data.sqlClient
Imports NORLEBEX.Secret
Imports System.IO

Imports System.Security.Cryptography
Imports System.Text.UTF8Encoding
Imports NORLEBEX.Export
Imports System.Drawing.Printing
Imports System.IO.StreamReader


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Frees the designer's component container only during an explicit dispose, before the
        ' base form releases its own resources.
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbbPeriodo = New System.Windows.Forms.ComboBox()
        Me.lblPeriodo = New System.Windows.Forms.Label()
        Me.fraCompensi = New System.Windows.Forms.GroupBox()
        Me.lblTotale = New System.Windows.Forms.Label()
        Me.txtTotaleCompensi = New System.Windows.Forms.TextBox()
        Me.lstCompensi = New System.Windows.Forms.ListView()
        Me.cmdEsporta = New System.Windows.Forms.Button()
        Me.cmdStampa = New System.Windows.Forms.Button()
        Me.cmdUscita = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.fraCompensi.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbbPeriodo)
        Me.GroupBox1.Controls.Add(Me.lblPeriodo)
        Me.GroupBox1.Location = New System.Drawing.Point(24, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(649, 35)
        Me.GroupBox1.TabIndex = 75
        Me.GroupBox1.TabStop = False
        '
        'cbbPeriodo
        '
        Me.cbbPeriodo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbbPeriodo.FormattingEnabled = True
        Me.cbbPeriodo.Items.AddRange(New Object() {""})
        Me.cbbPeriodo.Location = New System.Drawing.Point(524, 10)
        Me.cbbPeriodo.Name = "cbbPeriodo"
        Me.cbbPeriodo.Size = New System.Drawing.Size(98, 21)
        Me.cbbPeriodo.TabIndex = 10
        '
        'lblPeriodo
        '
        Me.lblPeriodo.AutoSize = True
        Me.lblPeriodo.Location = New System.Drawing.Point(420, 13)
        Me.lblPeriodo.Name = "lblPeriodo"
        Me.lblPeriodo.Size = New System.Drawing.Size(92, 13)
        Me.lblPeriodo.TabIndex = 9
        Me.lblPeriodo.Text = "Seleziona Periodo"
        '
        'fraCompensi
        '
        Me.fraCompensi.Controls.Add(Me.lblTotale)
        Me.fraCompensi.Controls.Add(Me.txtTotaleCompensi)
        Me.fraCompensi.Controls.Add(Me.lstCompensi)
        Me.fraCompensi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraCompensi.Location = New System.Drawing.Point(24, 135)
        Me.fraCompensi.Name = "fraCompensi"
        Me.fraCompensi.Size = New System.Drawing.Size(649, 289)
        Me.fraCompensi.TabIndex = 81
        Me.fraCompensi.TabStop = False
        Me.fraCompensi.Text = "Contributi Parasubordinati"
        '
        'lblTotale
        '
        Me.lblTotale.AutoSize = True
        Me.lblTotale.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotale.ForeColor = System.Drawing.Color.Black
        Me.lblTotale.Location = New System.Drawing.Point(354, 244)
        Me.lblTotale.Name = "lblTotale"
        Me.lblTotale.Size = New System.Drawing.Size(161, 13)
        Me.lblTotale.TabIndex = 80
        Me.lblTotale.Text = "Totale da versare all'INPGI"
        '
        'txtTotaleCompensi
        '
        Me.txtTotaleCompensi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotaleCompensi.Location = New System.Drawing.Point(537, 240)
        Me.txtTotaleCompensi.Name = "txtTotaleCompensi"
        Me.txtTotaleCompensi.ReadOnly = True
        Me.txtTotaleCompensi.Size = New System.Drawing.Size(97, 20)
        Me.txtTotaleCompensi.TabIndex = 79
        Me.txtTotaleCompensi.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lstCompensi
        '
        Me.lstCompensi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCompensi.Location = New System.Drawing.Point(10, 45)
        Me.lstCompensi.Name = "lstCompensi"
        Me.lstCompensi.Size = New System.Drawing.Size(624, 154)
        Me.lstCompensi.TabIndex = 78
        Me.lstCompensi.UseCompatibleStateImageBehavior = False
        '
        'cmdEsporta
        '
        Me.cmdEsporta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEsporta.Image = My.Resources.Resources.ExportEmployeeData
        Me.cmdEsporta.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdEsporta.Location = New System.Drawing.Point(24, 643)
        Me.cmdEsporta.Name = "cmdEsporta"
        Me.cmdEsporta.Size = New System.Drawing.Size(113, 38)
        Me.cmdEsporta.TabIndex = 74
        Me.cmdEsporta.Text = "Esporta"
        Me.cmdEsporta.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdEsporta.UseVisualStyleBackColor = True
        '
        'cmdStampa
        '
        Me.cmdStampa.Image = My.Resources.Resources.print_icon
        Me.cmdStampa.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdStampa.Location = New System.Drawing.Point(380, 643)
        Me.cmdStampa.Name = "cmdStampa"
        Me.cmdStampa.Size = New System.Drawing.Size(114, 38)
        Me.cmdStampa.TabIndex = 72
        Me.cmdStampa.Text = "Stampe"
        Me.cmdStampa.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStampa.UseVisualStyleBackColor = True
        '
        'cmdUscita
        '
        Me.cmdUscita.Image = My.Resources.Resources.v_ico_exit
        Me.cmdUscita.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdUscita.Location = New System.Drawing.Point(559, 643)
        Me.cmdUscita.Name = "cmdUscita"
        Me.cmdUscita.Size = New System.Drawing.Size(114, 38)
        Me.cmdUscita.TabIndex = 71
        Me.cmdUscita.Text = "Chiudi"
        Me.cmdUscita.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdUscita.UseVisualStyleBackColor = True
        '
        'frmTotaliStampe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(707, 688)
        Me.Controls.Add(Me.fraCompensi)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdEsporta)
        Me.Controls.Add(Me.cmdStampa)
        Me.Controls.Add(Me.cmdUscita)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTotaliStampe"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Totali e Stampe"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.fraCompensi.ResumeLayout(False)
        Me.fraCompensi.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdUscita As System.Windows.Forms.Button
    Friend WithEvents cmdStampa As System.Windows.Forms.Button
    Friend WithEvents cmdEsporta As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbbPeriodo As System.Windows.Forms.ComboBox
    Friend WithEvents lblPeriodo As System.Windows.Forms.Label
    Friend WithEvents fraCompensi As System.Windows.Forms.GroupBox
    Friend WithEvents lstCompensi As System.Windows.Forms.ListView
    Friend WithEvents lblTotale As System.Windows.Forms.Label
    Friend WithEvents txtTotaleCompensi As System.Windows.Forms.TextBox

#Region "Gestione Form"

    Dim sortDebiti As Integer = -1
    Dim sortCrediti As Integer = -1
    Dim sortFondo As Integer = -1
    Dim sortCompensi As Integer = -1

    ''' <summary>
    ''' Stays False while the combo is being filled and its index set, so
    ''' cbbPeriodo_SelectedIndexChanged ignores those changes. Load then calls VisualizzaPeriodo
    ''' itself, once.
    ''' </summary>
    Dim okFineLoad As Boolean = False

    Private Sub frmTotaliStampe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            lstCompensi.Items.Clear()
            ' Moves the compensation frame at runtime, overriding the designer's top of 135 with
            ' 196.
            fraCompensi.Left = 24
            fraCompensi.Top = 196

            Call LoadPeriodiParasubordinati()

            ' A filled combo holds at least one month plus "Totali". If no rows were found the
            ' combo was cleared (0 items). If the query failed, only the designer's blank item is
            ' left (1 item). Both cases end loading without showing a period.
            If cbbPeriodo.Items.Count < 2 Then
                okFineLoad = True
                Exit Sub
            Else
                ' Count - 2 skips the trailing "Totali" and selects the latest month. With months
                ' A, B and "Totali", Count is 3 and index 1 picks B. The change handler returns
                ' early here because okFineLoad is still False.
                cbbPeriodo.SelectedIndex = cbbPeriodo.Items.Count - 2

            End If

            okFineLoad = True

            VisualizzaPeriodo()

            ' Called with no text after the refresh, matching the Finally step in
            ' VisualizzaPeriodo.
            Attesa()

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "frmTotaliStampe_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region

#Region "Combo periodi"
    Private Sub LoadPeriodiParasubordinati()
        Dim Sql As String
        Dim dtb As New DataTable
        Dim i As Integer

        Try

            Sql = "SELECT WCOMP.Mese_comp, WCOMP.Anno_comp "
            Sql = Sql & " From WCOMP "
            ' Keeps only months where compensation plus the accident amount is positive, so months
            ' with nothing to total never reach the combo.
            Sql += " Where WCOMP.Compenso + WCOMP.m_Infortuni > 0 "
            Sql = Sql & " And ID_Periodo=" & rifIDPeriodo
            Sql = Sql & " GROUP BY WCOMP.Mese_comp, WCOMP.Anno_comp "
            Sql = Sql & " ORDER BY WCOMP.Anno_comp, WCOMP.Mese_comp "

            Query_Select(Sql, rifCodAzienda, dtb)

            ' With no qualifying months, the combo, list and total are all emptied before the
            ' warning. Load then sees fewer than two items and stops.
            If dtb.Rows.Count = 0 Then
                txtTotaleCompensi.Text = ""
                'controllo se ci sono compensi validi.
                cbbPeriodo.Items.Clear()
                lstCompensi.Columns.Clear()
                lstCompensi.Items.Clear()
                MessageBox.Show("Non risultano compensi erogati a giornalisti parasubordinati.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            End If

            'aggiungo il periodo
            cbbPeriodo.Items.Clear()

            For i = 0 To dtb.Rows.Count - 1
                ' The month is padded to two digits, e.g. 3 becomes "03". This fixed "MM/YYYY"
                ' shape is what VisualizzaPeriodo relies on when it cuts the text apart.
                cbbPeriodo.Items.Add(dtb.Rows(i).Item("Mese_Comp").ToString.PadLeft(2, "0"c) & "/" & dtb.Rows(i).Item("Anno_Comp"))
            Next

            cbbPeriodo.Items.Add("Totali")

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "LoadPeriodiParasubordinati", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    ''' <summary>
    ''' Works like LoadPeriodiParasubordinati, but reads RETRIBUZIONI rows flagged with flDenCasagit
    ''' = -1 and uses its own empty-result message.
    ''' </summary>
    Private Sub LoadPeriodiCasagit()
        Dim Sql As String
        Dim dtb As New DataTable
        Dim i As Integer

        Try

            Sql = "SELECT RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Anno_comp "
            Sql = Sql & " From RETRIBUZIONI "
            Sql += " Where flDenCasagit = -1"
            Sql = Sql & " And ID_Periodo=" & rifIDPeriodo
            Sql = Sql & " GROUP BY RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Anno_comp "
            Sql = Sql & " ORDER BY RETRIBUZIONI.Anno_comp, RETRIBUZIONI.Mese_comp "

            Query_Select(Sql, rifCodAzienda, dtb)

            If dtb.Rows.Count = 0 Then
                txtTotaleCompensi.Text = ""
                'controllo se ci sono compensi validi.
                cbbPeriodo.Items.Clear()
                lstCompensi.Columns.Clear()
                lstCompensi.Items.Clear()
                MessageBox.Show("Non risulta nessuna contribuzione dovuta alla CASAGIT.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            End If

            'aggiungo il periodo
            cbbPeriodo.Items.Clear()

            For i = 0 To dtb.Rows.Count - 1
                cbbPeriodo.Items.Add(dtb.Rows(i).Item("Mese_Comp").ToString.PadLeft(2, "0"c) & "/" & dtb.Rows(i).Item("Anno_Comp"))
            Next

            cbbPeriodo.Items.Add("Totali")

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "LoadPeriodiCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub cbbPeriodo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbbPeriodo.SelectedIndexChanged

        ' Ignores index changes made while the form is still loading.
        If okFineLoad = False Then Exit Sub

        ' Catches the blank designer entry. A missing selection also compares equal to "" in
        ' Visual Basic, so it is caught too.
        If cbbPeriodo.SelectedItem = "" Then
            MessageBox.Show("Selezionare un periodo valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub

        End If

        VisualizzaPeriodo()

    End Sub
#End Region

    Private Sub opbDipendenti_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub opbParasubordinati_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Dim Conta As Integer
    Public sw As StreamWriter
    Dim bOkEsporta As Boolean

    Public Sub VisualizzaPeriodo()
        Dim AAData As String
        Dim MMData As String

        Try
            Application.DoEvents()

            Attesa("Elaborazione totali")

            ' The combo text is lowercased, so "Totali" matches "totali".
            Select Case LCase(cbbPeriodo.SelectedItem)
                Case "totali"

                    ' Empty month and year strings ask for the summary across all months.
                    AggiornaRiepilogoParasubordinati("", "")

                Case Else

                    ' The month is the first two characters and the year the last four of an
                    ' "MM/YYYY" entry.
                    MMData = Strings.Left(cbbPeriodo.SelectedItem.ToString, 2)
                    AAData = Strings.Right(cbbPeriodo.SelectedItem.ToString, 4)


                    AggiornaRiepilogoParasubordinati(MMData, AAData)

            End Select

            ' Runs after the summary has been updated for the chosen month or for the totals.
            VisualizzaCompensi()

        Catch ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "VisualizzaPeriodo", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            ' Runs on success and on error alike, pairing with the Attesa call made with text at
            ' the start.
            Attesa()

        End Try

    End Sub


End Class
