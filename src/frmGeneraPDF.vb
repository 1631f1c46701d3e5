Imports System.IO

''' <summary>
''' Asks where to write the PDF of the print shown in frmStampe. Sets rifFileStampaPDF to the full path
''' of the .pdf file, or leaves it "" when the window is closed without Genera.
''' </summary>
Public Class frmGeneraPDF

    Private Sub frmGeneraPDF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Set only by Genera, so any other way of closing means no PDF.
            Main.rifFileStampaPDF = ""

            ' The name comes from the chosen report of the frame or, for the prints without choice,
            ' from the title the caller set; the SGRV.1 request carries the journalist's name.
            Dim sTitolo As String
            If rifStampaL17820 Then
                sTitolo = "RichiestaL17820_" & rifGiornalistaL17820
            ElseIf frmStampe.FRAoption.Visible Then
                sTitolo = Replace(frmStampe.getTitoloStampa() & "", " ", "")
            ElseIf rifTitoloStampa <> "" Then
                sTitolo = rifTitoloStampa
            Else
                sTitolo = "Stampa"
            End If
            txtNomeFile.Text = sTitolo & "_" & rifCodAzienda & "_" & Format(Now, "yyyyMMddHHmmss")

            ' The Stampe folder also holds the temporary page that becomes the PDF, so it must exist.
            txtCartella.Text = GetPercorsoStampePDF()
            If txtCartella.Text <> "" AndAlso Not Directory.Exists(txtCartella.Text) Then
                Directory.CreateDirectory(txtCartella.Text)
            End If

        Catch Ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "frmGeneraPDF_Load", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdSelezionaCartella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelezionaCartella.Click
        fbd_SelezionaCartella.SelectedPath = txtCartella.Text
        If fbd_SelezionaCartella.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtCartella.Text = fbd_SelezionaCartella.SelectedPath
        End If
    End Sub

    Private Sub cmdGenera_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenera.Click

        If Trim(txtNomeFile.Text) = "" Then
            MessageBox.Show("Indicare il nome del file", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Generic.IsInvalidExportFileName(txtNomeFile.Text) Then
            MessageBox.Show("Il nome del file contiene caratteri non validi", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Trim(txtCartella.Text) = "" Then
            MessageBox.Show("Indicare la cartella di destinazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            Dim Percorso As String = txtCartella.Text & "\" & Trim(txtNomeFile.Text) & ".pdf"

            ' No is the default button; declining leaves rifFileStampaPDF empty.
            If File.Exists(Percorso) Then
                If MessageBox.Show("Il file risulta già presente. Si desidera sovrascriverlo?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If
            End If

            Main.rifFileStampaPDF = Percorso
            Me.Close()
            Me.Dispose()
        Catch Ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdGenera_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdChiudi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChiudi.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
