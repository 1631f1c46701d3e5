' Rebuilds and shows contribution totals for the form. AggiornaRiepilogoCasagit empties the WRAG
' work table and checks that RETRIBUZIONI holds a nonzero sum of four contribution columns for the
' current period. If it does, it writes one WRAG row per rate code in tabCDALI in a single
' transactional batch. VisualizzaCasagit and VisualizzaCompensi read WRAG back into lstCompensi
' and put the Debito total in txtTotaleCompensi, so they show whatever the last rebuild left.
' Column clicks sort lstCompensi, and ControllaPIVA_CF checks the company's fiscal code and VAT
' number.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports enservice_letter_CreatePDFNET4.epdfcreator

Partial Public Class frmTotaliStampe
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' An empty pMese means the whole period, labelled "INTERA DENUNCIA"; otherwise rows are
	''' filtered by competence month and year. When pMese is not empty, both arguments go through
	''' CInt, so non-numeric text raises an error that the Catch handles. The method also reads
	''' form-level state set elsewhere: rifCodAzienda, rifIDPeriodo, rifUltimoMese and
	''' rifUltimoAnno.
	''' </summary>
	Private Sub AggiornaRiepilogoCasagit(ByVal pMese As String, ByVal pAnno As String)
		'------------------------------------------------------------------------
		' Aggiornamento degli imponibili per CASAGIT
		' riferimenti alle prese 844
		'------------------------------------------------------------------------
		Dim RsPrev As DataTable
		Dim sSQL As String
		Dim I As Int32
		Dim MySQL(4) As String
		Dim rsAliq As DataTable
		Dim cnAzi As OleDbConnection


		' Assigned before Try so that Finally always has an object whose State it can test, even
		' if OpenDBConnection throws.
		cnAzi = New OleDbConnection
        Try
            cnAzi = ManageDB.OpenDBConnection(rifCodAzienda)

            RsPrev = New DataTable
            rsAliq = New DataTable

            'Elimino la precedente stampa
            sSQL = "Delete * from WRAG"
            ' The delete runs before the zero check below, so a period with no contributions
            ' leaves WRAG empty and the display methods then show no rows and a total of 0.
            ManageDB.Connection_Execute(sSQL, cnAzi, 0)
            rsAliq.Clear()

            ' 26/01/04 - Modifica 577 - distinguo le voci d debito da quelle di credito
            sSQL = "SELECT Sum(COCON+COEDI+COQSE+COCNG) AS SommaCasagit "
            sSQL = sSQL & "FROM RETRIBUZIONI "
            sSQL = sSQL & "WHERE RETRIBUZIONI.ID_Periodo=" & rifIDPeriodo
            If pMese <> "" Then
                ' Without this filter the sum covers every row of the period, whatever its
                ' competence month.
                sSQL = sSQL & " AND Anno_comp = " & CInt(pAnno) & " And Mese_comp = " & CInt(pMese) & " "
            End If

            ManageDB.Connection_Select(sSQL, cnAzi, rsAliq)

            ' An aggregate with no GROUP BY always returns one row, so Rows(0) exists; the sum is
            ' NULL when no rows match. Exit Try skips all inserts, but Finally still closes the
            ' connection.
            If rsAliq.Rows(0).IsNull("SommaCasagit") OrElse rsAliq.Rows(0)("SommaCasagit") = 0 Then
                Exit Try
            End If

            sSQL = "Select * from tabCDALI order by iOrdine"
            ManageDB.Connection_Select(sSQL, cnAzi, RsPrev)

            'Aggiorno le retribuzioni corrispondenti ad ogni codice aliquota
            For I = 0 To RsPrev.Rows.Count - 1
                rsAliq.Clear()
                ' The Cod_Aliq value is spliced in as a RETRIBUZIONI column name, so each code in
                ' tabCDALI must name a numeric column there. Rows with flRettP = -1 are
                ' subtracted. For example, Retribuzione 1000 on a normal row and 200 on a flRettP
                ' = -1 row give SommaImponibile 800.
                sSQL = "SELECT Count(" & RsPrev.Rows(I).Item("Cod_Aliq") & ") AS Conteggio, "
                sSQL = sSQL & "Sum(iif(flRettP=-1,Retribuzione * -1,Retribuzione)) AS SommaImponibile, "
                sSQL = sSQL & "Sum(iif(flRettP=-1," & RsPrev.Rows(I).Item("Cod_Aliq") & " * -1," & RsPrev.Rows(I).Item("Cod_Aliq") & ")) AS Somma "
                sSQL = sSQL & "FROM RETRIBUZIONI "
                sSQL = sSQL & "WHERE RETRIBUZIONI.ID_Periodo = " & rifIDPeriodo
                ' Only employees with a positive amount in that rate column are counted and
                ' summed.
                sSQL = sSQL & " AND " & RsPrev.Rows(I).Item("Cod_Aliq") & " > 0 "
                ' 23/01/2006 - tolto il totalizzatore per EU e per tutte le aliquote
                ' 20/01/04 - MODIFICA 556 - Totali CASAGIT e riepilogo contributivo
                '                            rimosso il filtro su Anno_comp != 0

                If pMese <> "" Then
                    ' With GROUP BY and HAVING, a month with no matching rows returns zero rows
                    ' instead of one NULL row; the Else branch below then writes zeros. Without a
                    ' month the query returns a single row, and the IsNull checks cover its NULL
                    ' sums.
                    sSQL = sSQL & "GROUP BY RETRIBUZIONI.Mese_comp, RETRIBUZIONI.Anno_comp "
                    sSQL = sSQL & "HAVING (((RETRIBUZIONI.Mese_comp)=" & CInt(pMese) & ") AND (" _
                             & "(RETRIBUZIONI.Anno_comp)=" & CInt(pAnno) & "));"
                End If

                ManageDB.Connection_Select(sSQL, cnAzi, rsAliq)

                If rsAliq.Rows.Count > 0 Then
                    MySQL(I) = "Insert into WRAG ("
                    MySQL(I) = MySQL(I) & "Descrizione, "
                    MySQL(I) = MySQL(I) & "N_coll, "
                    MySQL(I) = MySQL(I) & "Imponibile, "
                    MySQL(I) = MySQL(I) & "Debito, "
                    MySQL(I) = MySQL(I) & "Titolo, "
                    MySQL(I) = MySQL(I) & "Cod_Aliq) "

                    MySQL(I) = MySQL(I) & "Values ("
                    ' The description is uppercased and its single quotes are doubled so it stays
                    ' a valid SQL string literal.
                    MySQL(I) = MySQL(I) & "'" & Replace(UCase(RsPrev.Rows(I)("Descr_Aliq")), "'", "''") & "', "
                    ' Each numeric result passes through Virgola before being written into the
                    ' statement text, and a NULL becomes the literal 0.
                    MySQL(I) = MySQL(I) & IIf(rsAliq.Rows(0).IsNull("Conteggio"), "0", Virgola(rsAliq.Rows(0).Item("Conteggio").ToString())) & ","
                    MySQL(I) = MySQL(I) & IIf(rsAliq.Rows(0).IsNull("SommaImponibile"), "0", Virgola(rsAliq.Rows(0).Item("SommaImponibile").ToString())) & ", "
                    If rsAliq.Rows(0).IsNull("Somma") Then
                        MySQL(I) = MySQL(I) & "0, '"
                    Else
                        MySQL(I) = MySQL(I) & Virgola(rsAliq.Rows(0).Item("Somma")) & ", '"
                    End If
                    If pMese <> "" Then
                        ' Titolo shows the payment period from rifUltimoMese and rifUltimoAnno,
                        ' not the pMese and pAnno used to filter.
                        MySQL(I) = MySQL(I) & "TOTALI CONTRIBUTI DOVUTI ALLA CASAGIT - periodo di pagamento: " & rifUltimoMese & "/" & rifUltimoAnno & "', '"
                    Else
                        MySQL(I) = MySQL(I) & "TOTALI CONTRIBUTI DOVUTI ALLA CASAGIT - riferimento: INTERA DENUNCIA', '"
                    End If
                    MySQL(I) = MySQL(I) & RsPrev.Rows(I).Item("Cod_Aliq") & "')"
                Else
                    ' A rate code with no matching employees still gets a row of zeros, so every
                    ' tabCDALI code appears in the listing.
                    MySQL(I) = "Insert into WRAG ("
                    MySQL(I) = MySQL(I) & "Descrizione, "
                    MySQL(I) = MySQL(I) & "N_coll, "
                    MySQL(I) = MySQL(I) & "Imponibile, "
                    MySQL(I) = MySQL(I) & "Debito, "
                    MySQL(I) = MySQL(I) & "Titolo, "
                    MySQL(I) = MySQL(I) & "Cod_Aliq) "

                    MySQL(I) = MySQL(I) & "Values ("
                    MySQL(I) = MySQL(I) & "'" & Replace(UCase(RsPrev.Rows(I)("Descr_Aliq")), "'", "''") & "', "
                    MySQL(I) = MySQL(I) & "0, "
                    MySQL(I) = MySQL(I) & "0, "
                    MySQL(I) = MySQL(I) & "0, '"
                    If pMese <> "" Then
                        MySQL(I) = MySQL(I) & "TOTALI CONTRIBUTI DOVUTI ALLA CASAGIT - periodo di pagamento: " & rifUltimoMese & "/" & rifUltimoAnno & "', '"
                    Else
                        MySQL(I) = MySQL(I) & "TOTALI CONTRIBUTI DOVUTI ALLA CASAGIT - riferimento: INTERA DENUNCIA', '"
                    End If

                    MySQL(I) = MySQL(I) & RsPrev.Rows(I).Item("Cod_Aliq") & "')"
                End If

            Next I

            ' Nothing built in the loop reaches the database before this point; all inserts go to
            ' ManageDB together as one transaction.
            ManageDB.Connection_Execute_Trans(MySQL, cnAzi)

        Catch Ex As Exception
            ' The error is logged with the method name and a message is shown; the exception is
            ' not rethrown, and WRAG may be left empty by the earlier delete.
            Call RegistraErrore(rifCodAzienda, Me.Name, "AggiornaRiepilogoCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The connection is closed only if open, which covers both a failed open and the early
            ' Exit Try.
            If cnAzi.State <> ConnectionState.Closed Then
                cnAzi.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Reads WRAG through Query_Select with the company code instead of an explicit connection, and
    ''' fully rebuilds the columns and items of lstCompensi on each call. It should run after
    ''' AggiornaRiepilogoCasagit has filled WRAG.
    ''' </summary>
    Private Sub VisualizzaCasagit()
        Dim rsSomma As DataTable
        Dim DRec As DataRow
        Dim sSQL As String
        Dim TotCasagit As Double

        Try
            rsSomma = New DataTable

            ' Totali comprensivi delle rettifiche retroattive
            sSQL = "SELECT * FROM WRAG "
            ManageDB.Query_Select(sSQL, rifCodAzienda, rsSomma)
            ' Configurazione della listView
            lstCompensi.Columns.Clear()
            lstCompensi.Items.Clear()
            lstCompensi.View = View.Details
            lstCompensi.LabelEdit = False
            lstCompensi.AllowColumnReorder = False
            lstCompensi.FullRowSelect = True
            lstCompensi.GridLines = True
            lstCompensi.MultiSelect = False

            lstCompensi.Columns.Add("Descrizione", 250, HorizontalAlignment.Left)
            lstCompensi.Columns.Add("N. Dip.", 80, HorizontalAlignment.Right)
            lstCompensi.Columns.Add("Imponibile", 120, HorizontalAlignment.Right)
            lstCompensi.Columns.Add("Somme a debito", 120, HorizontalAlignment.Right)

            TotCasagit = 0
            ' The SELECT has no ORDER BY, so row order is whatever the database returns until the
            ' user sorts a column.
            For Each DRec In rsSomma.Rows
                Dim itmX(3) As String
                itmX(0) = RTrim(DRec("Descrizione"))
                itmX(1) = DRec("N_coll")
                itmX(2) = Format(DRec("Imponibile"), "N")
                itmX(3) = Format(DRec("Debito"), "N")
                ' With Option Strict Off, Debito is converted late-bound for the running total.
                ' Format "N" gives group separators and two decimals according to the current
                ' culture.
                TotCasagit = TotCasagit + DRec("Debito")

                Dim lstListItem As New ListViewItem(itmX)

                DRec = Nothing

                lstCompensi.Items.Add(lstListItem)
            Next
            txtTotaleCompensi.Text = Format(TotCasagit, "N")

        Catch Ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "VisualizzaCasagit", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as VisualizzaCasagit over the same WRAG table; only the column widths, the
    ''' centred "N. Collab." header and the total variable differ.
    ''' </summary>
    Private Sub VisualizzaCompensi()
        Dim rsSomma As DataTable
        Dim DRec As DataRow
        Dim sSQL As String
        Dim TotCompensi As Double
        Try
            rsSomma = New DataTable

            ' Totali comprensivi delle rettifiche retroattive
            sSQL = "SELECT * FROM WRAG"
            ManageDB.Query_Select(sSQL, rifCodAzienda, rsSomma)
            ' Configurazione della listView
            lstCompensi.Columns.Clear()
            lstCompensi.Items.Clear()
            lstCompensi.View = View.Details
            lstCompensi.LabelEdit = False
            lstCompensi.AllowColumnReorder = False
            lstCompensi.FullRowSelect = True
            lstCompensi.GridLines = True
            lstCompensi.MultiSelect = False

            lstCompensi.Columns.Add("Descrizione", 370, HorizontalAlignment.Left)
            lstCompensi.Columns.Add("N. Collab.", 60, HorizontalAlignment.Center)
            lstCompensi.Columns.Add("Imponibile", 95, HorizontalAlignment.Right)
            lstCompensi.Columns.Add("Somme a debito", 95, HorizontalAlignment.Right)

            TotCompensi = 0

            For Each DRec In rsSomma.Rows
                Dim itmX(3) As String
                itmX(0) = RTrim(DRec("Descrizione"))
                itmX(1) = DRec("N_coll")
                itmX(2) = Format(DRec("Imponibile"), "N")
                itmX(3) = Format(DRec("Debito"), "N")
                ' The sum of every row's Debito is the figure shown in txtTotaleCompensi.
                TotCompensi = TotCompensi + DRec("Debito")

                Dim lstListItem As New ListViewItem(itmX)

                DRec = Nothing

                lstCompensi.Items.Add(lstListItem)
            Next
            txtTotaleCompensi.Text = Format(TotCompensi, "N")

        Catch Ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "VisualizzaCompensi", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
	
	Private Sub lstDebiti_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
	End Sub

	Private Sub lstCrediti_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
	End Sub

	Private Sub lstFondo_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
	End Sub
	
    ''' <summary>
    ''' sortCompensi keeps the last clicked column between clicks. Clicking a new column starts
    ''' ascending, and clicking the same column again flips the direction. The comparer then gets
    ''' the clicked column and the chosen order, and assigning it re-sorts the items.
    ''' </summary>
    Private Sub lstCompensi_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstCompensi.ColumnClick
        ' Serve a ordinare la colonna cliccata con il tasto sinistro del mouse
        If e.Column <> sortCompensi Then
            ' Set the sort column to the new column.
            sortCompensi = e.Column
            ' Set the sort order to ascending by default.
            lstCompensi.Sorting = Windows.Forms.SortOrder.Ascending
        Else
            ' Determine what the last sort order was and change it.
            If lstCompensi.Sorting = Windows.Forms.SortOrder.Ascending Then
                lstCompensi.Sorting = Windows.Forms.SortOrder.Descending
            Else
                lstCompensi.Sorting = Windows.Forms.SortOrder.Ascending
            End If
        End If
        ' Call the sort method to manually sort.
        lstCompensi.Sort()
        ' Set the ListViewItemSorter property to a new ListViewItemComparer
        ' object. Setting this property immediately sorts the
        ' ListView using the ListViewItemComparer object.
        lstCompensi.ListViewItemSorter = New ListViewItemComparer(e.Column, lstCompensi.Sorting)

    End Sub

	Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
		' Closed before it is disposed, so that the window that opened it is enabled again.
		Me.Close()
		Me.Dispose()
	End Sub
		
    Private Sub cmdAltriContributi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If cbbPeriodo.SelectedItem Is Nothing Then
            MessageBox.Show("Selezionare un periodo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Starts from True and turns False on the first failed check, after showing a warning, or on
    ''' any error. A trimmed code shorter than 11 characters fails; for example, a 10-character
    ''' fiscal code blocks the operation. If AZIENDA has no row, Rows(0) throws and the result is
    ''' False.
    ''' </summary>
    Private Function ControllaPIVA_CF() As Boolean
        ' restituisce TRUE se la Partita Iva è valorizzata correttamente, FALSE altrimenti
        Dim rsQRY As DataTable
        Dim MyError As String
        Dim MsgRis As Short
        Dim sSQL As String

        Dim Retribuzione As Double

        Try

            ControllaPIVA_CF = True
            rsQRY = New DataTable

            sSQL = "SELECT Cod_fiscale, P_IVA, flNO_PIVA  "
            sSQL = sSQL & "FROM AZIENDA "

            ManageDB.Query_Select(sSQL, rifCodAzienda, rsQRY)
            'Azienda
            If Len(rsQRY.Rows(0)("Cod_fiscale").ToString.Trim) < 11 Then

                MyError = "               Operazione non consentita " & Chr(10)
                MyError = MyError & Chr(10)
                MyError = MyError & "Il Codice Fiscale dell'Azienda non è correttamente valorizzato" & Chr(10)
                MyError = MyError & Chr(10)
                MyError = MyError & "Accedere alla finestra 'Dati Azienda' e correggere il valore" & Chr(10)

                MessageBox.Show(MyError, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                ControllaPIVA_CF = False
                Exit Try
            End If
            ' The VAT number is checked only when flNO_PIVA is 0; any other value skips the check.
            If rsQRY.Rows(0)("flNO_PIVA") = 0 Then
                If Len(rsQRY.Rows(0)("P_IVA").ToString.Trim) < 11 Then

                    MyError = "               Operazione non consentita " & Chr(10)
                    MyError = MyError & Chr(10)
                    MyError = MyError & "La Partita IVA dell'Azienda non è correttamente valorizzata" & Chr(10)
                    MyError = MyError & Chr(10)
                    MyError = MyError & "Accedere alla finestra 'Dati Azienda' e correggere il valore" & Chr(10)

                    MessageBox.Show(MyError, "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                    ControllaPIVA_CF = False

                    Exit Try
                End If
            End If

        Catch Ex As Exception
            Call RegistraErrore(rifCodAzienda, Me.Name, "ControllaPIVA_CF", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Syneza.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Returning False on error makes a caller that tests the result stop, as it would on a
            ' failed check.
            ControllaPIVA_CF = False
        End Try
    End Function
End Class
