' Serves as the MDI main window. At load it validates the register database and ini file, then
' opens either the database selection form or the company list. It then asks a web service for the
' latest version and warns when the local one is older. Most menu handlers first call
' CloseOpenForms so only one working view is open at a time, and several repeat the same validity
' check that sends the user back to frmSelezionaDB. Maintenance handlers work on the company
' database in rifCodAzienda or the one selected in frmElencoAziende: recalculating contributions,
' updating base tables and deleting old periods.
Imports System.Data.OleDb
Public Class frmMDI

    Private Sub frmMDI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Or evaluates both checks, so IsInvalidFileIni still runs when the register check has
        ' already failed; either failure opens the selection form instead of the company list.
        If IsInvalidDbRegistro() Or IsInvalidFileIni() Then
            MessageBox.Show("File di inizializzazione mancante o errato.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            frmSelezionaDB.Show()
        Else
            frmElencoAziende.Show()
        End If


        'Aggiunto codice per controllo versione
        Try

            ' Attesa gets a label here and an empty string in Finally, so the waiting state is
            ' cleared on every path, including a failed call.
            Attesa("Controllo versione")
            Dim parameters() As Object
            Dim returnValue As Object

            returnValue = CallWebService("http://portaleweb.example/DASM_WebService/UltimaVersioneDASM.asmx", "UltimaVersioneDASM", "GetLatestVersion", parameters, "", "")
            ' A Nothing result, an empty string and any exception all lead to the same "could not
            ' connect" notice; only a non-empty reply reaches the version comparison.
            If Not returnValue Is Nothing Then

                If returnValue.ToString <> "" Then
                    ' Dots are removed and the rest is read as one integer. For example, a local
                    ' "2.1.5" becomes 215 and a remote "2.1.6" becomes 216, so 215 < 216 shows the
                    ' update notice; equal or higher local numbers show nothing.
                    If CInt(GetAppVersion.Replace(".", "")) < CInt(returnValue.ToString.Replace(".", "")) Then
                        MessageBox.Show("                       CONTROLLO VERSIONE" & vbLf & vbLf & "Nella sezione dedicata al DASM del sito internet dell'GARLERIA" & vbLf & "è stata rilasciata una nuova versione di NORLEBEX" & vbLf & "Vi invitiamo ad effettuare l'aggiornamento.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    MessageBox.Show("                                       CONTROLLO VERSIONE" & vbLf & vbLf & "Non è stato possibile collegarsi al sito internet dell'GARLERIA." & vbLf & "Vi invitiamo a verificare l'eventuale presenza di una nuova versione prima di iniziare l'attività." & vbLf & "(ignorate il messaggio se avete appena installato l'ultima versione)", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Else
                MessageBox.Show("                                       CONTROLLO VERSIONE" & vbLf & vbLf & "Non è stato possibile collegarsi al sito internet dell'GARLERIA." & vbLf & "Vi invitiamo a verificare l'eventuale presenza di una nuova versione prima di iniziare l'attività." & vbLf & "(ignorate il messaggio se avete appena installato l'ultima versione)", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show("                                       CONTROLLO VERSIONE" & vbLf & vbLf & "Non è stato possibile collegarsi al sito internet dell'GARLERIA." & vbLf & "Vi invitiamo a verificare l'eventuale presenza di una nuova versione prima di iniziare l'attività." & vbLf & "(ignorate il messaggio se avete appena installato l'ultima versione)", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Attesa("")
        End Try


    End Sub

    ''' <summary>
    ''' Every other form is closed before the selection form opens, so no open view keeps working
    ''' against the previously selected register.
    ''' </summary>
    Private Sub SelezionaRegistroToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelezionaRegistroToolStripMenuItem.Click
        CloseOpenForms()
        frmSelezionaDB.Show()

    End Sub

    ''' <summary>
    ''' Closes MDI children first, then any remaining non-container forms, leaving this main window
    ''' open.
    ''' </summary>
    Private Sub CloseOpenForms()
        Dim i As Integer
        ' Runs from the last index down so closing one child never shifts the index of a child
        ' still to be visited.
        For i = MdiChildren.Length - 1 To 0 Step -1
            MdiChildren(i).Close()
        Next
        ' Application.OpenForms shrinks as each form closes, so a backward walk keeps the
        ' remaining indices valid; forms that are MDI containers are skipped, which keeps this
        ' window alive.
        For i = Application.OpenForms.Count - 1 To 0 Step -1
            If Not Application.OpenForms.Item(i).IsMdiContainer Then
                Application.OpenForms.Item(i).Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reopens the company list after re-running the Load checks, but with a message that blames
    ''' the selected register.
    ''' </summary>
    Private Sub ElencoAziendeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElencoAziendeToolStripMenuItem.Click

        CloseOpenForms()

        If IsInvalidDbRegistro() Or IsInvalidFileIni() Then
            MessageBox.Show("DB di registro selezionato non valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            frmSelezionaDB.Show()
        Else
            frmElencoAziende.Show()
        End If

    End Sub

    ''' <summary>
    ''' End stops the process at once, so FormClosing and FormClosed handlers of open forms are not
    ''' raised.
    ''' </summary>
    Private Sub EsciToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EsciToolStripMenuItem.Click
        End
    End Sub

    ''' <summary>
    ''' The same guard as the company list: an invalid register or ini file sends the user to the
    ''' selection form instead.
    ''' </summary>
    Private Sub InviaSegnalazioniToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InviaSegnalazioniToolStripMenuItem.Click

        CloseOpenForms()

        If IsInvalidDbRegistro() Or IsInvalidFileIni() Then
            MessageBox.Show("DB di registro selezionato non valido.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            frmSelezionaDB.Show()
        Else
            'Invia segnalazioni
            ' MdiParent before Show: under Mono a form made MDI child in its own Load (handle already
            ' created) keeps a stray window whose events, once the form is closed, reach a disposed form.
            frmInviaSegnalazioni.MdiParent = Me
            frmInviaSegnalazioni.Show()
        End If

    End Sub

    Private Sub GeneraScioperoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GeneraScioperoToolStripMenuItem.Click


    End Sub

    ''' <summary>
    ''' Marks every WCOMP row of the current company as modified and then has frmCompensi
    ''' recalculate; the outer Try logs unexpected errors, while the inner one handles failures of
    ''' the recalculation itself.
    ''' </summary>
    Private Sub RicalcoloConToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RicalcoloConToolStripMenuItem.Click

        Try
            ' The default button is No, so pressing Enter cancels the recalculation.
            If MessageBox.Show("Effettuare il ricalcolo dei contributi?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Dim Connessione As New OleDbConnection
                Try
                    ' Connessione starts as a new object, but OpenDBConnection may replace it with
                    ' Nothing; the branch below and the Finally test both account for that.
                    Connessione = OpenDBConnection(rifCodAzienda)

                    ' -1 is the Jet/Access value for True, so the update flags every row in WCOMP
                    ' for the recalculation.
                    sSQL = "Update WCOMP set Modificato = -1"

                    If Connessione Is Nothing Then
                        ' With no open connection, the update runs through Query_Execute by
                        ' company code instead of on a connection.
                        Query_Execute(sSQL, rifCodAzienda, True)
                    Else
                        Connection_Execute(sSQL, Connessione, 0)
                    End If

                    ' Calcola_Compensi shows its own message when it fails.
                    If frmCompensi.Calcola_Compensi(Connessione) Then
                        MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                Catch ex As Exception
                    MessageBox.Show("Errore nella fase di ricalcolo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Finally
                    ' The connection is closed only when one was actually obtained and is still
                    ' open.
                    If Connessione IsNot Nothing AndAlso Connessione.State <> ConnectionState.Closed Then
                        Connessione.Close()
                    End If
                End Try
            End If
        Catch ex As Exception
            ' Inside a Catch, Err.Number and Err.Description reflect the caught exception, so the
            ' log records it before the generic message is shown.
            RegistraErrore(rifCodAzienda, Me.Name, "RicalcoloConToolStripMenuItem_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Shares the MdiParent-before-Show order of frmInviaSegnalazioni, after clearing all other
    ''' forms.
    ''' </summary>
    Private Sub RipristinaArchivioToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RipristinaArchivioToolStripMenuItem.Click
        CloseOpenForms()

        frmRipristinaArchivio.MdiParent = Me
        frmRipristinaArchivio.Show()
    End Sub

    Private Sub InfoDASMToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoDASMToolStripMenuItem.Click
        frmInfo.Show()

    End Sub

    ''' <summary>
    ''' Asks for confirmation, has AggiornamentiArchvio build the statements for the base tables and
    ''' runs them through Query_Execute_Trans for rifCodAzienda.
    ''' </summary>
    Private Sub AggiornaTabelleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AggiornaTabelleToolStripMenuItem.Click



        Try
            Dim oAggiorna As AggiornamentiArchvio
            Dim sSQL() As String

            If MessageBox.Show("Procedere con l'aggiornamento delle tabelle di base?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                ' Return inside Try still runs Finally, which resets Attesa and the cursor even
                ' though neither was changed yet.
                Return
            End If

            Attesa("Aggiornamento tabelle di base")
            Me.Cursor = Cursors.WaitCursor

            oAggiorna = New AggiornamentiArchvio
            ' The statements in sSQL run, and success is reported, only when AggiornaTabelleBase
            ' returns True; otherwise the handler ends silently.
            If oAggiorna.AggiornaTabelleBase(True, 0, sSQL) Then
                Query_Execute_Trans(sSQL, rifCodAzienda)
                MessageBox.Show("Aggiornamento effettuato correttamente.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "AggiornaTabelleToolStripMenuItem_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Attesa("")

            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Each FAQ menu entry passes its own index to frmFAQ.ShowForm, which picks the content to
    ''' show.
    ''' </summary>
    Private Sub mnuFaq1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq1.Click
        frmFAQ.ShowForm(1)
    End Sub

    Private Sub mnuFaq2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmFAQ.ShowForm(2)
    End Sub

    Private Sub mnuFaq3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq3.Click
        frmFAQ.ShowForm(3)
    End Sub

    Private Sub mnuFaq4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmFAQ.ShowForm(4)
    End Sub

    Private Sub mnuFaq5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq5.Click
        frmFAQ.ShowForm(5)
    End Sub

    Private Sub mnuFaq6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq6.Click
        frmFAQ.ShowForm(6)
    End Sub

    Private Sub mnuFaq7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmFAQ.ShowForm(7)
    End Sub

    Private Sub mnuFaq8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmFAQ.ShowForm(8)
    End Sub

    Private Sub mnuFaq9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmFAQ.ShowForm(9)
    End Sub

    Private Sub mnuFaq10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq10.Click
        frmFAQ.ShowForm(10)
    End Sub

    Private Sub SpostaNominativiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpostaNominativiToolStripMenuItem.Click
        ' Opened modally and without CloseOpenForms, so the forms already open stay as they are.
        frmSpostaDipendenti.ShowDialog()
    End Sub

    Private Sub mnuFaq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq.Click
    End Sub

    Private Sub mnuFaq0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFaq0.Click
        frmFAQ.ShowForm(0)
    End Sub

    Private Sub EliminaVecchieDenunceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Deletes, for the selected company, every period with Anno_rif up to the year typed, together
    ''' with its dependent rows, after two confirmations and a range check on the year.
    ''' </summary>
    Private Sub EliminaDenuncePrecedentiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EliminaDenuncePrecedentiToolStripMenuItem.Click

        Dim i As Integer
        Dim sAnno As String
        Dim iPeriodo As Integer
        Dim dt As DataTable
        Dim rifAzienda As String
        Dim sMess As String
        Dim sDel() As String

        Dim Connessione As New OleDbConnection
        Try
            sMess = ""
            sMess = "                        ATTENZIONE !!!" & vbCrLf
            sMess += "Questa funzionalità consente di 'alleggerire' gli archivi " & vbCrLf
            sMess += "eliminando i dati delle denunce relative a periodi precedenti." & vbCrLf
            sMess += "Prima di procedere si raccomada di effettuare i " & vbCrLf
            sMess += "Backup degli archivi interessati da questa operazione." & vbCrLf
            sMess += "Si desidera proseguire ?"

            ' Default button is No; the warning asks the user to back up the archives before
            ' continuing.
            If MessageBox.Show(sMess, "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            sAnno = ""
            ' An empty or cancelled InputBox gives a non-numeric string, which the next check
            ' rejects.
            sAnno = InputBox("Digitare l'anno dal quale, procedendo a ritroso, si desidera eliminare le denunce", "Elimina denunce precedenti")

            If Not IsNumeric(sAnno) Then
                MessageBox.Show("Anno non valido", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Taken together, the checks accept only years from 2000 up to the current year minus
            ' two; the current and previous year are refused with their own messages.
            If CDbl(sAnno) > Now.Year Then
                MessageBox.Show("Anno non valido", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If CDbl(sAnno) = Now.Year Then
                MessageBox.Show("Non è ammesso cancellare l'anno corrente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If CDbl(sAnno) = Now.Year - 1 Then
                MessageBox.Show("Non è ammesso cancellare l'anno precedente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If CDbl(sAnno) = 0 Then
                MessageBox.Show("Anno non valido", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If CDbl(sAnno) < 2000 Then
                MessageBox.Show("Anno non valido", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'controllo che sia selezionata un'azienda
            If frmElencoAziende.lstElencoAziende.SelectedItems.Count = 0 Then
                MessageBox.Show("E' necessazione selezionare un'Azienda", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            rifAzienda = ""
            rifAzienda = frmElencoAziende.lstElencoAziende.SelectedItems(0).Text
            If rifAzienda = "" Then
                MessageBox.Show("E' necessazione selezionare un'Azienda", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            'Determino il tipo (Garleria1 o 2)
            If rifAzienda = "0152" Then
                rifTipoRAI = frmElencoAziende.lstElencoAziende.Items(frmElencoAziende.lstElencoAziende.SelectedIndices(0)).SubItems(3).Text
            Else
                rifTipoRAI = "C"

            End If

            iPeriodo = 0

            Dim strSql As String
            strSql = ""

            dt = New DataTable

            ' InvariantCulture keeps the number free of locale formatting, so the SQL text stays
            ' valid when the regional decimal separator is a comma.
            strSql = "SELECT Id_periodo from STORICO_AZ where Anno_rif <= " & CDbl(sAnno).ToString(System.Globalization.CultureInfo.InvariantCulture)

            ' Periods are visited newest first, by year then month.
            strSql += " order by anno_rif desc, mese_rif desc"

            Query_Select(strSql, rifAzienda, dt)

            ' Having no period at or before the year means nothing to delete, so the user is told
            ' before any confirmation.
            If dt.Rows.Count = 0 Then
                MessageBox.Show("Non risultano denunce per l'anno indicato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            sMess = ""
            ' The query keeps Anno_rif <= N, so the message names N + 1: typing N deletes every
            ' period before year N + 1.
            sMess = "Si conferma la cancellazione delle denunce precedenti l'anno " & CDbl(sAnno) + 1 & " per l'Azienda " & vbCrLf
            sMess = sMess & "[" & frmElencoAziende.lstElencoAziende.SelectedItems(0).Text & "] " & frmElencoAziende.lstElencoAziende.Items(frmElencoAziende.lstElencoAziende.SelectedIndices(0)).SubItems(1).Text

            If MessageBox.Show(sMess, "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            ' The connection is opened only after both confirmations, and for rifAzienda, which
            ' may differ from rifCodAzienda.
            Connessione = OpenDBConnection(rifAzienda)
            ' This gives seven slots, indices 0 to 6, one for each delete statement below.
            ReDim sDel(6)

            i = 0

            ' Each period is deleted by its own Connection_Execute_Trans call; an exception jumps
            ' to the Catch, so periods later in the order are not processed.
            For i = 0 To dt.Rows.Count - 1
                ' The value read from Id_periodo serves both as the bound parameter and as the
                ' literal in the last two statements.
                iPeriodo = dt.Rows(i)("Id_periodo")
                Dim vPeriodo() As Object = {iPeriodo}
                ' The deletes run child-first. WCONTR, WMESIC and WMESII rows are found only
                ' through their WCOMP rows, so WCOMP must still exist when these statements run.
                ' STORICO_AZ goes last because its ID_Periodo is the key every other statement
                ' filters on.
                sDel(0) = "DELETE * FROM WCONTR WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE ID_Periodo = ?)"
                sDel(1) = "DELETE * FROM WMESIC WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE ID_Periodo = ?)"
                sDel(2) = "DELETE * FROM WMESII WHERE id_Compenso IN (SELECT id_Compenso FROM WCOMP WHERE ID_Periodo = ?)"
                sDel(3) = "DELETE * FROM WCOMP WHERE ID_Periodo = ?"
                sDel(4) = "DELETE * FROM EVENTI_GS WHERE Id_Periodo = ?"
                ' These two statements carry the period inline, which is why their parameter
                ' entries below are Nothing.
                sDel(5) = "DELETE * FROM STORICO_DIP WHERE ID_Periodo = " & iPeriodo
                sDel(6) = "DELETE * FROM STORICO_AZ WHERE ID_Periodo = " & iPeriodo

                ' The parameter array matches sDel by position: five copies of vPeriodo for the
                ' "?" statements, then Nothing for the two with the value inline.
                Connection_Execute_Trans(sDel, Connessione, {vPeriodo, vPeriodo, vPeriodo, vPeriodo, vPeriodo, Nothing, Nothing})

            Next

            MessageBox.Show("Operazione effettuata correttamente", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any failure in validation, selection, query or deletion ends here with a single
            ' generic message.
            MessageBox.Show("Errore", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            ' Closes the connection opened at 343 if it is still open, including after an early
            ' Exit Sub.
            If Connessione.State <> ConnectionState.Closed Then
                Connessione.Close()
            End If

        End Try
    End Sub

    Private Sub TabellaEventiToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        rifTitoloStampa = "TabellaEventi"
        frmStampe.ShowForm(9, rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno, Nothing, "", 0, 0)

    End Sub

    Private Sub LegameStatusEventiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        rifTitoloStampa = "LegameStatusEventi"
        frmStampe.ShowForm(10, rifUltimoMese.PadLeft(2, "0"c) & "/" & rifUltimoAnno, Nothing, "", 0, 0)

    End Sub

    ''' <summary>
    ''' Print handlers set rifTitoloStampa, then call frmStampe.ShowForm with a report code (11
    ''' here, 10, 9 and 12 below) and "0/0" for month and year.
    ''' </summary>
    Private Sub TabellaStatusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabellaStatusToolStripMenuItem.Click
        rifTitoloStampa = "TabellaStatus"
        frmStampe.ShowForm(11, "0/0", Nothing, "", 0, 0)
    End Sub

    Private Sub LegameStatusEventiToolStripMenuItem_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LegameStatusEventiToolStripMenuItem.Click
        rifTitoloStampa = "LegameStatusEventi"
        frmStampe.ShowForm(10, "0/0", Nothing, "", 0, 0)

    End Sub

    Private Sub TabellaEventiToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabellaEventiToolStripMenuItem.Click
        rifTitoloStampa = "TabellaEventi"
        frmStampe.ShowForm(9, "0/0", Nothing, "", 0, 0)

    End Sub

    Private Sub TabelleDiBaseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabelleDiBaseToolStripMenuItem.Click


    End Sub

    Private Sub UtilityToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UtilityToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' Same pattern with report code 12 and "TabellaQualifiche" as the print title.
    ''' </summary>
    Private Sub TabellaQualificheToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabellaQualificheToolStripMenuItem.Click
        rifTitoloStampa = "TabellaQualifiche"
        frmStampe.ShowForm(12, "0/0", Nothing, "", 0, 0)
    End Sub
End Class
