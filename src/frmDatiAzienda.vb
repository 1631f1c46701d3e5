''' <summary>
''' Form for viewing and editing one company's master data for one reference period, or for creating
''' a new company when no code is given. ShowForm first runs the version check in LoadContribuzione,
''' then either fills the fields from the AZIENDA row plus that period's storico_az values or leaves
''' them blank for insertion. The key and click handlers filter input and call AbilitaCommand(True),
''' so any change enables Salva and disables Uscita. cmdSalva_Click validates with Controlli and
''' then takes one of two paths. It either updates the company's own tables, or copies a template
''' database file, fills it and registers the company in the AZIENDE list. Both paths end by
''' updating the current-company state in Main and the MDI parent caption. frmCodiceAzienda is empty
''' for a new company and decides which path every method takes.
''' </summary>
Public Class frmDatiAzienda

    'parametri
    Private frmCodiceAzienda As String
    ''' <summary>
    ''' Year and month the form was opened with, kept so that cmdAnnulla_Click can reload the same
    ''' period.
    ''' </summary>
    Private frmAnno As Integer
    Private frmMese As Integer
    ''' <summary>
    ''' ID of the storico_az row for the loaded period, read in ShowForm.
    ''' </summary>
    Private frmIdPeriodo As Integer

    'parametri di controllo
    Private flFineLoad As Boolean
    ''' <summary>
    ''' True when ShowForm was called without a company code, meaning the form is inserting a new
    ''' company.
    ''' </summary>
    Private flNuova As Boolean

    ''' <summary>
    ''' An empty company code opens the form blank for a new company, and the year and month are
    ''' then ignored. The form is shown as an MDI child before any data is read.
    ''' </summary>
    Public Overloads Sub ShowForm(Optional ByVal sCodAzienda As String = "", _
                                  Optional iAnnoRif As Integer = 0, Optional iMeseRif As Integer = 0)
        Me.MdiParent = frmMDI
        Me.Show()

        ' Runs before the Try below. When the version check fails it closes and disposes this
        ' form, and loading stops.
        Call LoadContribuzione(sCodAzienda)
        If Me.IsDisposed Then Exit Sub

        Try

            ' Edit mode: the parameters are stored in the form fields so that Annulla and Salva
            ' can reuse them.
            If sCodAzienda <> "" Then
                Me.frmCodiceAzienda = sCodAzienda
                frmAnno = iAnnoRif
                frmMese = iMeseRif
                flNuova = False

                Dim AzTable As New DataTable
                Dim sSQL As String

                sSQL = "SELECT AZIENDA.* "
                ' Each subquery picks one column of the storico_az row for the requested year and
                ' month. The single result row therefore carries both the company's fields and
                ' that period's settings.
                sSQL = sSQL & ",(select flGS from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as flGS "
                sSQL = sSQL & ",(select flGP from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as flGP "
                sSQL = sSQL & ",(select id_periodo from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as id_periodo "
                sSQL = sSQL & ",(select Cod_contribuzione from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as Cod_contribuzione "
                sSQL = sSQL & ",(select Cod_contratto from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as Cod_contratto "
                sSQL = sSQL & ",(select flDecontribuzioneSud from storico_az where anno_rif=" & iAnnoRif & " and mese_rif=" & iMeseRif & ") as DecontribuzioneSud "
                sSQL = sSQL & " FROM AZIENDA "

                ' The company code is passed along with the SQL. The same code names the
                ' per-company database file that cmdSalva_Click creates.
                Call ManageDB.Query_Select(sSQL, sCodAzienda, AzTable)

                ' Only the first row is read. An empty result throws here, and the error lands in
                ' the Catch below.
                With AzTable.Rows(0)

                    'imposto il periodo
                    frmIdPeriodo = CInt(.Item("id_periodo") & "")

                    txtPosINPGI.Text = RTrim(CStr(.Item("Cod_Azienda"))) & ""
                    txtRagSoc1.Text = RTrim(CStr(.Item("Ragione_Sociale1"))) & ""
                    txtRagSoc2.Text = RTrim(CStr(.Item("Ragione_Sociale2"))) & ""
                    ' The company code and the name group are locked in edit mode, so the
                    ' company's identity cannot be changed. Controlli also skips its duplicate
                    ' checks when frmCodiceAzienda is set.
                    grbRagioneSociale.Enabled = False
                    lblPosINPGI.Enabled = False
                    txtPosINPGI.Enabled = False
                    txtPartitaIVA.Text = RTrim(LTrim(.Item("P_IVA") & "")) & ""
                    txtCodFiscale.Text = RTrim(LTrim(.Item("Cod_Fiscale"))) & ""

                    ' The string is converted implicitly to Boolean, so a stored "-1" or "True"
                    ' checks the box. A null field gives "", which fails to convert and throws.
                    chkNO_PIVA.Checked = .Item("flNO_PIVA") & ""
                    ' Same enable/clear rule as chkNO_PIVA_Click: with the flag set, the partita
                    ' IVA box is emptied and locked.
                    If chkNO_PIVA.Checked = True Then
                        txtPartitaIVA.Text = ""
                        txtPartitaIVA.Enabled = False
                    Else
                        txtPartitaIVA.Enabled = True
                    End If

                    txtIndirizzo.Text = RTrim(CStr(.Item("Indirizzo"))) & ""
                    txtLocalita.Text = RTrim(CStr(.Item("Localita"))) & ""
                    txtCap.Text = RTrim(CStr(.Item("Cap"))) & ""
                    txtProvincia.Text = RTrim(CStr(.Item("Provincia"))) & ""

                    ' Of the fields read here, only the PEC address is tested for null. The other
                    ' CStr calls would throw on a null value.
                    If .IsNull("Indirizzo_PEC") Then
                        txtPEC.Text = ""
                    Else
                        txtPEC.Text = RTrim(CStr(.Item("Indirizzo_PEC"))) & ""
                    End If

                    ' The month is shown with two digits, e.g. 3 becomes "03".
                    txtMese.Text = iMeseRif.ToString.PadLeft(2, "0")
                    txtAnno.Text = iAnnoRif
                End With

                ' In edit mode the period is fixed to the one passed in.
                grbPeriodo.Enabled = False

            Else
                flNuova = True
                txtMese.Focus()

            End If
            If Main.rifUltimoAnno * 100 + Main.rifUltimoMese < 202010 Then
            End If

            ' The form starts unmodified: Salva is disabled and Uscita enabled until a handler
            ' calls AbilitaCommand(True).
            Call AbilitaCommand(False)

        Catch ex As Exception
            ' Logs the VB Err number and description under this form's name and the method name,
            ' then shows a generic error. Every method here follows the same pattern.
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "ShowForm", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the Versione field of the template's AZIENDA table, only when a company code is
    ''' given. On failure it closes and disposes the form, and the caller checks IsDisposed
    ''' afterwards.
    ''' </summary>
    Public Overloads Sub LoadContribuzione(ByVal sCodAzienda As String)

        Try

            If sCodAzienda <> "" Then

                Dim sSQL As String

                sSQL = "SELECT Versione "
                sSQL = sSQL & "FROM Azienda"

                Dim Versione As Long

                Dim AziendaTable As New DataTable
                Call ManageDB.Query_Select_Template(sSQL, AziendaTable)
                ' Dots are removed before the number is read, so for example "1.2.3" becomes 123.
                ' That number is then compared with the minimum below.
                Versione = CLng(Replace(AziendaTable.Rows(0).Item("Versione"), ".", ""))
                If Versione < 50100 Then
                    MessageBox.Show("L'archivio di base non è aggiornato" & " (versione " & AziendaTable.Rows(0).Item("Versione") & ")" & vbNewLine & "Impossibile proseguire l'operazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    ' Close raises frmDatiAzienda_FormClosed, which itself shows either frmMain or
                    ' the company list before the explicit Show below.
                    Me.Close()
                    Me.Dispose()
                    frmElencoAziende.Show()
                    Exit Sub
                End If

            End If

            flFineLoad = False

            flFineLoad = True

        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "LoadContribuzione", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Cod_contratto for a contribution code, from the company's database when a code is
    ''' given and from the template otherwise. If anything fails, the error is reported and the
    ''' Integer default 0 is returned.
    ''' </summary>
    Private Function getContratto(ByVal pCodContribuzione As Integer, ByVal sCodAzienda As String) As Integer
        Try

            Dim CercaContratto As New DataTable

            sSQL = "SELECT Cod_contratto "
            sSQL = sSQL & "FROM TAB_CONTRIBUZIONE "
            sSQL = sSQL & "where Cod_contribuzione = " & pCodContribuzione
            If sCodAzienda <> "" Then
                Call ManageDB.Query_Select(sSQL, sCodAzienda, CercaContratto)
            Else
                Call ManageDB.Query_Select_Template(sSQL, CercaContratto)
            End If

            With CercaContratto.Rows(0)
                ' Only the first matching row counts. No match makes Rows(0) throw, so the
                ' function returns 0 through the Catch.
                Return .Item("Cod_contratto")
            End With

        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "getContratto", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    Private Sub cmdApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        grbRagioneSociale.Enabled = False
    End Sub

    ''' <summary>
    ''' The Delete key raises KeyDown but not KeyPress, so each editable box has a KeyDown handler
    ''' that marks the form as changed.
    ''' </summary>
    Private Sub txtCap_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCap.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    ''' <summary>
    ''' Rejected characters are overwritten before the TextBox handles them. Any key press, even a
    ''' rejected one, enables Salva.
    ''' </summary>
    Private Sub txtCap_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCap.KeyPress
        If Not OnlyNum(CStr(e.KeyChar), False) Then
            e.KeyChar = ""
        End If
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtCodValidazione_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

    End Sub

    ''' <summary>
    ''' Annulla stays enabled at all times. Salva and Uscita are always in opposite states, so with
    ''' unsaved changes the user must save or cancel before the exit button works.
    ''' </summary>
    Private Sub AbilitaCommand(ByVal perSalvare As Boolean)

        cmdAnnulla.Enabled = True
        cmdSalva.Enabled = perSalvare
        cmdUscita.Enabled = Not perSalvare

    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure, showing a warning, focusing
    ''' that field and returning False. It returns True only when every check passes, and False on
    ''' any exception.
    ''' </summary>
    Private Function Controlli() As Boolean
        Try

            If RTrim(txtMese.Text) = "" Then
                MessageBox.Show("Valorizzare il mese.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtMese.Focus()
                Return False
            End If

            If RTrim(txtAnno.Text) = "" Then
                MessageBox.Show("Valorizzare l'anno.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtAnno.Focus()
                Return False
            End If

            'controlli su Cod. posizione INPGI
            If RTrim(txtPosINPGI.Text) = "" Then
                MessageBox.Show("Valorizzare la posizione INPGI.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPosINPGI.Focus()
                Return False
            End If

            ' The emptiness test above uses RTrim, while this length test uses Trim, so leading
            ' spaces do not count toward the 4 characters.
            If Len(Trim(txtPosINPGI.Text)) <> 4 Then
                MessageBox.Show("La posizione INPGI deve essere di 4 caratteri", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPosINPGI.Focus()
                Return False
            End If

            ' Only the last three characters must be numeric, so the first character may be a
            ' letter. For example "A123" passes and "AB12" fails.
            If Not IsNumeric(Microsoft.VisualBasic.Right(txtPosINPGI.Text, 3)) Then
                MessageBox.Show("Formato del Codice della posizione INPGI non ammesso", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtPosINPGI.Focus()
                Return False
            End If

            If RTrim(txtCodFiscale.Text) = "" Then
                MessageBox.Show("Valorizzare il Codice fiscale", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCodFiscale.Focus()
                Return False
            End If

            If RTrim(txtRagSoc1.Text) = "" Then
                MessageBox.Show("Valorizzare la ragione sociale.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtRagSoc1.Focus()
                Return False
            End If

            ' The fiscal code is accepted at 11 or 16 characters only. An 11-character code is
            ' checked with the same routine as the partita IVA, and a 16-character one with
            ' ControllaCF on its upper-case form.
            If Len(txtCodFiscale.Text) <> 11 And Len(txtCodFiscale.Text) <> 16 Then
                MessageBox.Show("Lunghezza errata del Cod. fiscale.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCodFiscale.Focus()
                Return False
            End If

            ' VB's And does not short-circuit, so ControllaPIVA also runs on 16-character codes.
            ' Its result only matters when the length is 11.
            If Len(txtCodFiscale.Text) = 11 And Not ControllaPIVA(txtCodFiscale.Text) Then
                MessageBox.Show("Cod. fiscale formalmente errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCodFiscale.Focus()
                Return False
            End If

            If Len(txtCodFiscale.Text) = 16 And Not ControllaCF(UCase(txtCodFiscale.Text)) Then
                MessageBox.Show("Cod. fiscale formalmente errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCodFiscale.Focus()
                Return False
            End If

            ' The partita IVA is checked only when chkNO_PIVA is unchecked. When it is checked,
            ' the field was emptied and disabled by the load logic or by the click handler.
            If chkNO_PIVA.Checked = False Then

                If RTrim(txtPartitaIVA.Text) = "" Then
                    MessageBox.Show("Valorizzare la Partita IVA.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPartitaIVA.Focus()
                    Return False
                End If

                If Len(txtPartitaIVA.Text) <> 11 Then
                    MessageBox.Show("Lunghezza errata della Partita IVA.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPartitaIVA.Focus()
                    Return False
                End If

                If Len(txtPartitaIVA.Text) = 11 And Not ControllaPIVA(txtPartitaIVA.Text) Then
                    MessageBox.Show("Partita IVA formalmente errata.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPartitaIVA.Focus()
                    Return False
                End If

            End If

            ' Insert-mode checks. The company code must not already be in the AZIENDE list, which
            ' is queried with an empty company code. Its database file must not exist yet either.
            If frmCodiceAzienda = "" Then
                'controlli in fase di inserimento
                'controllo che l'azienda non esista
                Dim CercaAzienda As DataTable
                Dim strSql As String

                CercaAzienda = New DataTable

                strSql = "SELECT CodAzienda FROM AZIENDE WHERE CodAzienda='" & Generic.Apice(txtPosINPGI.Text) & "'"
                Call ManageDB.Query_Select(strSql, "", CercaAzienda)

                If CercaAzienda.Rows.Count > 0 Then
                    MessageBox.Show("L'azienda risulta già presente nel registro.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                ' The file name is built from the DB location, the prefix, the code and
                ' Main.rifTipoRAI, the same formula used for the copy and for the cleanup in
                ' cmdSalva_Click. rifTipoRAI is set before Controlli runs, so all three names
                ' match.
                If System.IO.File.Exists(Generic.GetLocazioneDB() & "dbDASM" & txtPosINPGI.Text & Main.rifTipoRAI & ".mdb") Then
                    MessageBox.Show("Il dB dell'azienda risulta già presente.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

            End If

            Controlli = True

        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "Controlli", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Controlli = False
        End Try
    End Function

    ''' <summary>
    ''' Saves the form in one of two ways: it updates an existing company, or it creates a new
    ''' company's database file, fills it and registers the company globally. Either way it then
    ''' updates the shared current-company state in Main and the MDI caption.
    ''' </summary>
    Private Sub cmdSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSalva.Click

        Try

            Dim sSQL() As String
            Dim frmCodContratto, frmCodContribuzione As Integer

            frmCodContribuzione = 0
            frmCodContratto = 0

            If frmCodiceAzienda <> "" Then
                ' Only edits ask for confirmation, with No as the default button. Exiting here
                ' still runs Finally.
                If MessageBox.Show("Si conferma il salvataggio delle modifiche ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
            End If

            ' Lets pending UI messages run before the wait indicator is shown. Finally clears the
            ' indicator with Attesa("").
            Application.DoEvents()
            Call Main.Attesa("Elaborazione")

            ' Must come before Controlli and the file copy, because rifTipoRAI is part of the
            ' database file name both of them build.
            If frmCodiceAzienda <> "0152" Then
                Main.rifTipoRAI = "C"
            End If
            ' A failed validation exits through Finally, which disables Salva again until the next
            ' edit.
            If Not Controlli() Then Exit Sub

            If frmCodiceAzienda <> "" Then
                frmCodContribuzione = 99
                frmCodContratto = Main.getCodContratto(CInt(Main.rifUltimoMese), CInt(Main.rifUltimoAnno), Nothing)
            End If
            If frmCodiceAzienda <> "" Then
                'UPDATE
                ReDim sSQL(2)

                ' Has no WHERE clause, so it sets these columns on every AZIENDA row of the
                ' company's database. ShowForm also reads only the first row.
                sSQL(0) = "UPDATE AZIENDA SET "
                sSQL(0) = sSQL(0) & " Cod_Fiscale='" & Generic.Apice(txtCodFiscale.Text) & "'"
                sSQL(0) = sSQL(0) & " ,P_IVA='" & Generic.Apice(txtPartitaIVA.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Indirizzo='" & Generic.Apice(txtIndirizzo.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Cap='" & Generic.Apice(txtCap.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Localita='" & Generic.Apice(txtLocalita.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Provincia='" & Generic.Apice(txtProvincia.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Ragione_Sociale1='" & Generic.Apice(txtRagSoc1.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Ragione_Sociale2='" & Generic.Apice(txtRagSoc2.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Indirizzo_PEC='" & Generic.Apice(txtPEC.Text) & "'"
                ' The flag is written as -1 for checked and 0 for unchecked, the same values this
                ' file writes to the other flag columns.
                sSQL(0) = sSQL(0) & " , flNO_PIVA ='" & IIf(chkNO_PIVA.Checked = True, -1, 0) & "'"

                sSQL(1) = "UPDATE Storico_Az SET "
                sSQL(1) = sSQL(1) & " flGP = 0 "
                sSQL(1) = sSQL(1) & ", flGS = -1"
                sSQL(1) = sSQL(1) & ", Cod_Contribuzione = 99"
                sSQL(1) = sSQL(1) & ", Cod_Contratto = 1"
                ' Both statements are sent together in one transactional call, against the
                ' company's own code.
                Call ManageDB.Query_Execute_Trans(sSQL, frmCodiceAzienda)
                rifRagSocAzienda = Apice(txtRagSoc1.Text.Trim())
            Else
                'dobbiamo inserire anche la nuova azienda
                'Su dB GLOBALE
                'Copio il database template dentro alla cartella dell'EMPLOYER
                Dim dbPath As String
                ' The new company's database starts as a copy of the template file from the
                ' application folder. File.Copy throws if the target exists, which Controlli has
                ' already ruled out.
                dbPath = Generic.GetApplicationPath() & "Template\dbNORLEBEXBase.mdb"
                System.IO.File.Copy(dbPath, GetLocazioneDB() & "dbDASM" & txtPosINPGI.Text & Main.rifTipoRAI & ".mdb")

                IsInvalidDbAzienda(txtPosINPGI.Text)

                'devo anche inserire nello storico il periodo
                ReDim sSQL(2)

                ' This is an UPDATE rather than an INSERT because the copied template is expected
                ' to hold the AZIENDA row already. It also writes the company code into that row.
                sSQL(0) = "UPDATE AZIENDA SET "
                sSQL(0) = sSQL(0) & " Cod_azienda='" & Generic.Apice(txtPosINPGI.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Cod_Fiscale='" & Generic.Apice(txtCodFiscale.Text) & "'"
                sSQL(0) = sSQL(0) & " ,P_IVA='" & Generic.Apice(txtPartitaIVA.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Ragione_Sociale1='" & Generic.Apice(txtRagSoc1.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Ragione_Sociale2='" & Generic.Apice(txtRagSoc2.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Indirizzo='" & Generic.Apice(txtIndirizzo.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Cap='" & Generic.Apice(txtCap.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Localita='" & Generic.Apice(txtLocalita.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Provincia='" & Generic.Apice(txtProvincia.Text) & "'"
                sSQL(0) = sSQL(0) & " ,Indirizzo_PEC='" & Generic.Apice(txtPEC.Text) & "'"
                sSQL(0) = sSQL(0) & " , flNO_PIVA ='" & IIf(chkNO_PIVA.Checked = True, -1, 0) & "'"

                ' Creates the first period row for the chosen year and month, with the same flag
                ' and code values the edit path writes.
                sSQL(1) = "INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) "
                sSQL(1) = sSQL(1) & " VALUES ("
                sSQL(1) = sSQL(1) & CInt(txtAnno.Text)
                sSQL(1) = sSQL(1) & "," & CInt(txtMese.Text)
                sSQL(1) = sSQL(1) & ", 0, -1, 99, 1)"

                ' Runs against the new file, identified by the code just typed, since
                ' frmCodiceAzienda is still empty.
                Call ManageDB.Query_Execute_Trans(sSQL, txtPosINPGI.Text)

                ' sSQL(0) is reused for the global company list. The month is padded (3 becomes
                ' "03") and the year is stored as text.
                sSQL(0) = "INSERT INTO AZIENDE (CodAzienda, RagioneSociale, UltimoMese, UltimoAnno, TipoRAI)"
                sSQL(0) = sSQL(0) & " VALUES ("
                sSQL(0) = sSQL(0) & "'" & Generic.Apice(txtPosINPGI.Text) & "'"
                sSQL(0) = sSQL(0) & " ,'" & Generic.Apice(txtRagSoc1.Text) & "'"
                sSQL(0) = sSQL(0) & " ,'" & Generic.Apice(txtMese.Text.PadLeft(2, "0"c)) & "'"
                sSQL(0) = sSQL(0) & " ,'" & Generic.Apice(txtAnno.Text) & "'"
                sSQL(0) = sSQL(0) & " ,'" & Generic.Apice(Main.rifTipoRAI) & "'"
                sSQL(0) = sSQL(0) & ")"

                ' If this insert fails after the new file has been filled, the Catch deletes the
                ' file. The company is then neither in the list nor on disk.
                Call ManageDB.Query_Execute(sSQL(0), "", True)

                ' Set before the query below, which passes Main.rifCodAzienda to reach the new
                ' database.
                Main.rifCodAzienda = txtPosINPGI.Text

                ' The highest ID_Periodo in the new database's STORICO_AZ becomes the current
                ' period in Main.
                sSQL(0) = "SELECT max(ID_Periodo) as idPeriodo FROM STORICO_AZ"

                Dim Dt As New DataTable
                Call ManageDB.Query_Select(sSQL(0), Main.rifCodAzienda, Dt)
                Main.rifIDPeriodo = Dt.Rows(0).Item("idPeriodo")

            End If


            ' Shared by both paths: Main now points to the saved company and to the period typed
            ' in the form.
            Main.rifCodAzienda = txtPosINPGI.Text
            Main.rifRagSocAzienda = Apice(txtRagSoc1.Text.Trim())

            ' The text is assigned as is. rifUltimoMese is padded only when the caption is built.
            Main.rifUltimoMese = txtMese.Text
            Main.rifUltimoAnno = txtAnno.Text

            ' The caption is built in two steps. Tag keeps the base text with name and code, then
            ' the period is appended, e.g. month 3 shows as "03/" followed by the year.
            Me.MdiParent.Text = "DASM - " & Trim(txtRagSoc1.Text) & "  [" & txtPosINPGI.Text & "]"

            Me.MdiParent.Tag = Me.MdiParent.Text
            Me.MdiParent.Text = Me.MdiParent.Tag & "     periodo: " & Main.rifUltimoMese.PadLeft(2, "0"c) & "/" & Main.rifUltimoAnno

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Only in insert mode is there a newly copied file to remove. The name is rebuilt with
            ' the same rifTipoRAI value used for the copy.
            If frmCodiceAzienda = "" Then
                System.IO.File.Delete(Generic.GetLocazioneDB() & "dbDASM" & txtPosINPGI.Text & Main.rifTipoRAI & ".mdb")
            End If
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "cmdSalva_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every exit, including the early returns at the confirmation and at
            ' validation, so Salva ends disabled and the wait indicator is cleared.
            Call AbilitaCommand(False)
            Call Main.Attesa("")
        End Try

    End Sub

    Private Sub txtLocalita_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLocalita.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtLocalita_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLocalita.KeyPress
        ' IsValidInputChar returns the character to keep, and the result replaces the typed key.
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtProvincia_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProvincia.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtProvincia_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtProvincia.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    ''' <summary>
    ''' Discards edits by re-running ShowForm with the stored code and period. This repeats the
    ''' version check and reloads the fields from the database. With an empty stored code, the form
    ''' returns to its blank new-company state.
    ''' </summary>
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        ShowForm(frmCodiceAzienda, frmAnno, frmMese)
        Call AbilitaCommand(False)
    End Sub

    ''' <summary>
    ''' Close raises FormClosed, which decides whether frmMain or the company list is shown next.
    ''' </summary>
    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' The month and year boxes accept digits only. Unlike the other boxes, they do not enable
    ''' Salva.
    ''' </summary>
    Private Sub txtMese_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMese.KeyPress
        If Not Generic.OnlyNum(CStr(e.KeyChar), False) Then
            e.KeyChar = ""
        End If
    End Sub

    Private Sub txtAnno_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAnno.KeyPress
        If Not Generic.OnlyNum(CStr(e.KeyChar), False) Then
            e.KeyChar = ""
        End If
    End Sub

    ''' <summary>
    ''' Months above 12, and month 0, are rejected when the field loses focus.
    ''' </summary>
    Private Sub txtMese_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMese.LostFocus
        ' The empty check keeps CInt from throwing on an empty box. Focus is returned to the
        ' field, so the user stays there until the month is valid.
        If txtMese.Text <> "" Then
            If CInt(txtMese.Text) > 12 Or CInt(txtMese.Text) < 1 Then
                MessageBox.Show("Mese errato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtMese.Focus()
            End If
        End If

    End Sub

    Private Sub cmdImporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImporta.Click

    End Sub

    ''' <summary>
    ''' After closing, the main form is shown when Main holds a current company, otherwise the
    ''' company list. This also runs when LoadContribuzione closes the form.
    ''' </summary>
    Private Sub frmDatiAzienda_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Main.rifCodAzienda <> "" Then
            frmMain.Show()
        Else
            frmElencoAziende.Show()
        End If
    End Sub

    Private Sub txtPosINPGI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPosINPGI.KeyDown

    End Sub

    ''' <summary>
    ''' Filters each character like the other text fields and marks the form as changed.
    ''' </summary>
    Private Sub txtPosINPGI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPosINPGI.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtRagSoc1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRagSoc1.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtRagSoc1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRagSoc1.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtRagSoc2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtRagSoc2.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtRagSoc2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRagSoc2.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtRagSoc2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRagSoc2.TextChanged

    End Sub

    Private Sub txtIndirizzo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtIndirizzo.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtIndirizzo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIndirizzo.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtPEC_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPEC.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    ''' <summary>
    ''' The PEC field has no character filter, unlike the other address fields. Any key only enables
    ''' Salva.
    ''' </summary>
    Private Sub txtPEC_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPEC.KeyPress
        Call AbilitaCommand(True)
    End Sub


    Private Sub txtPartitaIVA_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPartitaIVA.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    ''' <summary>
    ''' The partita IVA accepts digits only, matching the 11-digit check in Controlli.
    ''' </summary>
    Private Sub txtPartitaIVA_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPartitaIVA.KeyPress
        If Not Generic.OnlyNum(CStr(e.KeyChar), False) Then
            e.KeyChar = ""
        End If
        Call AbilitaCommand(True)
    End Sub

    Private Sub chkNumDip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Like the key handlers, these click and selection handlers only mark the form as changed.
    ''' </summary>
    Private Sub chkGestPrincipale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AbilitaCommand(True)
    End Sub

    Private Sub chkGestSeparata_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AbilitaCommand(True)
    End Sub


    ''' <summary>
    ''' Imports employees from the Foglio1 table of an external Access file into the current
    ''' company's database. For each source row it builds three statements: a DIPENDENTI insert,
    ''' then STORICO_DIP and WCOMP inserts that look up the new id_dipendente by fiscal code. All
    ''' three run as one transaction on a shared connection.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim sSQL(3) As String
        Dim OldDasmDT As New DataTable

        Dim i As Integer

        Dim dr As DataRow


        Main.sSQL = "SELECT Foglio1.* "

        Main.sSQL = Main.sSQL & " FROM Foglio1"

        ' This read runs before the Try, so its failures are not handled by this method's Catch.
        Call ManageDB.OldDASM_Query_Select(Main.sSQL, "c:\daZona\db16.mdb", OldDasmDT)

        Dim conn As New OleDb.OleDbConnection

        Try
            ' One connection is opened for Main.rifCodAzienda and reused for every row. Finally
            ' closes it.
            conn = ManageDB.OpenDBConnection(Main.rifCodAzienda)
            For i = 0 To OldDasmDT.Rows.Count - 1
                ReDim sSQL(4)
                Application.DoEvents()
                dr = OldDasmDT.Rows(i)

                ' DIPENDENTI must be inserted first in the array, because the two later statements
                ' select id_dipendente from it by cod_fiscale.
                sSQL(0) = "INSERT INTO DIPENDENTI (Cod_fiscale, Cognome, Nome,"
                sSQL(0) = sSQL(0) & " Data_nascita,  Loc_nascita, Prov_nascita, Sesso, Indirizzo, Loc_residenza, "
                sSQL(0) = sSQL(0) & " Prov_residenza, Cap_residenza, Nazione_residenza)"
                sSQL(0) = sSQL(0) & " VALUES ("
                sSQL(0) = sSQL(0) & "'" & Generic.Apice(dr("Cod_Fiscale")) & "'"
                sSQL(0) = sSQL(0) & ", '" & Generic.Apice(OldDasmDT.Rows(i).Item("Cognome")) & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Nome")) & "'"
                ' The birth date is copied as quoted text only when its trimmed form is exactly 10
                ' characters. Null values, and values of any other length, become NULL.
                If dr.IsNull("Data_Nascita") Then
                    sSQL(0) = sSQL(0) & ",NULL"
                Else
                    If Len(Trim(dr("Data_Nascita"))) = 10 Then
                        sSQL(0) = sSQL(0) & ",'" & dr("Data_Nascita") & "'"
                    Else
                        sSQL(0) = sSQL(0) & ",NULL"
                    End If
                End If
                ' Appending "" turns a null field into an empty string, so Apice receives text.
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Loc_Nascita") & "") & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Prov_Nascita") & "") & "'"
                sSQL(0) = sSQL(0) & ",'" & dr("Sesso") & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Indirizzo") & "") & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Loc_Residenza") & "") & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Prov_Residenza") & "") & "'"
                sSQL(0) = sSQL(0) & ",'" & dr("Cap_Residenza") & "'"
                sSQL(0) = sSQL(0) & ",'" & Generic.Apice(dr("Nazione_Residenza") & "") & "'"
                sSQL(0) = sSQL(0) & ")"

                sSQL(1) = "INSERT INTO STORICO_DIP (id_dipendente, ID_Periodo, Attivo, Nuovo, Modificato, Cessato, Conguaglio, "
                sSQL(1) = sSQL(1) & " flDipendente, flCoCoCo)"
                sSQL(1) = sSQL(1) & " SELECT id_dipendente "
                ' The period comes from Main.rifIDPeriodo, so a current period must already be
                ' set. Attivo and flCoCoCo are written as -1, and Nuovo, Modificato, Cessato,
                ' Conguaglio and flDipendente as 0.
                sSQL(1) = sSQL(1) & "," & Main.rifIDPeriodo
                sSQL(1) = sSQL(1) & ",-1"
                sSQL(1) = sSQL(1) & ",0,0"
                sSQL(1) = sSQL(1) & ",0"
                sSQL(1) = sSQL(1) & ",0"
                sSQL(1) = sSQL(1) & ",0"
                sSQL(1) = sSQL(1) & ",-1"
                sSQL(1) = sSQL(1) & " FROM DIPENDENTI where cod_fiscale = '" & dr("Cod_Fiscale") & "'"

                ''riga 1
                sSQL(3) = "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, Cod_ARP, Modificato, m_Infortuni) "
                ' Adds component row 1 for the current period, with competence year and month
                ' taken from Main.rifUltimoAnno and Main.rifUltimoMese.
                sSQL(3) = sSQL(3) & " SELECT ID_Dipendente, " & Main.rifIDPeriodo & ",1,"
                sSQL(3) = sSQL(3) & Main.rifUltimoAnno & "," & CInt(Main.rifUltimoMese) & ",1,0,0,0,0 "
                sSQL(3) = sSQL(3) & " FROM DIPENDENTI where cod_fiscale = '" & dr("Cod_Fiscale") & "'"

                ' The statements are already fully built, so the row reference is no longer needed
                ' before execution.
                dr = Nothing
                ' Each employee is executed as its own transactional call. An exception in any row
                ' ends the loop and is logged under the name ImportaOldDasm.
                Call ManageDB.Connection_Execute_Trans(sSQL, conn)

            Next

        Catch ex As Exception
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "ImportaOldDasm", Err.Number, Err.Description)
            MessageBox.Show("Errore nella procedura di IMPORT.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If conn.State <> ConnectionState.Closed Then conn.Close()
        End Try

    End Sub

    Private Sub cmbContribuzione_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call AbilitaCommand(True)

    End Sub

    Private Sub txtCodFiscale_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCodFiscale.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call AbilitaCommand(True)
        End If
    End Sub

    Private Sub txtCodFiscale_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCodFiscale.KeyPress
        e.KeyChar = Generic.IsValidInputChar(e.KeyChar)
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtPartitaIVA_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPartitaIVA.TextChanged

    End Sub

    Private Sub frmDatiAzienda_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub chkGestPrincipale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkNO_PIVA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNO_PIVA.CheckedChanged

    End Sub

    ''' <summary>
    ''' Applies the same rule as ShowForm: checking the box clears and locks the partita IVA, and
    ''' unchecking it unlocks the field. The click also marks the form as changed.
    ''' </summary>
    Private Sub chkNO_PIVA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNO_PIVA.Click
        If chkNO_PIVA.Checked = True Then
            txtPartitaIVA.Text = ""
            txtPartitaIVA.Enabled = False
        Else
            txtPartitaIVA.Enabled = True
        End If
        Call AbilitaCommand(True)
    End Sub

    Private Sub txtCap_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCap.TextChanged

    End Sub

    Private Sub txtPosINPGI_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPosINPGI.TextChanged

    End Sub

    Private Sub txtAnno_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnno.TextChanged

    End Sub

    Private Sub txtCodFiscale_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCodFiscale.TextChanged

    End Sub

    Private Sub opbTFR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub opbIntSalariali_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub txtRagSoc1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRagSoc1.TextChanged

    End Sub

    Private Sub opbContribuzione_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkNumDip_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkDecontribuzioneSud_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub chkDecontribuzioneSud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call AbilitaCommand(True)

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TabControl1_Selected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlEventArgs)

    End Sub
End Class
