' Collects the local error log and a trimmed copy of one company's database into a timestamped
' folder, zips it and mails the archive with the user's text and system details, offering to save
' the zip if sending fails. cmdInvia_Click drives the flow: GeneraXMLErrori and GeneraMDBPeriodo
' fill the folder, ZipFolder packs it and InviaMail sends it. The working folder is deleted in a
' Finally block whatever the outcome, while the zip written beside it is not removed here. Both
' buttons end by closing this form and showing frmElencoAziende again under frmMDI.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Net.Mail
Imports System.Text

Public Class frmInviaSegnalazioni

    Private Sub frmInviaSegnalazioni_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs as an MDI child of the frmMDI default instance.
        Me.MdiParent = frmMDI

        ' A subject already set before loading is kept; only an empty one gets the default.
        If txtOggetto.Text = "" Then
            txtOggetto.Text = "DASM - Invio Segnalazioni"
        End If


        txtEmail.Focus()
    End Sub
    Private Sub cmdInvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInvia.Click
        ' RTrim strips trailing spaces, so a field of blanks counts as empty and stops the send.
        If RTrim(txtEmail.Text) = "" Then
            MessageBox.Show("Inserisci la tua email", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim sDettSegnalazione As String = ""
        Try
            Dim sXMLErrori As String
            Dim sMDBPeriodo As String
            Dim sAttachments() As String
            Dim sDetCaratteristicheTecniche As String
            Dim sTesto As String
            Dim iResInvio As Integer
            ' The wait indicator is cleared in Finally, so every exit path, including the Exit Sub
            ' statements inside this Try, removes it.
            Main.Attesa("Invio segnalazione")


            'Se non esiste la cartella del client la creo
            If Not IO.Directory.Exists(GetApplicationPath() & "Segnalazioni") Then
                IO.Directory.CreateDirectory(GetApplicationPath() & "Segnalazioni")
            End If


            'Creo una subdirectory all'interno della cartella del cliente con data della proposta
            sDettSegnalazione = "Segnalazione_" & Format(Now(), "yyyyMMddHHmmss")
            ' The timestamp down to the second names the working folder, and later the zip file
            ' and the name suggested when saving.
            IO.Directory.CreateDirectory(GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione)

            'Imposto i percorsi degli XML
            Dim sFilenameXML As String = "DasmErrori_" & Format(Today, "yyyyMMdd") & ".xml"


            'Creazione degli XML su disco
            sXMLErrori = GeneraXMLErrori(sFilenameXML, sDettSegnalazione)

            'Creazione MDB in locale
            sMDBPeriodo = GeneraMDBPeriodo(sDettSegnalazione)

            'Zippo la cartella per creare l'allegato
            ZipFolder(GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione, GetApplicationPath() & "Segnalazioni\", sDettSegnalazione, False)

            'Invio gli XML generati per mail o, in alternativa, li salvo nel percorso scelto dall'utente
            ReDim sAttachments(0)
            ' The attachment path expects the zip to have been written in Segnalazioni under the
            ' same name as the working folder.
            sAttachments(0) = GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & ".zip"


            ' The block appended to the body lists platform, OS name, service pack and version,
            ' installed UI culture, current culture and the application's short date pattern.
            Dim ossystem As OperatingSystem = Environment.OSVersion
            sDetCaratteristicheTecniche = "Caratteristiche Tecniche" & vbCrLf
            sDetCaratteristicheTecniche = sDetCaratteristicheTecniche & "Platform: " & ossystem.Platform.ToString & vbCrLf
            sDetCaratteristicheTecniche = sDetCaratteristicheTecniche & "Operating System: " & My.Computer.Info.OSFullName & " " & ossystem.ServicePack & " ver. " & My.Computer.Info.OSVersion & " " & System.Globalization.CultureInfo.InstalledUICulture.ToString() & vbCrLf

            sDetCaratteristicheTecniche = sDetCaratteristicheTecniche & "Application Regional Settings: " & System.Globalization.CultureInfo.CurrentCulture.ToString & vbCrLf
            sDetCaratteristicheTecniche = sDetCaratteristicheTecniche & "Application Date Format: " & My.Application.Culture.DateTimeFormat.ShortDatePattern

            ' Invio della mail con gli allegati
            sTesto = txtTesto.Text
            sTesto = sTesto & vbCrLf & vbCrLf & sDetCaratteristicheTecniche

            ' InviaMail returns 1 only when the SMTP send succeeded; every other outcome gives -1.
            iResInvio = InviaMail(txtOggetto.Text, sTesto, sAttachments)

            If iResInvio <> 1 Then
                ' Per qualche motivo non siamo riusciti ad inviare l'email, salviamo il file zip sul PC dell'utente 
                If MessageBox.Show("Impossibile inviare la comunicazione per email." & vbCrLf & "Si desidera salvare il log delle segnalazioni per inviarlo in un secondo momento?", "NORLEBEX", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    SFV_XMLErrori.Title = "Dasm - Salvataggio log segnalazioni"
                    ' The folder name is suggested, and the filter supplies the .zip extension.
                    SFV_XMLErrori.FileName = sDettSegnalazione
                    SFV_XMLErrori.Filter = "Zip Files (*.zip)|*.zip"

                    If SFV_XMLErrori.ShowDialog = Windows.Forms.DialogResult.OK Then
                        ' An existing file at the chosen path is overwritten.
                        IO.File.Copy(GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & ".zip", SFV_XMLErrori.FileName, True)
                    Else
                        ' Cancelling leaves the form open so the user can try again; Finally still
                        ' removes the working folder.
                        Exit Sub
                    End If

                    MessageBox.Show("File salvato con successo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Exit Sub
                End If
            Else
                MessageBox.Show("Comunicazione inviata con successo.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            ' Reached only after a successful send or a completed save.
            Me.Close()
            frmElencoAziende.MdiParent = frmMDI
            frmElencoAziende.Show()
        Catch ex As Exception
            ' GeneraXMLErrori and GeneraMDBPeriodo log their own failure and rethrow, so such an
            ' error is recorded there and again here.
            RegistraErrore(rifCodAzienda, Me.Name, "cmdInvia_Click", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If IO.Directory.Exists(GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione) Then
                ' The deletion is recursive and covers only the working subfolder; the zip sits
                ' one level up in Segnalazioni.
                IO.Directory.Delete(GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione, True)
            End If

            Main.Attesa("")
        End Try
    End Sub
    ''' <summary>
    ''' Picks the period and company of the newest logged error that has both, copies that company's
    ''' database into the working folder and strips the copy down to that period, returning the
    ''' copy's path.
    ''' </summary>
    Private Function GeneraMDBPeriodo(ByVal sDettSegnalazione As String) As String
        Try
            Dim dtPeriodo As DataTable
            Dim sPdbCliente As String
            Dim sMDBPeriodo As String
            Dim lIDPeriodo As Long
            Dim sql As String

            ' Faccio una copia del suo PDB con un'unica mensilità
            dtPeriodo = New DataTable
            ' TOP 1 combined with ORDER BY Data DESC keeps only the most recent qualifying row.
            sql = "SELECT top 1 IDPeriodo, Cod_Azienda "
            sql = sql & " FROM ERRORI where IDPeriodo <> 0 and Cod_Azienda <> '' "
            sql = sql & " ORDER BY Data Desc "

            Query_Select(sql, "", dtPeriodo)

            ' With no qualifying row, or below with no database file, nothing is copied and an
            ' empty string comes back, so the report carries only the XML.
            If dtPeriodo.Rows.Count = 0 Then
                GeneraMDBPeriodo = ""
                Exit Function
            End If


            sPdbCliente = GetLocazioneDB()
            ' The file name is dbDASM, then the company code, then rifTipoRAI, then .mdb, inside
            ' the folder given by GetLocazioneDB.
            sPdbCliente &= "dbDASM" & dtPeriodo.Rows(0)("Cod_Azienda") & rifTipoRAI & ".mdb"

            If Not IO.File.Exists(sPdbCliente) Then
                GeneraMDBPeriodo = ""
                Exit Function
            End If

            ' For company code A01 the copy is named A01_MDBPeriodo_, then today's date as
            ' yyyyMMdd, then .mdb.
            sMDBPeriodo = dtPeriodo.Rows(0)("Cod_Azienda") & "_MDBPeriodo_" & Format(Today, "yyyyMMdd") & ".mdb"

            ' All deletions below run on this copy; the source database is only read.
            IO.File.Copy(sPdbCliente, GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & "\" & sMDBPeriodo, True)

            lIDPeriodo = dtPeriodo.Rows(0)("IDPeriodo")

            ' The order matters: each child table is emptied while its parent rows still exist,
            ' because the IN subqueries read WCOMP. Deleting a parent first would
            ' empty the subquery and leave the child rows of other periods in place.
            Dim queries(9) As String
            ' valori is indexed like queries: only slot 0 holds a value, bound to the single ?
            ' placeholder of the first statement, while the other statements embed the period id
            ' as text.
            Dim valori(9)() As Object
            queries(0) = "DELETE * FROM EVENTI_GS WHERE Id_Periodo <> ?"
            queries(2) = "DELETE * FROM STORICO_DIP WHERE ID_Periodo <> " & lIDPeriodo
            queries(3) = "DELETE * FROM WMESIC WHERE ID_Compenso IN ("
            queries(3) = queries(3) & "SELECT ID_Compenso FROM WCOMP WHERE ID_Periodo <> " & lIDPeriodo & ")"
            queries(4) = "DELETE * FROM WMESII WHERE ID_Compenso IN ("
            queries(4) = queries(4) & "SELECT ID_Compenso FROM WCOMP WHERE ID_Periodo <> " & lIDPeriodo & ")"
            queries(5) = "DELETE * FROM WCONTR WHERE ID_Compenso IN ("
            queries(5) = queries(5) & "SELECT ID_Compenso FROM WCOMP WHERE ID_Periodo <> " & lIDPeriodo & ")"
            queries(6) = "DELETE * FROM WCOMP WHERE ID_Periodo <> " & lIDPeriodo
            queries(9) = "DELETE * FROM STORICO_AZ WHERE ID_Periodo <> " & lIDPeriodo
            valori(0) = {lIDPeriodo}

            Query_Execute_Trans_MDBPeriodo(queries, GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & "\" & sMDBPeriodo, valori)

            'Compatto gli MDB per risparmiare spazio
            Dim sOrigine As String = GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & "\" & sMDBPeriodo
            ' The repaired output goes to RepairedDB.mdb in the same folder, yet the function
            ' still returns the path of the working copy.
            Dim sDestinazione As String = sOrigine.Substring(0, sOrigine.LastIndexOf("\")) & "\RepairedDB.mdb"

            RepairMDB(sOrigine, sDestinazione)

            GeneraMDBPeriodo = GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & "\" & sMDBPeriodo
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "GeneraMDBPeriodo", Err.Number, Err.Description)
            ' Rethrowing makes cmdInvia_Click abandon the whole report.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Dumps the whole ERRORI table, newest first, to an XML file in the working folder and returns
    ''' its full path.
    ''' </summary>
    Private Function GeneraXMLErrori(ByVal sXMLFileName As String, ByVal sDettSegnalazione As String) As String
        Try
            Dim dtErrori As DataTable
            Dim sSQL As String
            Dim fsXML As IO.FileStream
            Dim sPercorsoSalvataggio As String

            ' Leggiamo tutti gli errori e li salviamo su XML
            dtErrori = New DataTable

            sSQL = "SELECT * FROM ERRORI ORDER BY DATA DESC"

            Query_Select(sSQL, "", dtErrori)

            sPercorsoSalvataggio = GetApplicationPath() & "Segnalazioni\" & sDettSegnalazione & "\" & sXMLFileName

            'Si risolve così il problema della scrittura sul file XML che è esor attivo (security access denied)
            fsXML = IO.File.Open(sPercorsoSalvataggio, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
            ' The table name becomes the element name of each row in the written XML.
            dtErrori.TableName = "ERRORE"
            dtErrori.WriteXml(fsXML)
            fsXML.Close()
            fsXML.Dispose()
            fsXML = Nothing

            GeneraXMLErrori = sPercorsoSalvataggio
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "GeneraXMLErrori", Err.Number, Err.Description)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sends one message to the support address from the user's email, with every given file
    ''' attached, and returns 1 on success or -1 on any failure.
    ''' </summary>
    Private Function InviaMail(ByVal sOggetto As String, ByVal sTesto As String, ByVal sAttachments As String()) As Integer

        Try


            'Funzione avanzata di invio email
            Dim sServerSMTP As String
            Dim sPorta As String
            Dim sUsername As String
            Dim sPassword As String

            Dim sFrom As String
            Dim sCC As String

            Dim i As Integer
            Dim msg As MailMessage
            Dim sMessage As String
            Dim objFStr As IO.FileStream

            sServerSMTP = "pop.impresasemplice.it"
            sPorta = "25"
            sUsername = "SMTP_USERNAME"
            sPassword = "SMTP_PASSWORD"

            sFrom = txtEmail.Text
            sCC = ""

            msg = New MailMessage
            ' A malformed address typed by the user makes MailAddress throw, and the outer Catch
            ' turns that into -1.
            msg.From = New MailAddress(sFrom)

            msg.To.Clear()
            msg.To.Add(New MailAddress("supporto@assistenza.example"))

            ' sCC is set to an empty string just above, so no Bcc recipient is added.
            If sCC <> "" Then
                msg.Bcc.Clear()
                msg.Bcc.Add(New MailAddress(sCC))
            End If

            msg.Attachments.Clear()
            For i = 0 To sAttachments.Length - 1
                objFStr = IO.File.OpenRead(sAttachments(i))
                ' Each attachment is named after the text following the last backslash, so a path
                ' ending in Segnalazioni\Segnalazione_x.zip arrives as Segnalazione_x.zip.
                msg.Attachments.Add(New Attachment(objFStr, sAttachments(i).Substring(sAttachments(i).LastIndexOf("\") + 1)))
            Next

            sMessage = sTesto
            msg.Subject = sOggetto

            Dim SmtpMail As New SmtpClient()

            SmtpMail.Host = sServerSMTP
            ' The port is held as a string and converted with CInt.
            SmtpMail.Port = CInt(sPorta)

            Dim basicAuthenticationInfo As New System.Net.NetworkCredential()
            basicAuthenticationInfo.UserName = sUsername
            basicAuthenticationInfo.Password = sPassword

            SmtpMail.Credentials = basicAuthenticationInfo

            Dim retError As Boolean

            ' Only the send is wrapped here, so a failed send still reaches the disposal below
            ' instead of jumping to the outer Catch.
            Try
                msg.BodyEncoding = System.Text.Encoding.Default
                msg.Body = sMessage
                SmtpMail.Send(msg)
                retError = False
            Catch ex As Exception
                RegistraErrore(rifCodAzienda, Me.Name, "InviaMail", Err.Number, Err.Description)
                retError = True
            End Try
            ' Sent or not, the attachments' file streams are closed and the message is released.
            msg.Attachments.Dispose()
            msg.Dispose()

            If retError = True Then
                InviaMail = -1
            Else
                InviaMail = 1
            End If
        Catch ex As Exception
            RegistraErrore(rifCodAzienda, Me.Name, "InviaMail", Err.Number, Err.Description)
            InviaMail = -1
        End Try
    End Function

    ''' <summary>
    ''' Leaves without sending: the form is closed and disposed before the company list is shown
    ''' again.
    ''' </summary>
    Private Sub cmdUscita_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUscita.Click
        Me.Close()
        Me.Dispose()

        frmElencoAziende.MdiParent = frmMDI
        frmElencoAziende.Show()
    End Sub

End Class
