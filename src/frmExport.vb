' Prepares the destination of an export. On load it proposes a file name from the company code,
' period and rifTipoRAI, and proposes a folder, creating it if needed. The folder button writes
' the chosen folder back into IniDasm.xml. Avvia validates the name and folder, clears any earlier
' output files, and leaves the extensionless path in Main.rifFileExport. The form closes without
' touching that value when nothing is exported.
Imports System.IO 'Per scrittura del file di testo.
Imports System.Data.OleDb
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Math

Public Class frmExport
    Inherits System.Windows.Forms.Form

    Private Sub cmdSelezionaCartella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelezionaCartella.Click
        Try
            ' Cancelling the dialog leaves both the folder box and the ini file unchanged.
            If fbd_SelezionaCartella.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
            txtCartella.Text = fbd_SelezionaCartella.SelectedPath

            Dim InvalidFileIni As Boolean = False

            ' If the check itself throws, the flag keeps its False value, so the Finally block
            ' still goes on to load and save the ini file.
            Try
                If System.IO.File.Exists(GetApplicationPath() & "IniDasm.xml") Then
                    InvalidFileIni = IsInvalidFileIni()
                Else
                    InvalidFileIni = True
                End If
            Catch ExIni As Exception
            Finally
                ' A missing or invalid ini file closes this form and reopens frmSelezionaDB, and
                ' the folder choice is not saved.
                If InvalidFileIni Then
                    MessageBox.Show("File di inizializzazione mancante o non valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    frmSelezionaDB.Show()
                Else
                    Dim XmlDoc As New XmlDocument
                    XmlDoc.Load(GetApplicationPath() & "IniDasm.xml")
                    ' The chosen folder is written into the Dasm/PercorsoExport node, so the ini
                    ' file keeps it for later use.
                    XmlDoc.SelectSingleNode("Dasm/PercorsoExport").InnerText = txtCartella.Text
                    XmlDoc.Save(GetApplicationPath() & "IniDasm.xml")
                End If
            End Try

        Catch Ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdSelezionaCartella_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub frmExport_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' This is cleared first, so it stays empty unless cmdAvvia_Click gets through all its
            ' checks.
            Main.rifFileExport = ""

            ' The name is built as "Dasm", then the company code, then the month name of
            ' rifUltimoMese, then rifUltimoAnno.
            txtNomeFile.Text = "Dasm" & Main.rifCodAzienda & MonthName(CInt(rifUltimoMese)) & rifUltimoAnno

            ' Only company code "0152" gets a suffix, and only for rifTipoRAI A, C or R; the name is
            ' then cut to the 26 characters that Avvia allows.
            If Main.rifCodAzienda = "0152" Then
                If Main.rifTipoRAI = "A" Then
                    txtNomeFile.Text &= "arretrati"
                ElseIf Main.rifTipoRAI = "C" Then
                    txtNomeFile.Text &= "normale"
                ElseIf Main.rifTipoRAI = "R" Then
                    txtNomeFile.Text &= "regolariz"
                End If
                ' With a 9-letter month name and a 4-digit year, "Dasm0152" (8) + 9 + 4 +
                ' "regolariz" (9) = 30 characters, which is cut to 26.
                txtNomeFile.Text = Strings.Left(txtNomeFile.Text, 26)
            End If

            txtCartella.Text = GetPercorsoExport()

            ' CreateDirectory also creates any missing parent folders.
            If Not System.IO.Directory.Exists(txtCartella.Text) Then
                System.IO.Directory.CreateDirectory(txtCartella.Text)
            End If


        Catch Ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmExport_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub cmdAvvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAvvia.Click

        ' RTrim means a name made only of spaces counts as empty.
        If RTrim(txtNomeFile.Text) = "" Then
            MessageBox.Show("Indicare il nome del file", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The length limit is checked on the trimmed text, but the untrimmed text is what goes
        ' into the path below.
        If Len(Trim(txtNomeFile.Text)) > 26 Then
            MessageBox.Show("nome del file: lunghezza non ammessa", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Generic.IsInvalidExportFileName(txtNomeFile.Text) Then
            MessageBox.Show("Il nome del file contiene caratteri non validi", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If RTrim(txtCartella.Text) = "" Then
            MessageBox.Show("Indicare la cartella di destinazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim Percorso As String = ""
        Dim PercorsoINPGI As String = ""
        Dim PercorsoCASAGIT As String = ""

        Try

            ' Stored without extension; ".dmi" (the main file's spelling) and ".DMI" are appended only
            ' for these existence checks.
            Percorso = txtCartella.Text & "\" & txtNomeFile.Text
            PercorsoINPGI = txtCartella.Text & "\" & txtNomeFile.Text & "INPGI"
            PercorsoCASAGIT = txtCartella.Text & "\" & txtNomeFile.Text & "CASAGIT"

            ' Only the main file asks before overwriting, and the default button is No. The INPGI
            ' and CASAGIT files below are deleted without asking.
            If System.IO.File.Exists(Percorso & ".dmi") Then
                If MessageBox.Show("Il file risulta già presente. Si desidera sovrascriverlo?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    System.IO.File.Delete(Percorso & ".dmi")
                Else
                    Exit Sub
                End If
            End If

            If System.IO.File.Exists(PercorsoINPGI & ".DMI") Then
                System.IO.File.Delete(PercorsoINPGI & ".DMI")
            End If

            If System.IO.File.Exists(PercorsoCASAGIT & ".DMI") Then
                System.IO.File.Delete(PercorsoCASAGIT & ".DMI")
            End If

            ' This is set only here, and without an extension.
            Main.rifFileExport = Percorso

            ' The form closes only on success. If an exception occurs, the form stays open and
            ' rifFileExport stays empty.
            Me.Close()
        Catch Ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdAvvia_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub txtNomeFile_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNomeFile.KeyPress
        ' Setting KeyChar to Chr(0) drops the typed character. Pasted text is not filtered here
        ' and is left to the check in cmdAvvia_Click.
        If e.KeyChar = "." Or e.KeyChar = "," Or e.KeyChar = ":" Or e.KeyChar = ";" Then
            e.KeyChar = Chr(0)
        End If
    End Sub
End Class
