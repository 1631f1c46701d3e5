' Builds fixed-width export records, writes them through the form's shared writer sw, checks text
' for characters above code 126, and encodes strings with a reflected character map plus a
' checksum. Scrivi pads each record, appends period fields and the running counter Conta, and, for
' records starting with "101", may first write a derived "100" line. Codifica works alone on any
' string it is given. sw must already be open and Conta set to its starting value before the first
' Scrivi call, because both persist between calls.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    '*** Inizio 10073


    Private Function Scrivi(ByVal Cosa As String, ByVal pAnno As Integer, ByVal pMese As Integer, ByVal pTipoDen As String, ByVal p50dip As String, ByVal pContrAgg As String, ByVal pTipoGestione As String, ByVal pGiro As Integer) As Boolean
        Dim MyRecord As String

        Try
            Scrivi = True
            ' Conta is incremented before the record is built, so the first record after a reset
            ' to 0 carries 00001; the increment stands even if the write later fails.
            Conta = Conta + 1

            ' Records beginning with "L" skip the two flag fields and their padding.
            If Microsoft.VisualBasic.Left(Cosa, 1) <> "L" Then
                Cosa = Cosa & p50dip & pContrAgg
                If pTipoGestione = "GP" Then
                    ' The first character is compared with the numbers 3, 4 and 5: 3 and 5 add no
                    ' padding, 4 adds one space, and any other value adds two.
                    Select Case Microsoft.VisualBasic.Left(Cosa, 1)
                        Case 3
                            Cosa = Cosa & "" 'GP di tipo Negativo
                        Case 4
                            Cosa = Cosa & Space(1) 'GP di tipo Positivo
                        Case 5
                            Cosa = Cosa & "" 'GP di tipo Negativo Riassorbimento
                        Case Else
                            Cosa = Cosa & Space(2)
                    End Select
                Else
                    Cosa = Cosa & Space(2)
                End If
            End If

            ' Year, month and counter are padded by Main.zPad to widths 4, 2 and 5.
            Cosa = Cosa & pTipoGestione & Main.zPad(pAnno, 4) & Main.zPad(pMese, 2) & pTipoDen & Main.zPad(Conta, 5)

            If Microsoft.VisualBasic.Left(Cosa, 3) = "101" Then
                ' With a record of length L, this takes characters L-70 to L-20 (51 characters),
                ' then appends the company code and the last 16 characters.
                MyRecord = Microsoft.VisualBasic.Right(Cosa, 71)
                MyRecord = Microsoft.VisualBasic.Left(MyRecord, 51)
                MyRecord += rifCodAzienda
                MyRecord += Microsoft.VisualBasic.Right(Cosa, 16)

                ' eliminazione riga 100
                If pGiro <> 1 Then
                    ' The "100" line is "100", then characters 4 to 19 of the record, 70 spaces,
                    ' the rebuilt segment and ten zeros, and it is written before the "101" line
                    ' itself.
                    sw.WriteLine("100" & Mid(Cosa, 4, 16) & Space(70) & MyRecord & Generic.strReplica("0", 10))
                End If
            End If

            ' Ten asterisks close every record written here.
            Cosa = Cosa & Generic.strReplica("*", 10)

            sw.WriteLine(Cosa)

        Catch ex As Exception
            ' On failure the error is logged and False is returned so the caller can stop.
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "Scrivi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Scrivi = False
        End Try

    End Function


    Private Sub opbCasagit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Returns True at the first character above code 126, naming the journalist if sNominativo is
    ''' not blank and otherwise the company; an empty sRiga returns False.
    ''' </summary>
    Private Function getAscii126(ByVal sRiga As String, ByVal sNominativo As String) As Boolean
        Dim I As Integer

        For I = 1 To Microsoft.VisualBasic.Len(sRiga)
            If Asc(Microsoft.VisualBasic.Mid(sRiga, I, 1)) > 126 Then
                If Microsoft.VisualBasic.Len(Microsoft.VisualBasic.Trim(sNominativo)) > 0 Then
                    MessageBox.Show(sNominativo & vbLf & _
                            "Il carattere '" & Microsoft.VisualBasic.Mid(sRiga, I, 1) & "' presente nell'anagrafica" & vbLf & _
                            "del giornalista non è ammesso !" & vbLf & _
                            "L'esportazione non potrà essere completata", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    MessageBox.Show("Il carattere '" & Microsoft.VisualBasic.Mid(sRiga, I, 1) & "' presente nell'anagrafica" & vbLf & _
                            "dell'Azienda non è ammesso !" & vbLf & _
                            "L'esportazione non potrà essere completata", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                getAscii126 = True
                Exit Function
            End If
        Next
        getAscii126 = False
    End Function

    '*** Codifica del record
    Private Function Codifica(ByVal pStringa As String) As String
        'Codifica del record secondo il meccanismo definito dal supporto ministeriale
        Dim i As Integer
        Dim s As String
        Dim sLoco As String
        Dim nAsc As Long

        Try
            s = ""
            nAsc = 0
            For i = 1 To Len(pStringa)
                ' Each code c becomes 158 - c, reversing the printable range 32 to 126: space
                ' becomes "~" and "A" (65) becomes "]" (93).
                sLoco = Chr(126 - Asc(Mid(pStringa, i, 1)) + 32) ' ### Correzione del 08/02/2012
                ' The checksum sums the original codes, not the encoded ones.
                nAsc = nAsc + Asc(Mid(pStringa, i, 1))

                s = s & sLoco
            Next
            'A questo punto è da determinare il check-sum
            'che dovrà essere espresso con 10 cifre numeriche

            s = s & Microsoft.VisualBasic.Right(Generic.strReplica("0", 10) & (nAsc + 555), 10)

            ' The checksum is the sum plus 555, left-padded to 10 digits. For example, "AB" gives
            ' 65 + 66 + 555 = 686, so the result is "]\0000000686".
            Codifica = s
        Catch ex As Exception
            ' On error nothing is assigned, so Codifica returns Nothing.
            Generic.RegistraErrore(rifCodAzienda, Me.Name, "Codifica", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    '*** Fine 10073

    Private Sub cmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStampa.Click

        ' With no period selected, nothing is printed.
        If cbbPeriodo.SelectedItem Is Nothing Then
            Exit Sub
        End If


        '*** Inizio Nuova IMPLEMENTAZIONE
        '---> Stampa indici nuovo modello 45/50
        Call frmStampe.ShowForm(2, cbbPeriodo.SelectedItem, Nothing, "", 0, 0)
        '*** Fine

    End Sub

    ''' <summary>
    ''' Left empty, so double-clicking the form does nothing.
    ''' </summary>
    Private Sub frmTotaliStampe_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
    End Sub


    Private Sub txtTotaleFondo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub
#Region "TRASLAZIONE"

    ''' <summary>
    ''' The handlers in this region have empty bodies, so these events cause no action here.
    ''' </summary>
    Private Sub lstCompensi_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstCompensi.SelectedIndexChanged
    End Sub
    Private Sub GroupBox1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox1.Enter

    End Sub
    Private Sub lstFondo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lstDebiti_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub lstC_Fondo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lstCrediti_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lstRichiesteL17820_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lstRichiesteL17820_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub opbLegge17820_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub opbLegge17820_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

#End Region


End Class
