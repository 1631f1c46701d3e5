Imports System.IO

''' <summary>
''' ? > Le domande più frequenti: mostra l'argomento n con il titolo della sua voce di menu
''' (mnuFaq0, mnuFaq1, ... di frmMDI). Le risposte sono nel file FAQ.txt accanto al programma:
''' ogni argomento comincia con una riga "[n]" e prosegue fino al successivo.
''' </summary>
Public Class frmFAQ

    Public Sub ShowForm(ByVal n As Integer)
        Try
            Me.MdiParent = frmMDI
            lblTitolo.Text = frmMDI.mnuFaq.DropDownItems("mnuFaq" & n).Text
            txtRisposta.Text = LeggiRisposta(n)
            Me.Show()
            Me.BringToFront()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "ShowForm", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function LeggiRisposta(ByVal n As Integer) As String
        Dim sRiga As String
        Dim bArgomento As Boolean = False
        Dim sRisposta As String = ""
        For Each sRiga In File.ReadAllLines(GetApplicationPath() & "FAQ.txt", System.Text.Encoding.UTF8)
            If sRiga.StartsWith("[") And sRiga.Trim.EndsWith("]") Then
                bArgomento = (sRiga.Trim = "[" & n & "]")
            ElseIf bArgomento Then
                sRisposta &= sRiga & vbCrLf
            End If
        Next
        Return sRisposta.Trim
    End Function

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
    End Sub

End Class
