' Keeps a registry of companies, each backed by its own database file, and lets the user open,
' import, remove or refresh them. Every change first runs ControllaPeriodi, which copies each
' company's newest period and name from its file into the AZIENDE table (or blanks them if the
' file is missing or unreadable). LoadAziende then rebuilds the list from that table. The list
' carries each row's code, name, period and, in a zero-width fourth column, its tipoRAI value,
' which the open and delete paths read back. Opening a company stores the selection in the outer
' rifCodAzienda, rifTipoRAI and rifRagSocAzienda values before the period form is shown.
Imports System.IO

Public Class frmElencoAziende
    ''' <summary>
    ''' Index of the column the list was last sorted on; -1 matches no column, so the first click on
    ''' any header starts an ascending sort.
    ''' </summary>
    Dim sortColumn As Integer = -1

    Public Sub New()
        InitializeComponent()
        ' MDI child before its window is made: under Mono a form that becomes a child only in its
        ' Load keeps its first window, which gets messages after the form is closed.
        MdiParent = frmMDI
    End Sub

    Private Sub frmElencoAziende_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The parent title is reset to the bare name here because ApriAzienda appends the
            ' company name and code to it, and this form is shown again when the user comes back
            ' to the list.
            MdiParent = frmMDI
            MdiParent.Text = "NORLEBEX"

            Dim objToolStrip As ToolStripMenuItem
            ' Utility menu items are looked up by key; a missing key returns Nothing, so the next
            ' line throws and control goes to the catch below.
            objToolStrip = CType(MdiParent.MainMenuStrip.Items("UtilityToolStripMenuItem"), ToolStripMenuItem)
            objToolStrip.DropDownItems("GeneraScioperoToolStripMenuItem").Enabled = False
            objToolStrip.DropDownItems("RicalcoloConToolStripMenuItem").Enabled = False
            objToolStrip.DropDownItems("AggiornaTabelleToolStripMenuItem").Enabled = False
            objToolStrip.DropDownItems("SpostaNominativiToolStripMenuItem").Enabled = False
            objToolStrip.DropDownItems("TabelleDiBaseToolStripMenuItem").Enabled = False

            ' The refresh must come before the load, so the list shows the periods just read from
            ' each company file rather than the stale registry values.
            ControllaPeriodi()
            LoadAziende()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmElencoAziende_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The open, delete and realign buttons are enabled only when the list has at least one row.
    ''' </summary>
    Private Sub AbilitaDisabilitaPulsanti()
        If lstElencoAziende.Items.Count = 0 Then
            cmdApri.Enabled = False
            cmdElimina.Enabled = False
            cmdAllinea.Enabled = False
        Else
            cmdApri.Enabled = True
            cmdElimina.Enabled = True
            cmdAllinea.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Every value has its single quotes doubled before it goes between quotes, so "O'K" becomes
    ''' "O''K"; the name goes through Apice instead. The WHERE clause matches both code and tipoRAI,
    ''' so only the row for that exact file is updated.
    ''' </summary>
    Private Function CreaStringaUpdate(ByVal Mese As String, ByVal Anno As String, ByVal tipoRAI As String, ByVal cod As String, ByVal pRagSoc As String) As String
        Dim Sql As String

        Sql = "UPDATE AZIENDE SET RagioneSociale = '" + Apice(pRagSoc) + "' ,  UltimoMese = '" + Mese.Replace("'", "''") + "'"
        Sql = Sql + ", UltimoAnno='" + Anno.Replace("'", "''") + "'"
        Sql = Sql + " WHERE CodAzienda='" + cod.Replace("'", "''") + "' and tipoRAI = '" + tipoRAI.Replace("'", "''") + "'"

        Return Sql
    End Function

    Private Sub ControllaPeriodi()
        '****************************************************************************
        '-- CARICO LE AZIENDE GIA INSERITE NEL REGISTRO
        '****************************************************************************
        Dim strSql As String
        Dim rsAziende As DataTable
        Dim intRow As Integer
        Dim rsTemp As DataTable

        Try
            rsAziende = New DataTable
            strSql = "SELECT * FROM AZIENDE ORDER BY RagioneSociale"
            Call Query_Select(strSql, "", rsAziende)

            ' Each registry row is refreshed on its own, and an error on one company is caught
            ' inside the loop, so the remaining companies are still processed.
            For intRow = 0 To rsAziende.Rows.Count - 1
                ' This assigns the outer rifTipoRAI, not a local, so after the loop it holds the
                ' value of the last row; callers that still need their own value must use it
                ' before calling this method.
                rifTipoRAI = rsAziende.Rows(intRow)("tipoRAI")
                ' The company file name is the database folder plus "dbDASM", the code, the
                ' tipoRAI and ".mdb". Code "A123" with type "X" gives "dbDASMA123X.mdb", the same
                ' 15-character shape that cmdAggiungi_Click checks.
                If IO.File.Exists(GetLocazioneDB() + "dbDASM" & rsAziende.Rows(intRow)("CodAzienda") & rifTipoRAI & ".mdb") Then

                    Try
                        rsTemp = New DataTable
                        ' The second Query_Select argument is the company code, so this query runs
                        ' against that company's file. FROM names two tables with no join; with
                        ' the newest period first, TOP 1 gives its year and month together with a
                        ' company name.
                        strSql = "SELECT TOP 1 STORICO_AZ.Anno_rif, STORICO_AZ.Mese_rif, AZIENDA.Ragione_sociale1 as RagioneSociale "
                        strSql = strSql + "FROM STORICO_AZ, AZIENDA "
                        strSql = strSql + "ORDER BY STORICO_AZ.Anno_rif DESC , STORICO_AZ.Mese_rif DESC;"
                        Call Query_Select(strSql, rsAziende.Rows(intRow)("CodAzienda"), rsTemp)

                        ' The month is padded to two digits, so a stored 3 is written as "03".
                        strSql = CreaStringaUpdate(rsTemp.Rows(0)("Mese_rif").ToString.PadLeft(2, "0"c), rsTemp.Rows(0)("Anno_rif"), rifTipoRAI, rsAziende.Rows(intRow)("CodAzienda"), rsTemp.Rows(0)("RagioneSociale"))
                        Query_Execute(strSql, "", True)
                    Catch ex As Exception
                        strSql = CreaStringaUpdate("", "", rifTipoRAI, rsAziende.Rows(intRow)("CodAzienda"), "")
                        Query_Execute(strSql, "", True)
                    End Try

                Else
                    ' A company whose file is absent keeps its registry row, but with empty name
                    ' and period.
                    strSql = CreaStringaUpdate("", "", rifTipoRAI, rsAziende.Rows(intRow)("CodAzienda"), "")
                    Query_Execute(strSql, "", True)
                End If
            Next intRow

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "ControllaPeriodi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LoadAziende()
        Dim intRow As Integer
        Dim rsAziende As DataTable
        Dim itmX As ListViewItem
        Dim strSql As String

        Try
            ' Columns and items are cleared on every call, because this method also runs again
            ' after each add, delete or realign.
            lstElencoAziende.Columns.Clear()
            lstElencoAziende.Items.Clear()
            lstElencoAziende.View = View.Details
            lstElencoAziende.LabelEdit = False
            lstElencoAziende.AllowColumnReorder = False
            lstElencoAziende.FullRowSelect = True
            lstElencoAziende.GridLines = True
            lstElencoAziende.MultiSelect = False

            lstElencoAziende.Columns.Add("", 40, HorizontalAlignment.Center)
            lstElencoAziende.Columns.Add("Ragione Sociale", 400, HorizontalAlignment.Left)
            lstElencoAziende.Columns.Add("Ultimo periodo", 100, HorizontalAlignment.Center)
            ' Zero-width column that keeps tipoRAI out of sight; ApriAzienda and cmdElimina read
            ' it as SubItems(3).
            lstElencoAziende.Columns.Add("", 0, HorizontalAlignment.Center)

            rsAziende = New DataTable
            strSql = "SELECT * FROM AZIENDE ORDER BY RagioneSociale"
            Call Query_Select(strSql, "", rsAziende)

            For intRow = 0 To rsAziende.Rows.Count - 1
                With rsAziende.Rows(intRow)
                    ' Four slots, indices 0 to 3, one per column: code, name, period and tipoRAI.
                    Dim strTemp(3) As String

                    strTemp(0) = CStr(.Item("CodAzienda"))
                    strTemp(1) = CStr(.Item("RagioneSociale"))

                    ' The period is shown only when both parts are present; a stored month "03"
                    ' and year Y show as "03/Y", otherwise the cell is empty.
                    If .Item("UltimoMese") <> "" And .Item("UltimoAnno") <> "" Then
                        strTemp(2) = .Item("UltimoMese") & "/" & .Item("UltimoAnno")
                    Else
                        strTemp(2) = ""
                    End If

                    strTemp(3) = CStr(.Item("tipoRAI"))

                    itmX = New ListViewItem(strTemp)

                End With
                lstElencoAziende.Items.Add(itmX)
            Next intRow

            ' The first row is selected, so Enter or the open button act at once without a click.
            If rsAziende.Rows.Count > 0 Then lstElencoAziende.Items(0).Selected = True
            frmMDI.EliminaDenuncePrecedentiToolStripMenuItem.Enabled = True
            Attesa("")
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "LoadAziende", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Expects a selected row; every caller checks SelectedIndices.Count first, as
    ''' SelectedIndices(0) would otherwise throw.
    ''' </summary>
    Private Sub ApriAzienda()
        Dim rs As DataTable
        Dim rsGP As DataTable
        Dim rifCod As String
        Dim strSql As String
        Dim rifTipoRAI As String

        Try
            frmMDI.EliminaDenuncePrecedentiToolStripMenuItem.Enabled = False

            ' An empty period cell is the mark ControllaPeriodi leaves on a company whose file is
            ' missing or failed to read.
            If lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(2).Text = "" Then
                MessageBox.Show("Db Azienda mancante o errato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            rifCod = Me.lstElencoAziende.SelectedItems(0).Text
            rifTipoRAI = Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(3).Text

            ' The outer values are set before the checks below, so they keep this selection even
            ' when an early exit leaves the list open.
            Main.rifCodAzienda = rifCod
            Main.rifTipoRAI = rifTipoRAI
            Main.rifRagSocAzienda = Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(1).Text

            If IsInvalidDbAzienda(Main.rifCodAzienda) Then Exit Sub

            rs = New DataTable
            ' The AZIENDA table inside the company file must hold the same code; a file whose
            ' internal code differs from its name is refused.
            strSql = "select * from AZIENDA where [Cod_azienda]='" + rifCod.Replace("'", "''") + "'"
            Call Query_Select(strSql, rifCod, rs)

            If rs.Rows.Count = 0 Then
                MessageBox.Show("Codice Azienda non corrispondente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            rsGP = New DataTable
            ' Only the newest row by id_periodo counts: a flGP value of -1 blocks opening with an
            ' error.
            strSql = "SELECT flGP FROM STORICO_AZ order by id_periodo desc"
            Call Query_Select(strSql, rifCodAzienda, rsGP)

            If rsGP.Rows(0)("flGP") = -1 Then
                MessageBox.Show("Operazione non consentita, l'Azienda selezionata non è configurata per la Gestione Separata dell'INPGI", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The parent title gets the trimmed name followed by the code in brackets, and the
            ' same text is kept in Tag.
            MdiParent.Text = "NORLEBEX - " + Trim(Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(1).Text) + "  [" + Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(0).Text + "] "
            MdiParent.Tag = MdiParent.Text
            ' The period form is shown before this form closes.
            frmPeriodo.Show()
            Me.Close()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "ApriAzienda", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApri.Click
        If Not lstElencoAziende.SelectedItems Is Nothing And lstElencoAziende.SelectedIndices.Count > 0 Then ApriAzienda()
    End Sub

    Private Sub lstElencoAziende_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstElencoAziende.ColumnClick
        Try
            ' Clicking a new column restarts at ascending; clicking the same column again flips
            ' the order.
            If e.Column <> sortColumn Then
                ' Set the sort column to the new column. 
                sortColumn = e.Column
                ' Set the sort order to ascending by default. 
                lstElencoAziende.Sorting = SortOrder.Ascending
            Else
                ' Determine what the last sort order was and change it. 
                If lstElencoAziende.Sorting = SortOrder.Ascending Then
                    lstElencoAziende.Sorting = SortOrder.Descending
                Else
                    lstElencoAziende.Sorting = SortOrder.Ascending
                End If
            End If

            ' Call the sort method to manually sort. 
            lstElencoAziende.Sort()
            ' Set the ListViewItemSorter property to a new ListViewItemComparer 
            ' object. 
            lstElencoAziende.ListViewItemSorter = New ListViewItemComparer(e.Column,
               lstElencoAziende.Sorting)
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "lstElencoAziende_ColumnClick", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lstElencoAziende_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lstElencoAziende.KeyPress
        ' Chr(13) is the Enter key, so Enter on a selected row opens it like a double click.
        If e.KeyChar = Chr(13) And Not lstElencoAziende.SelectedItems Is Nothing And lstElencoAziende.SelectedIndices.Count > 0 Then ApriAzienda()
    End Sub

    Private Sub lstElencoAziende_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstElencoAziende.MouseDoubleClick
        If Not lstElencoAziende.SelectedItems Is Nothing And lstElencoAziende.SelectedIndices.Count > 0 Then ApriAzienda()
    End Sub

    Private Sub cmdNuovaAzienda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuova.Click
        ' The current company code is cleared so the data form starts with no company.
        ' A new company is a copy of the template, so without it the list stays open.
        If IsInvalidTemplate() Then Exit Sub
        rifCodAzienda = ""
        Me.Close()
        frmDatiAzienda.ShowForm("", 0, 0)
    End Sub

    ''' <summary>
    ''' End stops the whole application at once, not only this form.
    ''' </summary>
    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        End
    End Sub

    Private Sub cmdAllinea_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllinea.Click
        ' A selection is required, although the refresh that follows covers every company in the
        ' registry.
        If lstElencoAziende.SelectedItems Is Nothing Or lstElencoAziende.SelectedIndices.Count = 0 Then Exit Sub
        ControllaPeriodi()
        LoadAziende()
        MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub cmdAggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAggiungi.Click
        ' Only .mdb files are offered; the name checks below decide whether the file is accepted.
        objOpenFile.Filter = "Access file (*.mdb)|*.mdb"
        If objOpenFile.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
        If objOpenFile.FileName = "" Then Exit Sub

        Dim rs As DataTable
        Dim strSql As String
        Dim Copia As Boolean = True
        Try
            ' chiede conferma se sta per sostituire un db d'origine
            Dim fname As String = objOpenFile.FileName.Substring(objOpenFile.FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            Dim Codice As String

            ' The name must be exactly 15 characters: the 6-character prefix, a 4-character code,
            ' one tipoRAI character and ".mdb".
            If Len(fname) <> 15 Then
                MessageBox.Show("Nome db errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The prefix is compared in lower case, so any mix of upper and lower case is
            ' accepted.
            If LCase(Strings.Left(fname, 6)) <> "dbdasm" Then
                MessageBox.Show("Nome db errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' Code and type come from fixed positions and are upper-cased: "dbdasmb042k.mdb" gives
            ' Codice "B042" and rifTipoRAI "K".
            Codice = fname.Substring(6, 4).ToUpper
            rifTipoRAI = fname.Substring(10, 1).ToUpper

            rs = New DataTable
            ' The registry lookup matches the code alone; a hit turns Copia off, so no new row is
            ' inserted and only the file is replaced once the user confirms.
            strSql = "select * from Aziende where CodAzienda='" + Codice.Replace("'", "''") + "'"
            Call Query_Select(strSql, "", rs)

            If rs.Rows.Count > 0 Then
                Copia = False
                If MessageBox.Show("Azienda già presente nel registro. Procedere con la sostituzione?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub
            End If

            ' Copying a file onto itself raises an IOException, so the copy is skipped when the
            ' chosen file is already in the database folder. The content of a file that the copy
            ' replaces is kept, so that a code mismatch below can put it back.
            Dim Copiato As Boolean
            Dim Originale() As Byte = Nothing
            ' Full paths are compared, so a relative and an absolute path to the same file still
            ' count as the same file.
            If Path.GetFullPath(objOpenFile.FileName) <> Path.GetFullPath(GetLocazioneDB() + fname) Then
                If File.Exists(GetLocazioneDB() + fname) Then Originale = File.ReadAllBytes(GetLocazioneDB() + fname)
                ' The third argument lets the copy overwrite a file of the same name in the
                ' database folder.
                File.Copy(objOpenFile.FileName, GetLocazioneDB() + fname, True)
                Copiato = True
            End If

            'Se il file è un db dell'Azienda effettua dei controlli
            strSql = "select AZIENDA.Cod_Azienda, Ragione_sociale1 "
            ' The two subqueries take the newest year and month from storico_az, and passing
            ' Codice as the second argument runs the query in the file just placed in the database
            ' folder.
            strSql += " , (select top 1 Anno_rif from storico_az order by anno_rif desc, mese_rif desc) as UltimoAnno "
            strSql += " , (select top 1 Mese_rif from storico_az order by anno_rif desc, mese_rif desc) as UltimoMese "
            strSql = strSql + " from AZIENDA where Cod_azienda='" + Codice.Replace("'", "''") + "'"

            rs = New DataTable
            Call Query_Select(strSql, Codice, rs)

            ' On a code mismatch the copy is undone: a replaced file gets its content back, a new
            ' one is deleted, and a file picked from the database folder stays.
            If rs.Rows.Count = 0 Then
                MessageBox.Show("Codice Azienda non corrispondente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                If Originale IsNot Nothing Then
                    File.WriteAllBytes(GetLocazioneDB() + fname, Originale)
                ElseIf Copiato Then
                    System.IO.File.Delete(GetLocazioneDB() + fname)
                End If
                Exit Sub
            End If

            ' Only a company new to the registry gets an INSERT; an existing row is brought up to
            ' date by the ControllaPeriodi call below.
            If Copia Then
                strSql = "INSERT INTO AZIENDE (CodAzienda, RagioneSociale, UltimoMese, UltimoAnno, TipoRAI) "
                strSql += " VALUES ("
                strSql += "'" + Codice.Replace("'", "''") + "'"
                strSql += ", '" + rs.Rows(0).Item("Ragione_sociale1").ToString.Replace("'", "''") + "'"
                ' The month is padded before its quotes are doubled, so 7 is stored as "07", the
                ' same form ControllaPeriodi writes.
                strSql += ", '" + rs.Rows(0).Item("UltimoMese").ToString.PadLeft(2, "0"c).Replace("'", "''") + "'"
                strSql &= ", '" & rs.Rows(0).Item("UltimoAnno").ToString.Replace("'", "''") & "'"
                ' rifTipoRAI still holds the character from the file name here; the
                ' ControllaPeriodi call below overwrites it.
                strSql &= ", '" & rifTipoRAI.Replace("'", "''") & "'"
                strSql += ")"

                Query_Execute(strSql, "", True)
                MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' The refresh runs for both new and replaced companies, so the list shows the period
            ' read from the new file.
            ControllaPeriodi()
            LoadAziende()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdAggiungi_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdElimina.Click
        If lstElencoAziende.SelectedItems Is Nothing Or lstElencoAziende.SelectedIndices.Count = 0 Then Exit Sub

        Try
            ' Both prompts default to No, so pressing Enter twice does not delete anything.
            If MessageBox.Show("Si conferma la cancellazione l'Azienda ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                If MessageBox.Show("ULTIMO AVVISO" + vbLf + "Si conferma la cancellazione l'Azienda ?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    Dim strSql As String
                    ' The registry row is removed by code and tipoRAI together, matching the pair
                    ' that makes up the file name.
                    strSql = "DELETE * FROM AZIENDE WHERE CodAzienda='" + Me.lstElencoAziende.SelectedItems(0).Text.Replace("'", "''") + "'"
                    strSql += " AND TipoRAI = '" + Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(3).Text.Replace("'", "''") + "'"
                    Query_Execute(strSql, "", True)
                    Try
                        ' The file name is rebuilt from the selected row, which is still listed
                        ' because the list is reloaded only at the end. A backup failure is only
                        ' logged, so the file deletion below still goes ahead.
                        BackupMDB(GetLocazioneDB() + "dbDASM" + Me.lstElencoAziende.SelectedItems(0).Text + Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(3).Text + ".mdb")
                    Catch ex As Exception
                        RegistraErrore(rifCodAzienda, Me.Name, "cmdElimina_Click - Fase di backup", Err.Number, Err.Description)
                    End Try
                    File.Delete(GetLocazioneDB() + "dbDASM" + Me.lstElencoAziende.SelectedItems(0).Text + Me.lstElencoAziende.Items(Me.lstElencoAziende.SelectedIndices(0)).SubItems(3).Text + ".mdb")
                    MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Attesa("Aggiornamento elenco")
                End If
            End If

            ' The refresh runs even when the user answered No to either prompt.
            ControllaPeriodi()
            LoadAziende()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdElimina_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lstElencoAziende_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstElencoAziende.SelectedIndexChanged
    End Sub
End Class
