''' <summary>
''' ? > Info DASM: nome del programma, versione e registro in uso.
''' </summary>
Public Class frmInfo

    Public Sub New()
        InitializeComponent()
        ' MDI child before its window is made: under Mono a form that becomes a child only in its
        ' Load keeps its first window, which gets messages after the form is closed.
        MdiParent = frmMDI
    End Sub

    Private Sub frmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProgramma.Text = My.Application.Info.ProductName & " - " & My.Application.Info.Description
        lblVersione.Text = "Versione " & GetAppVersion()
        Try
            lblRegistro.Text = "Registro in uso: " & GetLocazioneDB() & GetNomeDBregistro()
        Catch ex As Exception
            lblRegistro.Text = "Registro in uso: nessuno"
        End Try
    End Sub

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
    End Sub

End Class
