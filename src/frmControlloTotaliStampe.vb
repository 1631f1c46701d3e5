''' <summary>
''' Shows a modal list of pre-print anomalies, one row per record, and lets the user send the same
''' records to printing. ShowForm fills the list from a copy sorted by Nominativo, keeps the
''' caller's table in objStampaDipendenti, then blocks in ShowDialog. cmdStampa later passes that
''' stored table to frmStampe. The column set depends on rifCodAzienda, and LoadDipendenti builds
''' each row's values to match that layout. Each step catches its own errors, logs them with
''' RegistraErrore and shows a generic message.
''' </summary>
Public Class frmControlloTotaliStampe
    Private objStampaDipendenti As New DataTable

    Public Sub ShowForm(ByVal objDipendenti As DataTable)

        Try
            LoadDipendenti(objDipendenti)

            ' This runs after loading, so the table is stored even if LoadDipendenti failed.
            ' LoadDipendenti handles its own exceptions, so failures inside it never reach this
            ' Catch.
            objStampaDipendenti = objDipendenti

            Me.ShowDialog()
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "ShowForm", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

    Private Sub LoadDipendenti(ByVal objDipendenti As DataTable)
        Dim objItem As ListViewItem

        Try
            Dim objDW As DataView = objDipendenti.DefaultView
            objDW.Sort = "Nominativo"
            ' Only the local parameter is replaced. The caller's table keeps its row order, but
            ' its DefaultView is left sorted by Nominativo.
            objDipendenti = objDW.ToTable

            lstDipendenti.Columns.Clear()
            lstDipendenti.Items.Clear()

            lstDipendenti.View = View.Details
            lstDipendenti.LabelEdit = False
            lstDipendenti.AllowColumnReorder = False
            lstDipendenti.FullRowSelect = True
            lstDipendenti.GridLines = True
            lstDipendenti.MultiSelect = False

            lstDipendenti.Columns.Add("Riferimento", 200, HorizontalAlignment.Left)
            ' The extra Matricola column shifts the later columns one place. The per-row arrays
            ' below must use the same condition to stay aligned.
            If rifCodAzienda = "0152" Then lstDipendenti.Columns.Add("Matricola", 80, HorizontalAlignment.Center)
            lstDipendenti.Columns.Add("Riga", 50, HorizontalAlignment.Center)
            lstDipendenti.Columns.Add("Anomalia", 500, HorizontalAlignment.Left)
            lstDipendenti.Columns.Add("Note", 150, HorizontalAlignment.Center)

            lblTotaleRecord.Text = "Elementi visualizzati: " & objDipendenti.Rows.Count

            For i As Integer = 0 To objDipendenti.Rows.Count - 1
                With objDipendenti.Rows(i)
                    If rifCodAzienda = "0152" Then
                        Dim ss(5) As String
                        ss(0) = .Item("Nominativo")
                        ss(1) = IIf(.IsNull("MatricolaAz") = True, "", .Item("MatricolaAz"))
                        ' A null Riga shows as "0".
                        ss(2) = IIf(.IsNull("Riga") = True, 0, .Item("Riga"))
                        ss(3) = GetErrorePreStampe(.Item("Tipo"))
                        ' A null Nominativo fails the string conversion and stops loading the
                        ' remaining rows. A null Nota becomes "".
                        ss(4) = .Item("Nota") & ""

                        objItem = New ListViewItem(ss)
                    Else
                        Dim ss(4) As String
                        ss(0) = .Item("Nominativo")
                        ss(1) = IIf(.IsNull("Riga") = True, 0, .Item("Riga"))
                        ss(2) = GetErrorePreStampe(.Item("Tipo"))
                        ss(3) = .Item("Nota") & ""

                        objItem = New ListViewItem(ss)
                    End If

                    lstDipendenti.Items.Add(objItem)
                    ' Items(i) is the item just added, because the list was cleared and items are
                    ' added in row order. The Tag keeps ID_Retribuzione for the row.
                    lstDipendenti.Items(i).Tag = .Item("ID_Retribuzione")
                End With

            Next

            ' Selects the first row only when the list is not empty.
            If lstDipendenti.Items.Count > 0 Then lstDipendenti.Items.Item(0).Selected = True

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "LoadDipendenti", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try
    End Sub

    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
        Me.Dispose()

    End Sub

    Private Sub cmdStampa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStampa.Click
        Try
            ' The month is padded to two digits, so "3" becomes "03/" followed by rifUltimoAnno.
            ' The table sent is the caller's original, not the sorted copy shown in the list.
            frmStampe.ShowForm(4, rifUltimoMese.PadLeft(2, "0") & "/" & rifUltimoAnno, objStampaDipendenti, "", 0, 0)

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "cmdStampa_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmControlloTotaliStampe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
