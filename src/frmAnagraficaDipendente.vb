' Lets the user view, create, edit, activate and deactivate one journalist's personal record for
' the current period (rifIDPeriodo), and step through the period's list. ShowForm loads a
' DIPENDENTI row joined to its STORICO_DIP row into the text boxes and keeps a snapshot of the
' loaded values in the private fields. cmdSalva_Click later compares the boxes with that snapshot
' to decide what to write. Any keystroke or click on Attivo calls AbilitaCommand(True), which puts
' the form in edit mode with only Save and Cancel enabled. Saving or cancelling reloads through
' ShowForm and goes back to browse mode with AbilitaCommand(False). All reads and writes go
' through Query_Select and Query_Execute_Trans against the rifCodAzienda database.
Imports System.Data.OleDb
Imports System.Math

Public Class frmAnagraficaDipendente
    ''' <summary>
    ''' Id of the record on screen; 0 means a new, unsaved record. ShowForm, Nuovo and the insert
    ''' path of cmdSalva_Click set it, and cmdSalva_Click uses its value to choose between inserting
    ''' (0) and updating (greater than 0).
    ''' </summary>
    Dim pIDDipendente As Long
    Dim pFlDipendente As Boolean
    Dim pFlParasubordinato As Boolean
    Dim pFlModificato As Boolean
    ''' <summary>
    ''' Attivo flag as last loaded by ShowForm. cmdSalva_Click compares it with chkAttivo to detect
    ''' a switch to or from active, which deletes or creates the period's pay rows.
    ''' </summary>
    Dim pFlAttivo As Boolean
    Dim pCodiceFiscale As String
    ''' <summary>
    ''' Together with the other name, birth and residence strings that follow, these hold the values
    ''' ShowForm loaded. cmdSalva_Click compares each with the matching control to set
    ''' pFlModificato. They must be refreshed on every load, otherwise a later save would compare
    ''' against another record's data.
    ''' </summary>
    Dim pCognome As String
    Dim pNome As String
    Dim pLuogo As String
    Dim pNascita As String
    Dim pSesso As String
    Dim pProvNascita As String
    Dim pProvResidenza As String
    Dim pIndirizzo As String
    Dim pLocResidenza As String
    Dim pCap As String
    Dim pNazione As String
    ''' <summary>
    ''' Modificato flag of the loaded STORICO_DIP row. While it is True, cmdSalva_Click no longer
    ''' writes Modificato, so once a period row is marked modified the form never clears the mark.
    ''' </summary>
    Dim pModificato As Boolean
    Dim pDtDecorrenza As String
    Dim pDtBonusDa As String
    Dim pDtBonusA As String
    Dim pDtSgravio190_Da As String
    Dim pDtSgravio190_A As String
    Dim pDataAssunzione As String
    Dim pFlMassimaleAnnuo As Boolean
    Dim pAnzianita As String
    Dim pFondoComplementare As String
    Dim flRicalcoloContributi As Boolean

	Dim pflTFRalFondo As Boolean
    ''' <summary>
    ''' Set to False when ShowForm starts and to True only after an existing record has loaded
    ''' without an exception. The early exit for a new record leaves it False.
    ''' </summary>
    Dim fineLoad As Boolean
    ''' <summary>
    ''' Active-only filter received by ShowForm and passed on to every reload and navigation query,
    ''' so the filter stays the same while the user moves from record to record.
    ''' </summary>
    Dim fSoloAttivi As Boolean

    ''' <summary>
    ''' Shows the form as an MDI child and loads the record with the given id, or starts a new one
    ''' when the id is 0. Load fires during Show(), so its AbilitaCommand(False) runs first and
    ''' Nuovo can then switch to edit mode. It is also the reload step after a save, cancel or
    ''' navigation, which is why it re-reads the whole row and rewrites every snapshot field.
    ''' </summary>
    Public Sub ShowForm(ByVal lIDDipendente As Long, ByVal pSoloAttivi As Boolean)
        MdiParent = frmMDI
        Show()

        fSoloAttivi = pSoloAttivi
        fineLoad = False
       
        Try
            ' A zero id means a new record: Nuovo clears the form and sets up edit mode, and
            ' nothing is read from the database.
            If lIDDipendente = 0 Then
                Nuovo()
                Exit Sub
            End If
            
            pIDDipendente = lIDDipendente

            Dim tDiplav As New DataTable
            Dim sSQL As String

            ' The query selects the period's history row for this id. It adds Attivo = -1 when the
            ' form shows active records only, and flCoCoCo = -1 when rifUltimoAnno is before 2015.
            ' These are the same filters cmdAnnulla_Click uses when it picks the first record.
            sSQL = "SELECT DIPENDENTI.*, STORICO_DIP.*, DIPENDENTI.id_Dipendente"
            sSQL = sSQL & " FROM"
            sSQL = sSQL & " DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente"
            sSQL = sSQL & " WHERE"
            If fSoloAttivi Then
                sSQL = sSQL & " STORICO_DIP.Attivo = -1 AND "
            End If
            If rifUltimoAnno < 2015 Then
                sSQL = sSQL & " STORICO_DIP.flCoCoCo = -1 AND "
            End If
            sSQL = sSQL & " STORICO_DIP.ID_Periodo=" & rifIDPeriodo
            sSQL = sSQL & " AND"
            sSQL = sSQL & " DIPENDENTI.id_Dipendente=" & pIDDipendente
            Call Query_Select(sSQL, rifCodAzienda, tDiplav)
            ' If the filters exclude the record, no row is returned: pIDDipendente already holds
            ' the new id, but the controls and snapshot fields keep whatever they held before.
            If tDiplav.Rows.Count > 0 Then
                With tDiplav.Rows(0)
                    If .Item("flTFRalFondo") = -1 Then
                    End If
                    If .Item("flCoCoCo") = -1 Then
                    End If
                    ' The flags are stored with -1 as their true value. Any other value leaves the
                    ' box unchecked and pFlAttivo False.
                    If .Item("Attivo") = -1 Then
                        chkAttivo.Checked = .Item("Attivo")
                        pFlAttivo = .Item("Attivo")
                    Else
                        chkAttivo.Checked = False
                        pFlAttivo = False
                    End If

                    ' cmdStampa follows flDipendente here. pFlDipendente is assigned only when the
                    ' flag is set, so otherwise it keeps its earlier value. AbilitaCommand(False),
                    ' when called later, overwrites cmdStampa.Enabled again.
                    If .Item("flDipendente") = -1 Then
                        pFlDipendente = .Item("flDipendente")
                        cmdStampa.Enabled = True
                    Else
                        cmdStampa.Enabled = False
                    End If
                    If .Item("flTFRalFondo") = -1 Then

                    End If
                    ' Appending "" turns a DBNull column into an empty string, so a null field
                    ' clears its box instead of raising an error.
                    txtCodiceFiscale.Text = .Item("Cod_fiscale") & ""
                    txtCognome.Text = .Item("Cognome") & ""
                    txtNome.Text = .Item("Nome") & ""
                    txtLuogo.Text = .Item("Loc_nascita") & ""
                    meDataNascita.Text = .Item("Data_nascita") & ""
                    txtSesso.Text = .Item("Sesso") & ""
                    txtProvNascita.Text = .Item("Prov_nascita") & ""
                    txtProvResidenza.Text = .Item("Prov_residenza") & ""
                    txtIndirizzo.Text = .Item("Indirizzo") & ""
                    txtLocResidenza.Text = .Item("Loc_residenza") & ""
                    txtCap.Text = .Item("Cap_residenza") & ""
                    txtNazione.Text = .Item("Nazione_residenza") & ""
                    If IsDate(pDtSgravio190_Da) Then
                        If CDate(pDtSgravio190_Da).Year = 2015 Then

                        ElseIf CDate(pDtSgravio190_Da).Year = 2016 Then
                        End If
                    End If
                    ' The same columns go into the snapshot fields, in the same null-to-empty form
                    ' as the controls, so an untouched field compares as equal in cmdSalva_Click.
                    pCodiceFiscale = .Item("Cod_fiscale") & ""
                    pCognome = .Item("Cognome") & ""
                    pNome = .Item("Nome") & ""
                    pLuogo = .Item("Loc_nascita") & ""
                    pNascita = .Item("Data_nascita") & ""
                    pSesso = .Item("Sesso") & ""
                    pProvNascita = .Item("Prov_nascita") & ""
                    pProvResidenza = .Item("Prov_residenza") & ""
                    pIndirizzo = .Item("Indirizzo") & ""
                    pLocResidenza = .Item("Loc_residenza") & ""
                    pCap = .Item("Cap_residenza") & ""
                    pNazione = .Item("Nazione_residenza") & ""
                    ' The concatenation gives a string that is converted to Boolean on assignment.
                    ' A null Modificato gives "", and converting "" to Boolean raises an error,
                    ' which the Catch below handles.
                    pModificato = .Item("Modificato") & ""
                End With
            End If
            fineLoad = True
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "ShowForm", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Delete does not raise KeyPress, so it is caught here to switch the form to edit mode when
    ''' text is deleted.
    ''' </summary>
    Private Sub txtCap_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCap.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Characters OnlyNum rejects are replaced with Chr(0), so they are not inserted. The form
    ''' enters edit mode on every key, even a rejected one.
    ''' </summary>
    Private Sub txtCap_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCap.KeyPress
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub txtLocResidenza_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLocResidenza.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' IsValidInputChar decides which character, if any, reaches the box. The same filter is used
    ''' for every free-text field on the form.
    ''' </summary>
    Private Sub txtLocalita_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLocResidenza.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtLuogo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLuogo.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtLuogo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLuogo.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtProvNascita_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProvNascita.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtNome_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNome.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtNome_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNome.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtSesso_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSesso.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtSesso_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSesso.KeyPress
        ' Only M, F and backspace are let through, and letters are uppercased: typing "f" puts "F"
        ' in the box, and backspace (code 8) passes unchanged through UCase. Every other key is
        ' replaced.
        e.KeyChar = IIf((e.KeyChar Like "[MmFf]") Or Asc(e.KeyChar) = 8, UCase(e.KeyChar), "")
        AbilitaCommand(True)
    End Sub

    Private Sub txtCognome_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCognome.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtCognome_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCognome.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtNazione_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtNazione.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtNazione_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNazione.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub txtProvResidenza_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProvResidenza.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtProvResidenza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProvResidenza.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Closes and disposes this form, then asks frmQuadriRedazionali to reload its list and select
    ''' the node for pIDDipendente. That field is a plain Long, so it can still be read after
    ''' Dispose.
    ''' </summary>
    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        Me.Close()
        Me.Dispose()
        frmQuadriRedazionali.LoadParasubordinati()
        frmQuadriRedazionali.SelezionaNodoTreeView("", pIDDipendente)
    End Sub

    ''' <summary>
    ''' Checks the personal data in a fixed order. On the first failure it shows a message, moves
    ''' focus to the offending control and returns False, so the user fixes one field at a time. It
    ''' is run only when chkAttivo is checked, so saving an inactive record skips all of these
    ''' checks. Exceptions are rethrown and reach the handler in cmdSalva_Click.
    ''' </summary>
    Private Function Controlli() As Boolean
        Try
            ' The empty test trims trailing blanks, but the length test below uses the raw text.
            ' For example, "ABC   " is not empty, but its length is 6, not 16, so it fails.
            If RTrim(txtCodiceFiscale.Text) = "" Then
                MessageBox.Show("Valorizzare il codice fiscale.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtCodiceFiscale.Focus()
                Return False
            Else
                If Len(txtCodiceFiscale.Text) <> 16 Then
                    MessageBox.Show("Codice fiscale formalmente errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtCodiceFiscale.Focus()
                    Return False
                End If
            End If
            ' Surname, name, birthplace and birth province are checked in this order. Only the
            ' first missing one is reported.
            If RTrim(txtCognome.Text) = "" Then
                MessageBox.Show("Valorizzare il cognome.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtCognome.Focus()
                Return False
            ElseIf RTrim(txtNome.Text) = "" Then
                MessageBox.Show("Valorizzare il nome.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtNome.Focus()
                Return False
            ElseIf RTrim(txtLuogo.Text) = "" Then
                MessageBox.Show("Valorizzare il luogo di nascita.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtLuogo.Focus()
                Return False
            ElseIf RTrim(txtProvNascita.Text) = "" Then
                MessageBox.Show("Valorizzare la provincia di nascita.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtProvNascita.Focus()
                Return False
            End If
            If RTrim(meDataNascita.Text) = "" Then
                MessageBox.Show("Valorizzare la data di nascita.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                meDataNascita.Focus()
                Return False
            Else
                If Not IsDate(meDataNascita.Text) Then
                    MessageBox.Show("Formato della data di nascita non valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    meDataNascita.Focus()
                    Return False
                End If
            End If
            ' Sex must be a single M or F in either case. Trailing blanks are ignored, so "M " is
            ' accepted.
            If RTrim(txtSesso.Text) = "" Then
                MessageBox.Show("Valorizzare il campo sesso.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtSesso.Focus()
                Return False
            Else
                If (RTrim(txtSesso.Text) <> "M") And (RTrim(txtSesso.Text) <> "F") And (RTrim(txtSesso.Text) <> "f") And (RTrim(txtSesso.Text) <> "m") Then
                    MessageBox.Show("Digitare F o M nel campo sesso.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    txtSesso.Focus()
                    Return False
                End If
            End If
            If RTrim(txtIndirizzo.Text) = "" Then
                MessageBox.Show("Valorizzare l'indirizzo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtIndirizzo.Focus()
                Return False
            ElseIf RTrim(txtCap.Text) = "" Then
                MessageBox.Show("Valorizzare il CAP.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtCap.Focus()
                Return False
            ElseIf RTrim(txtLocResidenza.Text) = "" Then
                MessageBox.Show("Valorizzare la località.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtLocResidenza.Focus()
                Return False
            ElseIf RTrim(txtProvResidenza.Text) = "" Then
                MessageBox.Show("Valorizzare la provincia di residenza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtProvResidenza.Focus()
                Return False
            ElseIf RTrim(txtNazione.Text) = "" Then
                MessageBox.Show("Valorizzare la nazione di residenza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtNazione.Focus()
                Return False
            End If
            ' The duplicate tax-code check runs only for an existing record and leaves out its own
            ' id. New records get a separate duplicate handling in cmdSalva_Click.
            If pIDDipendente <> 0 Then
                Dim tDoppio As New DataTable
                Dim sSQL As String

                sSQL = "SELECT ID_Dipendente FROM Dipendenti "
                sSQL = sSQL & " WHERE Cod_fiscale = '" & Apice(txtCodiceFiscale.Text) & "'"
                sSQL = sSQL & " AND ID_Dipendente <> " & pIDDipendente
                Call Query_Select(sSQL, rifCodAzienda, tDoppio)
                If tDoppio.Rows.Count > 0 Then
                    MessageBox.Show("Un giornalista con codice fiscale '" & txtCodiceFiscale.Text & "' risulta già presente.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Saves the record. It asks for confirmation on a suspicious tax code, validates active
    ''' records, then either inserts (pIDDipendente = 0) or updates (greater than 0). It ends by
    ''' reloading through ShowForm. Every Exit Sub inside the Try returns before the final
    ''' AbilitaCommand(False), so the form stays in edit mode after a refusal or a failed check.
    ''' </summary>
    Private Sub cmdSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSalva.Click
        Try
            ' The checksum test runs only on a 16-character code. The dialog defaults to No, so
            ' pressing Enter cancels the save and returns focus to the tax code.
            If Len(txtCodiceFiscale.Text) = 16 And Not ControllaCF(UCase(txtCodiceFiscale.Text)) Then
                If MessageBox.Show("Codice fiscale formalmente errato," & vbLf & "se ne conferma, comunque, la correttezza?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                    txtCodiceFiscale.Focus()
                    Exit Sub
                End If
            End If
            ' For an active record, the full validation runs first. Then the first 11 characters
            ' of the entered code are compared with SoloAnagraficaCF, which is built from surname,
            ' name, birth date and sex.
            If chkAttivo.Checked Then
                If Not Controlli() Then Exit Sub
                Dim sCfCalcolato As String = ""
                ' Controlli has already checked IsDate on the birth date, so CDate here receives
                ' text that parses as a date.
                sCfCalcolato = SoloAnagraficaCF(Trim(txtCognome.Text), Trim(txtNome.Text), CDate(meDataNascita.Text), txtSesso.Text)
                If Microsoft.VisualBasic.Left(txtCodiceFiscale.Text, 11) <> sCfCalcolato Then
                    If MessageBox.Show("Il Codice fiscale immesso risulta diverso da quello calcolato." & vbLf & "Se ne conferma, comunque, la correttezza ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                        txtCodiceFiscale.Focus()
                        Exit Sub
                    End If
                End If
            End If

            ' Insert path. The statements go into sSQL1 and run in one Query_Execute_Trans call:
            ' DIPENDENTI (only for an unknown tax code), then STORICO_DIP, then WCOMP. That gives
            ' 3 statements for a new person and 2 for a known one.
            If pIDDipendente = 0 Then
                ' A new record can only be inserted as active, because the history row written
                ' below needs an active journalist with a first pay row.
                If Not chkAttivo.Checked Then
                    MessageBox.Show("Impossibile inserire un nuovo dipendente non attivo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    chkAttivo.Focus()
                    Exit Sub
                End If

                Dim I As Integer = 0
                Dim tDoppio As New DataTable

                Dim sSQL As String

                ' Looks the tax code up in every period, to decide whether the personal row
                ' already exists or must be created.
                sSQL = "SELECT ID_Dipendente FROM Dipendenti "
                sSQL = sSQL & " WHERE Cod_fiscale = '" & Apice(txtCodiceFiscale.Text) & "'"
                Call Query_Select(sSQL, rifCodAzienda, tDoppio)

                Dim sSQL1(3) As String

                If tDoppio.Rows.Count = 0 Then
                    sSQL1(I) = "INSERT INTO DIPENDENTI (Cod_fiscale, Cognome, Nome,"
                    sSQL1(I) = sSQL1(I) & " Data_nascita,  Loc_nascita, Prov_nascita, Sesso, Indirizzo, Loc_residenza, "
                    sSQL1(I) = sSQL1(I) & " Prov_residenza, Cap_residenza, Nazione_residenza)"
                    sSQL1(I) = sSQL1(I) & " VALUES ("
                    sSQL1(I) = sSQL1(I) & "'" & Apice(txtCodiceFiscale.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ", '" & Apice(txtCognome.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtNome.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & meDataNascita.Text & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtLuogo.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtProvNascita.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtSesso.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtIndirizzo.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtLocResidenza.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtProvResidenza.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtCap.Text) & "'"
                    sSQL1(I) = sSQL1(I) & ",'" & Apice(txtNazione.Text) & "' "
                    sSQL1(I) = sSQL1(I) & ")"

                    I = I + 1
                Else
                    ' If the tax code is known, the code checks whether a history row for this
                    ' period already exists. If it does, the save stops, with a different message
                    ' depending on whether that row is active. If not, the existing personal row
                    ' is reused.
                    tDoppio.Clear()
                    Dim sSQL2 As String
                    sSQL2 = "SELECT STORICO_DIP.Attivo "
                    sSQL2 = sSQL2 & "FROM DIPENDENTI INNER JOIN STORICO_DIP ON DIPENDENTI.id_Dipendente = STORICO_DIP.id_Dipendente "
                    sSQL2 = sSQL2 & "WHERE (((DIPENDENTI.Cod_fiscale)='" & Apice(txtCodiceFiscale.Text) & "') "
                    sSQL2 = sSQL2 & "AND ((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & "))"
                    Call Query_Select(sSQL2, rifCodAzienda, tDoppio)

                    If tDoppio.Rows.Count > 0 Then
                        If tDoppio.Rows(0).Item("Attivo") = True Then
                            MessageBox.Show("Il giornalista risulta già registrato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        Else
                            MessageBox.Show("Il giornalista risulta già registrato ma disattivato. Per visualizzarlo è necessario disattivare la visualizzazione 'Solo attivi' nella finestra 'Quadri Redazionali'.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    Else
                        ' This branch only warns and then continues. No DIPENDENTI insert is
                        ' queued, so the stored personal data is kept and the values typed on the
                        ' form are not written.
                        MessageBox.Show("L'anagrafica del giornalista risulta già registrata in precedenti denunce, i dati inseriti saranno sostituiti con quelli gia presenti. Si invita a verificarne la correttezza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If

                ' INSERT ... SELECT finds the person by tax code, so it depends on the DIPENDENTI
                ' insert earlier in the same batch having run. Attivo comes from the checkbox
                ' (always checked here), and Nuovo, Modificato and flCoCoCo are all set to -1.
                sSQL1(I) = "INSERT INTO STORICO_DIP (id_dipendente, ID_Periodo, Attivo, Nuovo, Modificato, "
                sSQL1(I) = sSQL1(I) & " flCoCoCo) "
                sSQL1(I) = sSQL1(I) & " SELECT id_dipendente "
                sSQL1(I) = sSQL1(I) & "," & rifIDPeriodo
                sSQL1(I) = sSQL1(I) & "," & IIf(chkAttivo.Checked = True, -1, 0)
                sSQL1(I) = sSQL1(I) & ",-1, -1, -1 "
                sSQL1(I) = sSQL1(I) & " FROM DIPENDENTI where cod_fiscale = '" & Apice(txtCodiceFiscale.Text) & "'"
                I = I + 1

                ' Creates the first pay row (Riga 1) for the reference year and month, with
                ' qualification code 1 and zeros for flAssicurato and m_Infortuni. The person is
                ' again found by tax code.
                sSQL1(I) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, m_Infortuni) "
                sSQL1(I) = sSQL1(I) & " SELECT id_dipendente," & rifIDPeriodo & ",1, "
                sSQL1(I) = sSQL1(I) & rifUltimoAnno & "," & rifUltimoMese & ", 1, 0, 0 "
                sSQL1(I) = sSQL1(I) & " FROM DIPENDENTI where cod_fiscale = '" & Apice(txtCodiceFiscale.Text) & "'"

                Call Query_Execute_Trans(sSQL1, rifCodAzienda)

                Dim tDoppio1 As New DataTable
                Dim sSQL10 As String
                ' The new id is read back by tax code so the reload below shows the record just
                ' saved. If more than one row shares the code, the first one returned is used.
                sSQL10 = "SELECT ID_Dipendente FROM DIPENDENTI WHERE cod_fiscale = '" & Apice(txtCodiceFiscale.Text) & "'"
                Call Query_Select(sSQL10, rifCodAzienda, tDoppio1)
                pIDDipendente = tDoppio1.Rows(0).Item("ID_Dipendente")
            ElseIf pIDDipendente > 0 Then
                Dim sSQL1(), sSQL2() As String
                ' Switching from active to inactive deletes the period's pay data after
                ' confirmation. Unchecking a record that was already inactive writes nothing here.
                If Not chkAttivo.Checked Then
                    If pFlAttivo Then
                        If MessageBox.Show("La disattivazione del giornalista comporta" & vbLf & "l'azzeramento dei dati retributivi" & vbLf & "Si conferma l'operazione ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                            Exit Sub
                        Else
                            ' The WCONTR and WMESIC rows are reached only through
                            ' WCOMP.id_Compenso, so they must be deleted before WCOMP. Otherwise
                            ' they could no longer be found by this join.
                            ReDim sSQL1(2)
                            sSQL1(0) = "DELETE WCONTR.* "
                            sSQL1(0) = sSQL1(0) & " FROM (WCOMP INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) "
                            sSQL1(0) = sSQL1(0) & " AND (WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente)) "
                            sSQL1(0) = sSQL1(0) & " INNER JOIN WCONTR ON WCOMP.id_Compenso = WCONTR.id_Compenso "
                            sSQL1(0) = sSQL1(0) & " WHERE (((STORICO_DIP.id_Dipendente)=" & pIDDipendente & ") "
                            sSQL1(0) = sSQL1(0) & " AND ((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ")) "
                            sSQL1(1) = "DELETE WMESIC.* "
                            sSQL1(1) = sSQL1(1) & " FROM (WCOMP INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) "
                            sSQL1(1) = sSQL1(1) & " AND (WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente)) "
                            sSQL1(1) = sSQL1(1) & " INNER JOIN WMESIC ON WCOMP.id_Compenso = WMESIC.id_Compenso "
                            sSQL1(1) = sSQL1(1) & " WHERE (((STORICO_DIP.id_Dipendente)=" & pIDDipendente & ") "
                            sSQL1(1) = sSQL1(1) & " AND ((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ")) "
                            ' Last, the period's WCOMP rows are removed. The STORICO_DIP row is
                            ' only the join filter; its Attivo flag is updated by the statement at
                            ' the end.
                            sSQL1(2) = "DELETE WCOMP.*, STORICO_DIP.ID_Periodo "
                            sSQL1(2) = sSQL1(2) & " FROM WCOMP INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) "
                            sSQL1(2) = sSQL1(2) & " AND (WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente) "
                            sSQL1(2) = sSQL1(2) & " WHERE (((STORICO_DIP.id_Dipendente)=" & pIDDipendente & ") AND "
                            sSQL1(2) = sSQL1(2) & " ((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ")) "
                            Call Query_Execute_Trans(sSQL1, rifCodAzienda)
                        End If
                    End If
                Else
                    ' Switching from inactive to active recreates a single pay row 1 for the
                    ' reference year and month, the same as the one a new record gets.
                    If chkAttivo.Checked Then
                        If Not pFlAttivo Then
                            ReDim sSQL2(1)
                            sSQL2(0) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, m_infortuni) "
                            sSQL2(0) = sSQL2(0) & " Values (" & pIDDipendente & "," & rifIDPeriodo & ",1, "
                            sSQL2(0) = sSQL2(0) & rifUltimoAnno & "," & rifUltimoMese & ",1,0,0) "

                            Call Query_Execute_Trans(sSQL2, rifCodAzienda)
                        End If
                    End If
                End If

                ' The name, birth and residence boxes are compared with the snapshot taken by
                ' ShowForm, and the ElseIf chain stops at the first difference. For example,
                ' changing only the CAP from 00100 to 00118 sets the flag at the CAP test.
                pFlModificato = False
                If pCodiceFiscale <> txtCodiceFiscale.Text Then
                    pFlModificato = True
                ElseIf pCognome <> txtCognome.Text Then
                    pFlModificato = True
                ElseIf pNome <> txtNome.Text Then
                    pFlModificato = True
                ElseIf pLuogo <> txtLuogo.Text Then
                    pFlModificato = True
                ElseIf pNascita <> meDataNascita.Text Then
                    pFlModificato = True
                ElseIf pSesso <> txtSesso.Text Then
                    pFlModificato = True
                ElseIf pProvNascita <> txtProvNascita.Text Then
                    pFlModificato = True
                ElseIf pProvResidenza <> txtProvResidenza.Text Then
                    pFlModificato = True
                ElseIf pIndirizzo <> txtIndirizzo.Text Then
                    pFlModificato = True
                ElseIf pLocResidenza <> txtLocResidenza.Text Then
                    pFlModificato = True
                ElseIf pCap <> txtCap.Text Then
                    pFlModificato = True
                ElseIf pNazione <> txtNazione.Text Then
                    pFlModificato = True
                End If
                ' Index 0 gets the DIPENDENTI update only when something changed. Index 1 always
                ' updates the period's history row.
                ReDim sSQL1(1)
                If pFlModificato Then
                    sSQL1(0) = "UPDATE Dipendenti SET "
                    sSQL1(0) = sSQL1(0) & " Cod_fiscale='" & Apice(txtCodiceFiscale.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Cognome ='" & Apice(txtCognome.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Nome ='" & Apice(txtNome.Text) & "'"
                    ' The birth date mask shows "  /  /" when empty, so an empty date leaves the
                    ' stored date as it is instead of writing that text.
                    If meDataNascita.Text <> "  /  /" Then
                        sSQL1(0) = sSQL1(0) & ",Data_nascita = '" & meDataNascita.Text & "'"
                    End If
                    sSQL1(0) = sSQL1(0) & ",Loc_nascita ='" & Apice(txtLuogo.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Indirizzo='" & Apice(txtIndirizzo.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Prov_nascita ='" & Apice(txtProvNascita.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Cap_residenza='" & Apice(txtCap.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Loc_residenza ='" & Apice(txtLocResidenza.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Sesso='" & Apice(txtSesso.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Nazione_residenza='" & Apice(txtNazione.Text) & "'"
                    sSQL1(0) = sSQL1(0) & ",Prov_residenza='" & Apice(txtProvResidenza.Text) & "'"
                    sSQL1(0) = sSQL1(0) & " WHERE ID_Dipendente = " & pIDDipendente
                End If

                sSQL1(1) = "UPDATE Storico_Dip SET "
                sSQL1(1) = sSQL1(1) & " Attivo = " & IIf(chkAttivo.Checked = True, -1, 0)
                ' Modificato is written only while the loaded flag is False. For example, after a
                ' first changed save writes -1, the reload makes pModificato True, and later saves
                ' leave the -1 in place.
                If pModificato = False Then
                    sSQL1(1) = sSQL1(1) & ", Modificato = " & IIf(pFlModificato = True, -1, 0)
                End If
                sSQL1(1) = sSQL1(1) & " WHERE id_dipendente =" & pIDDipendente & " and id_periodo= " & rifIDPeriodo
                Call Query_Execute_Trans(sSQL1, rifCodAzienda)
            End If
            ' After a successful save, ShowForm reloads the record, which refreshes pFlAttivo,
            ' pModificato and the snapshot that the next save compares against.
            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ShowForm(pIDDipendente, fSoloAttivi)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdSalva_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Back to browse mode after a completed save or a handled exception. Early exits above
        ' skip this line.
        AbilitaCommand(False)
    End Sub

    Private Sub cmdAnnulla_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        ' Cancelling a new record clears the form and shows the first journalist of the period by
        ' surname and name, among those that ShowForm loads (active-only filter, flCoCoCo before
        ' 2015). If there is none, the form stays blank.
        If pIDDipendente = 0 Then
            Pulisci()
            Try
                Dim sSQL As String
                Dim tDiplav As New DataTable

                sSQL = " SELECT * From STORICO_DIP, DIPENDENTI "
                sSQL = sSQL & " WHERE ID_Periodo = " & rifIDPeriodo
                sSQL = sSQL & " AND STORICO_DIP.id_Dipendente=DIPENDENTI.id_Dipendente "
                If fSoloAttivi Then sSQL = sSQL & " AND STORICO_DIP.Attivo = -1 "
                If rifUltimoAnno < 2015 Then sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1 "
                sSQL = sSQL & " ORDER BY Cognome, Nome"
                Call Query_Select(sSQL, rifCodAzienda, tDiplav)
                If tDiplav.Rows.Count > 0 Then
                    ' Because the query joins two tables that both have id_Dipendente, the column
                    ' is read by its table-qualified name.
                    Call ShowForm(tDiplav.Rows(0).Item("DIPENDENTI.id_dipendente"), fSoloAttivi)
                End If
            Catch ex As Exception
                RegistraErrore(rifCodAzienda, Me.Name, "cmdSuccessivo_Click", Err.Number, Err.Description)
                MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            ' For an existing record, cancelling reloads it from the database and drops the
            ' unsaved edits.
            ShowForm(pIDDipendente, fSoloAttivi)
        End If
        AbilitaCommand(False)

        cmdNuovo.Focus()
    End Sub

    ''' <summary>
    ''' Clears every field and unchecks Attivo. It leaves pIDDipendente and the snapshot fields
    ''' unchanged; callers set the id themselves.
    ''' </summary>
    Private Sub Pulisci()
        Try
            txtCap.Text = ""
            txtCodiceFiscale.Text = ""
            txtCognome.Text = ""
            meDataNascita.Text = ""
            txtIndirizzo.Text = ""
            txtLocResidenza.Text = ""
            txtLuogo.Text = ""
            txtNazione.Text = ""
            txtNome.Text = ""
            txtProvNascita.Text = ""
            txtProvResidenza.Text = ""
            txtSesso.Text = ""
            chkAttivo.Checked = False
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "Pulisci", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub cmdNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNuovo.Click
        Nuovo()
    End Sub
    ''' <summary>
    ''' Prepares an empty form for a new journalist. The id becomes 0 so that cmdSalva_Click takes
    ''' the insert path, and the form enters edit mode.
    ''' </summary>
    Private Sub Nuovo()
        Try
            Pulisci()
            pIDDipendente = 0
            AbilitaCommand(True)
            ' Pulisci has just unchecked Attivo. Re-checking it lets a new record pass the save
            ' rule that a new journalist must be active.
            chkAttivo.Checked = True
            txtCodiceFiscale.Focus()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "Nuovo", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub frmAnagraficaDipendente_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub
    Private Sub frmAnagraficaDipendente_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
    End Sub

    ''' <summary>
    ''' Starts in browse mode. ShowForm calls Show() before loading, so this runs before any record
    ''' or Nuovo sets the mode.
    ''' </summary>
    Private Sub frmAnagraficaDipendente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            AbilitaCommand(False)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmAnagraficaDipendente_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens frmCompensi on this journalist's first pay row of the period, or with id 0 if there is
    ''' none, and then closes this form. Inactive journalists are refused. In edit mode
    ''' AbilitaCommand disables this button, so an unsaved new record cannot reach here.
    ''' </summary>
    Private Sub cmdRetribuzioni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetribuzioni.Click
        Try
            If Not chkAttivo.Checked Then
                MessageBox.Show("Funzione non ammessa per i Giornalisti disattivati.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If


            Dim tComp As New DataTable
            Dim sSQL As String

            ' Rows are ordered by year, month and Riga, so Rows(0) is the earliest pay row of the
            ' period.
            sSQL = "SELECT * From WCOMP "
            sSQL = sSQL & " WHERE ID_Periodo = " & rifIDPeriodo
            sSQL = sSQL & " AND id_dipendente= " & pIDDipendente
            sSQL = sSQL & " order by Anno_comp, Mese_comp, Riga"
            Call Query_Select(sSQL, rifCodAzienda, tComp)
            If tComp.Rows.Count > 0 Then
                Call frmCompensi.ShowForm(pIDDipendente, tComp.Rows(0).Item("id_compenso"))
                Me.Close()
                Exit Sub
            End If
            frmCompensi.ShowForm(pIDDipendente, 0)
            Me.Close()

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdRetribuzioni_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the previous journalist. It does not use a row position; it compares against a key
    ''' built from surname, name and id.
    ''' </summary>
    Private Sub cmdPrecedente_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrecedente.Click
        Try
            Dim sSQL As String
            Dim tDiplav As New DataTable

            sSQL = "SELECT * "
            sSQL = sSQL & "FROM STORICO_DIP INNER JOIN DIPENDENTI ON STORICO_DIP.id_Dipendente = DIPENDENTI.id_Dipendente "
            sSQL = sSQL & "WHERE (((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ") "
            
            ' The flCoCoCo filter applies when rifUltimoAnno is before 2015 or, in later years,
            ' when the active-only view is on.
            If rifUltimoAnno < 2015 Then
                sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1"
            ElseIf fSoloAttivi Then
                sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1"
            End If
            ' The key is Trim(Cognome)+Trim(Nome)+id as text, compared with the same key built
            ' from the boxes. For example, ROSSI MARIO with id 42 gives "ROSSIMARIO42", and
            ' "ROSSILUCA7" sorts before it. The ids are compared as text, so for the same name
            ' "100" comes before "42".
            sSQL = sSQL & " AND ((Trim([DIPENDENTI].[Cognome])+Trim([DIPENDENTI].[Nome])+CStr([DIPENDENTI].[id_Dipendente])) < '"

            sSQL = sSQL & Apice((Trim(txtCognome.Text) & Trim(txtNome.Text))) & pIDDipendente & "')) "
            If fSoloAttivi Then
                sSQL = sSQL & " AND STORICO_DIP.Attivo = -1 "
            End If

            ' Descending order makes Rows(0) the record nearest before the current key.
            sSQL = sSQL & "ORDER BY DIPENDENTI.Cognome desc, DIPENDENTI.Nome desc, STORICO_DIP.id_dipendente desc ;"

            Call Query_Select(sSQL, rifCodAzienda, tDiplav)
            ' A hit also enables Next, since there is now a record after the one shown. A miss
            ' disables Previous and leaves the current record on screen.
            If tDiplav.Rows.Count > 0 Then
                Call ShowForm(tDiplav.Rows(0).Item("DIPENDENTI.id_dipendente"), fSoloAttivi)
                Me.cmdSuccessivo.Enabled = True
            Else
                Me.cmdPrecedente.Enabled = False
            End If

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdPrecedente_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the journalist has any Richieste_L17820 row with Status -1. The count test
    ''' gives the result.
    ''' </summary>
    Private Function getRichiestaL17820(ByVal pID_Dipendente As Long) As String
        Try
            Dim tRich As DataTable

            tRich = New DataTable
            sSQL = "SELECT Id_Richiesta from Richieste_L17820 where Id_Dipendente = " & pID_Dipendente
            sSQL = sSQL & " and Status = -1"
            Call Query_Select(sSQL, rifCodAzienda, tRich)
            Return tRich.Rows.Count > 0
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "getRichiestaL17820", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' True switches to edit mode: only Save and Cancel are enabled, and New, Pay, Print,
    ''' navigation and Close are all disabled. False is browse mode, the exact opposite. This also
    ''' overrides the cmdStampa state that ShowForm derives from flDipendente.
    ''' </summary>
    Private Sub AbilitaCommand(ByVal perSalvare As Boolean)
        cmdNuovo.Enabled = Not perSalvare
        cmdAnnulla.Enabled = perSalvare
        cmdSalva.Enabled = perSalvare
        cmdRetribuzioni.Enabled = Not perSalvare
        cmdStampa.Enabled = Not perSalvare
        cmdPrecedente.Enabled = Not perSalvare
        cmdSuccessivo.Enabled = Not perSalvare
        cmdChiudi.Enabled = Not perSalvare
    End Sub

    ''' <summary>
    ''' Moves to the next journalist by key, the mirror of cmdPrecedente_Click, with ascending order
    ''' so that Rows(0) is the nearest following record.
    ''' </summary>
    Private Sub cmdSuccessivo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSuccessivo.Click
        Try
            Dim sSQL As String
            Dim tDiplav As New DataTable

            sSQL = "SELECT * "
            sSQL = sSQL & "FROM STORICO_DIP INNER JOIN DIPENDENTI ON STORICO_DIP.id_Dipendente = DIPENDENTI.id_Dipendente "
            sSQL = sSQL & "WHERE (((STORICO_DIP.ID_Periodo)=" & rifIDPeriodo & ") "
            
            If rifUltimoAnno < 2015 Then
                sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1"
             ElseIf fSoloAttivi Then
                sSQL = sSQL & " AND STORICO_DIP.flCoCoCo = -1"
            End If
            ' This also limits the surname's first letter to the range given by the first two
            ' characters of sSelezioneElenco. For example, "AL" allows surnames from A to L.
            ' cmdPrecedente_Click applies no such range.
            sSQL = sSQL & " AND (left(DIPENDENTI.Cognome,1) >= '" & sSelezioneElenco.Substring(0, 1) & "' AND left(DIPENDENTI.Cognome,1) <= '" & sSelezioneElenco.Substring(1, 1) & "') "
            ' Same surname+name+id text key as cmdPrecedente_Click, compared with greater-than.
            sSQL = sSQL & " AND ((Trim([DIPENDENTI].[Cognome])+Trim([DIPENDENTI].[Nome])+CStr([DIPENDENTI].[id_Dipendente])) > '"
            sSQL = sSQL & Apice((Trim(txtCognome.Text) & Trim(txtNome.Text))) & pIDDipendente & "')) "
            If fSoloAttivi Then
                sSQL = sSQL & " AND STORICO_DIP.Attivo = -1"
            End If
            ' The order uses surname and name only. Among namesakes, the row returned first is the
            ' one that comes back first from the query.
            sSQL = sSQL & " ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome;"

            Call Query_Select(sSQL, rifCodAzienda, tDiplav)
            ' A hit enables Previous. A miss disables Next and keeps the current record on screen.
            If tDiplav.Rows.Count > 0 Then
                Call ShowForm(tDiplav.Rows(0).Item("DIPENDENTI.id_dipendente"), fSoloAttivi)
                Me.cmdPrecedente.Enabled = True
            Else
                Me.cmdSuccessivo.Enabled = False
            End If

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdSuccessivo_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Delete raises no KeyPress, so this is where deleting characters from the tax code enters
    ''' edit mode.
    ''' </summary>
    Private Sub txtCodiceFiscale_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCodiceFiscale.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' The tax code uses the same IsValidInputChar filter as the name fields. Uppercasing for the
    ''' checksum happens only in cmdSalva_Click.
    ''' </summary>
    Private Sub txtCodiceFiscale_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodiceFiscale.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Delete in the address enters edit mode, the same as in the other text boxes.
    ''' </summary>
    Private Sub txtIndirizzo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIndirizzo.KeyDown
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtIndirizzo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIndirizzo.KeyPress
        e.KeyChar = IsValidInputChar(e.KeyChar)
        AbilitaCommand(True)
    End Sub

    Private Sub meBonusDa_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' The same digit-only filter and edit-mode switch as meDataNascita_KeyPress.
    ''' </summary>
    Private Sub meBonusDa_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub meDecorrenza_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub meDecorrenza_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub meBonusA_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub meBonusA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub chkTFR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkTFR_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkDipendente_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtPosINPGI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Clicking Attivo enters edit mode. Saving then decides from the old and new state whether pay
    ''' rows are deleted or created.
    ''' </summary>
    Private Sub chkAttivo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAttivo.Click
        AbilitaCommand(True)
    End Sub

    Private Sub chkParasubordinato_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' In the masked birth-date box, both Backspace and Delete mark the record as being edited.
    ''' </summary>
    Private Sub meDataNascita_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles meDataNascita.KeyDown
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Only characters accepted by OnlyNum reach the mask; the separators come from the mask
    ''' itself.
    ''' </summary>
    Private Sub meDataNascita_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles meDataNascita.KeyPress
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Opens report 5 in frmStampe for the reference period in MM/YYYY form, with the month padded
    ''' to two digits. For example, month "3" of 2016 gives "03/2016".
    ''' </summary>
    Private Sub cmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStampa.Click
        frmStampe.ShowForm(5, rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno, Nothing, "", 0, 0)
    End Sub

    Private Sub rbtAssunzioneSi_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub rbtAssunzioneNo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AbilitaCommand(True)
    End Sub


    Private Sub chkDipendente_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkAttivo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAttivo.CheckedChanged
    End Sub

    Private Sub rbtAssunzioneSi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkParasubordinato_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub txtCap_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCap.TextChanged
    End Sub

    Private Sub txtAnzianità_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub txtAnzianità_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub txtAnzianità_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub rbtFondoComplementareSi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub rbtFondoComplementareSi_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AbilitaCommand(True)
    End Sub

    Private Sub rbtFondoComplementareNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub rbtFondoComplementareNo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        AbilitaCommand(True)
    End Sub

    Private Sub meBonusA_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub

    Private Sub meSgravio190_dal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub meSgravio190_dal_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub meSgravio190_dal_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub

    Private Sub meSgravio190_al_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub meSgravio190_al_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub meSgravio190_al_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub

    Private Sub meSgravio190_al_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Private Sub meBonusDa_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub

    Private Sub chkDelibera62_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkDelibera62_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkMassimaleAnnuo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub chkMassimaleAnnuo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub meDataNascita_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs) Handles meDataNascita.MaskInputRejected
    End Sub

    Private Sub meDataAssunzione_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then AbilitaCommand(True)
    End Sub

    Private Sub meDataAssunzione_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not OnlyNum(e.KeyChar) Then
            e.KeyChar = Chr(0)
        End If
        AbilitaCommand(True)
    End Sub

    Private Sub meDataAssunzione_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub


    Private Sub meDecorrenza_MaskInputRejected(ByVal sender As Object, ByVal e As System.Windows.Forms.MaskInputRejectedEventArgs)
    End Sub

    Private Sub txtCognome_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCognome.TextChanged
    End Sub

    Private Sub rbtAssunzioneNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        
    End Sub

    Private Sub cmdApriRichiestaL17820_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
 
    End Sub

    Private Sub TabPage3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub cmdEliminaRichiesta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
 
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If IsAttivo(pIDDipendente) = 0 Or Not chkAttivo.Checked = True Then
            MessageBox.Show("Operazione consentita solo per i Dipendenti con il Contratto Attivo già salvato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If pIDDipendente = 0 Then
            MessageBox.Show("Prima di accedere alla Richiesta è necessario completare la registrazione del Giornalista", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

  
    End Sub

    Private Sub meDataAssunzione_ModifiedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtIndirizzo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIndirizzo.TextChanged

    End Sub
End Class
