Imports System.IO
Imports System.Xml

''' <summary>
''' Scelta del registro delle aziende (cartella e file). La scelta è scritta in IniDasm.xml
''' (LocazioneDB, NomeDbRegistro) e, se il registro è valido, si passa all'elenco delle aziende.
''' </summary>
Public Class frmSelezionaDB

    Public Sub New()
        InitializeComponent()
        ' MDI child before its window is made: under Mono a form that becomes a child only in its
        ' Load keeps its first window, which gets messages after the form is closed.
        MdiParent = frmMDI
    End Sub

    Private Sub frmSelezionaDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Si propone il registro indicato dal file di inizializzazione, se leggibile.
        Try
            txtRegistro.Text = GetLocazioneDB() & GetNomeDBregistro()
        Catch ex As Exception
            txtRegistro.Text = ""
        End Try
    End Sub

    Private Sub cmdSfoglia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSfoglia.Click
        objOpenFile.Filter = "Access file (*.mdb)|*.mdb"
        objOpenFile.FileName = ""
        If objOpenFile.ShowDialog() = Windows.Forms.DialogResult.OK Then txtRegistro.Text = objOpenFile.FileName
    End Sub

    Private Sub cmdConferma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConferma.Click
        Dim sPercorso As String
        Dim sCartella As String
        Dim sNome As String
        Try
            sPercorso = Trim(txtRegistro.Text)
            If sPercorso = "" Then
                MessageBox.Show("Selezionare il registro.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            If Not File.Exists(sPercorso) Then
                MessageBox.Show("File non trovato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            sPercorso = Path.GetFullPath(sPercorso)
            sCartella = FineCartella(sPercorso.Substring(0, sPercorso.LastIndexOfAny(New Char() {"\"c, "/"c})))
            sNome = sPercorso.Substring(sPercorso.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)

            ScriviFileIni(sCartella, sNome)

            ' Stessi controlli dell'avvio (frmMDI).
            If IsInvalidDbRegistro() Or IsInvalidFileIni() Then
                MessageBox.Show("DB di registro selezionato non valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Me.Close()
                frmElencoAziende.Show()
            End If
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdConferma_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' La cartella terminata da "\", come la vuole LocazioneDB.
    ''' </summary>
    Private Function FineCartella(ByVal sCartella As String) As String
        Return sCartella.TrimEnd("\"c, "/"c) & "\"
    End Function

    ''' <summary>
    ''' Scrive LocazioneDB e NomeDbRegistro in IniDasm.xml. Gli altri tre nodi richiesti da
    ''' IsInvalidFileIni restano come sono, o sono creati vuoti se mancano (anche il file, se
    ''' manca o non è leggibile).
    ''' </summary>
    Private Sub ScriviFileIni(ByVal sCartella As String, ByVal sNome As String)
        Dim XDoc As New XmlDocument
        Dim sNodo As String
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
        Catch ex As Exception
            XDoc = New XmlDocument
        End Try
        If XDoc.DocumentElement Is Nothing OrElse XDoc.DocumentElement.Name <> "Dasm" Then
            XDoc = New XmlDocument
            XDoc.AppendChild(XDoc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            XDoc.AppendChild(XDoc.CreateElement("Dasm"))
        End If
        For Each sNodo In New String() {"LocazioneDB", "NomeDbRegistro", "PercorsoExport", "PercorsoImport", "PercorsoOldDasm"}
            If XDoc.SelectSingleNode("Dasm/" & sNodo) Is Nothing Then XDoc.DocumentElement.AppendChild(XDoc.CreateElement(sNodo))
        Next
        XDoc.SelectSingleNode("Dasm/LocazioneDB").InnerText = sCartella
        XDoc.SelectSingleNode("Dasm/NomeDbRegistro").InnerText = sNome
        XDoc.Save(GetApplicationPath() & "IniDasm.xml")
    End Sub

End Class
