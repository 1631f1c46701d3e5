' Builds a separate Access database with the payroll details of one company and period, to be
' handed on as a detail file. CreaDbDettaglio checks that the template folder and template
' database exist. It replaces any earlier output for the same company, month and year with a fresh
' copy of the template. It then runs two INSERT ... IN queries through ManageDB.Query_Execute:
' first the RETRIBUZIONI rows of the period with the employee's name and tax code, then the EVENTI
' rows of the period limited to event types 'C' and 'S'. Company, month, year and period id are
' all read from shared values on Main.
Option Strict Off
Option Explicit On

Imports System.IO


Partial Public Class frmTotaliStampe
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Main.rifCodAzienda, rifUltimoMese, rifUltimoAnno and rifIDPeriodo must be set before the
    ''' call. The output file is named dettaglioDasm + company code + MonthName(month) + year +
    ''' ".mdb". With company "A1" and month "3", the name starts "dettaglioDasmA1" followed by the
    ''' month name. MonthName follows the current culture, so the file name changes with the
    ''' machine's language. A month value that CInt or MonthName rejects raises an exception, which
    ''' ends in the Catch block.
    ''' </summary>
    Private Sub CreaDbDettaglio()
        Try
            Dim SQL As String

            ' The folder is checked before the file so the message names the missing folder. Both
            ' checks return quietly after the message, and no output file is touched.
            If Not System.IO.Directory.Exists(Generic.GetApplicationPath() & "\Template") Then
                MsgBox("La cartella '" & Generic.GetApplicationPath() & "\Template' non è stata trovata." & vbLf & _
                       "Non sarà possibile generare il file dei dettagli !")
                Return
            End If
            ' Exit Sub behaves the same as the Return above.
            If Not System.IO.File.Exists(Generic.GetApplicationPath() & "\Template\dbDettaglioDASM.mdb") Then
                MsgBox("Il file '" & Generic.GetApplicationPath() & "\Template\dbDettaglioDASM.mdb' non è stato trovato." & vbLf & _
                       "Non sarà possibile generare il file dei dettagli !")
                Exit Sub
            End If

            ' Any file left by an earlier run for the same company and period is removed.
            ' File.Copy below is called without overwrite and would throw if the destination
            ' existed. Deleting it also means the rows are written into an empty template, not
            ' appended to old data.
            If System.IO.File.Exists(Generic.GetApplicationPath() & "\dettaglioDASM\dettaglioDasm" & _
                                     Main.rifCodAzienda & MonthName(CInt(Main.rifUltimoMese)) & Main.rifUltimoAnno & ".mdb") Then
                System.IO.File.Delete(Generic.GetApplicationPath() & "\dettaglioDASM\dettaglioDasm" & _
                                     Main.rifCodAzienda & MonthName(CInt(Main.rifUltimoMese)) & Main.rifUltimoAnno & ".mdb")
            End If

            ' File.Copy fails when the destination folder is missing, so the folder is created
            ' first on the first run.
            If Not System.IO.Directory.Exists(Generic.GetApplicationPath() & "\dettaglioDASM") Then
                System.IO.Directory.CreateDirectory(Generic.GetApplicationPath() & "\dettaglioDASM")
            End If

            ' The template must already contain RETRIBUZIONI and EVENTI tables whose columns
            ' accept the two inserts below.
            System.IO.File.Copy(Generic.GetApplicationPath() & "\Template\dbDettaglioDASM.mdb", Generic.GetApplicationPath() & _
                                "\dettaglioDASM\dettaglioDasm" & Main.rifCodAzienda & MonthName(CInt(Main.rifUltimoMese)) & _
                                Main.rifUltimoAnno & ".mdb")

            ' The target column list is matched to the SELECT list by position, not by name. Both
            ' lists must keep the same count and order, or values land in the wrong columns or the
            ' insert fails. Id_Retribuzione is copied unchanged, so EVENTI rows copied later still
            ' join to their retribuzione in the new file.
            SQL = "INSERT INTO RETRIBUZIONI (Id_Retribuzione, Cognome, Nome, "
            SQL = SQL & "Cod_fiscale, "
            SQL = SQL & "Riga_retribuzione, "
            SQL = SQL & "Anno_paga, "
            SQL = SQL & "Mese_paga, "
            SQL = SQL & "Anno_comp, "
            SQL = SQL & "Mese_comp, "
            SQL = SQL & "Cod_qualifica, "
            SQL = SQL & "Giorni_lavoro, "
            SQL = SQL & "Segno, Retribuzione, "
            SQL = SQL & "Imponib_contr_agg, "
            SQL = SQL & "Contr_aggiuntivo, "
            SQL = SQL & "Contr_infortuni, "
            SQL = SQL & "Contr_familiari, "
            SQL = SQL & "Assegni_nucleofam, "
            SQL = SQL & "Maggiorazione_ANF, "
            SQL = SQL & "Fondo_integrativo, "
            SQL = SQL & "Tot_IVS_Dipen, "
            SQL = SQL & "Tot_Ali_01, "
            SQL = SQL & "Tot_Ali_02, "
            SQL = SQL & "Tot_Ali_03, "
            SQL = SQL & "Tot_Ali_04, "
            SQL = SQL & "Tot_Ali_05, "
            SQL = SQL & "Tot_Ali_06, "
            SQL = SQL & "Tot_Ali_07, "
            SQL = SQL & "Tot_Ali_08, "
            SQL = SQL & "Tot_Ali_09, "
            SQL = SQL & "Tot_Ali_10, "
            SQL = SQL & "Tot_Ali_11, "
            SQL = SQL & "Tot_Ali_12, "
            SQL = SQL & "Tot_Ali_13, "
            SQL = SQL & "Tot_Ali_14, "
            SQL = SQL & "Tot_Ali_15, "
            SQL = SQL & "Fondo_perequativo, "
            SQL = SQL & "Cod_status, "
            SQL = SQL & "Perc_PT, "
            SQL = SQL & "Perc_Solid, "
            SQL = SQL & "Categoria_prof, "
            SQL = SQL & "flAliqArr, "
            SQL = SQL & "flContrAgg, "
            SQL = SQL & "flTipoArr, "
            SQL = SQL & "COCON, "
            SQL = SQL & "COEDI, "
            SQL = SQL & "COCNG, "
            SQL = SQL & "COQSE, "
            SQL = SQL & "flDenInpgi, "
            SQL = SQL & "flDenCasagit, "
            SQL = SQL & "flRettP, "
            SQL = SQL & "flCOQSE, "
            SQL = SQL & "flCOEDI, "
            SQL = SQL & "flCOCON, "
            SQL = SQL & "AddleDIS, "
            SQL = SQL & "flAssSostituzione, "
            SQL = SQL & "idAccordo, "
            SQL = SQL & "N_Scatti, "
            SQL = SQL & "Retr_teorica, "
            SQL = SQL & "Ore_lavorabili, "
            SQL = SQL & "Retr_oraria, "
            SQL = SQL & "Int_Salariale, "
            SQL = SQL & "Flag_Mass, "
            SQL = SQL & "SegnoCngIS, "
            SQL = SQL & "ConguaglioIS, "
            SQL = SQL & "SgravioDl104, "
            SQL = SQL & "SgravioL23421 "
            SQL = SQL & ") "

            ' The IN clause sends the inserted rows to the freshly copied .mdb, while the tables
            ' in FROM are read from the database the query runs against.
            SQL = SQL & "IN '" & Generic.GetApplicationPath() & "DettaglioDASM\dettaglioDasm" & _
                  Main.rifCodAzienda & MonthName(CInt(Main.rifUltimoMese)) & Main.rifUltimoAnno & ".mdb' "

            SQL = SQL & "SELECT RETRIBUZIONI.Id_Retribuzione, DIPENDENTI.Cognome, DIPENDENTI.Nome, DIPENDENTI.Cod_fiscale, "
            SQL = SQL & "RETRIBUZIONI.Riga_Retribuzione, "
            SQL = SQL & "RETRIBUZIONI.Anno_paga, "
            SQL = SQL & "RETRIBUZIONI.Mese_paga, "
            SQL = SQL & "RETRIBUZIONI.Anno_comp, "
            SQL = SQL & "RETRIBUZIONI.Mese_comp, "
            SQL = SQL & "RETRIBUZIONI.Cod_qualifica, "
            SQL = SQL & "RETRIBUZIONI.Giorni_lavoro, "
            SQL = SQL & "RETRIBUZIONI.Segno, "
            SQL = SQL & "RETRIBUZIONI.Retribuzione, "
            SQL = SQL & "RETRIBUZIONI.Imponib_contr_agg, "
            SQL = SQL & "RETRIBUZIONI.Contr_aggiuntivo, "
            SQL = SQL & "RETRIBUZIONI.Contr_infortuni, "
            SQL = SQL & "RETRIBUZIONI.Contr_familiari, "
            SQL = SQL & "RETRIBUZIONI.Assegni_nucleofam, "
            SQL = SQL & "RETRIBUZIONI.Maggiorazione_ANF, "
            SQL = SQL & "RETRIBUZIONI.Fondo_integrativo, "
            SQL = SQL & "RETRIBUZIONI.Tot_IVS_Dipen, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_01, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_02, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_03, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_04, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_05, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_06, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_07, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_08, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_09, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_10, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_11, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_12, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_13, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_14, "
            SQL = SQL & "RETRIBUZIONI.Tot_Ali_15, "
            SQL = SQL & "RETRIBUZIONI.Fondo_perequativo, "
            SQL = SQL & "RETRIBUZIONI.Cod_status, "
            SQL = SQL & "RETRIBUZIONI.Perc_PT, "
            SQL = SQL & "RETRIBUZIONI.Perc_Solid, "
            SQL = SQL & "RETRIBUZIONI.Categoria_prof, "
            SQL = SQL & "RETRIBUZIONI.flAliqArr, "
            SQL = SQL & "RETRIBUZIONI.flContrAgg, "
            SQL = SQL & "RETRIBUZIONI.flTipoArr, "
            SQL = SQL & "RETRIBUZIONI.COCON, "
            SQL = SQL & "RETRIBUZIONI.COEDI, "
            SQL = SQL & "RETRIBUZIONI.COCNG, "
            SQL = SQL & "RETRIBUZIONI.COQSE, "
            SQL = SQL & "RETRIBUZIONI.flDenInpgi, "
            SQL = SQL & "RETRIBUZIONI.flDenCasagit, "
            SQL = SQL & "RETRIBUZIONI.flRettP, "
            SQL = SQL & "RETRIBUZIONI.flCOQSE, "
            SQL = SQL & "RETRIBUZIONI.flCOEDI, "
            SQL = SQL & "RETRIBUZIONI.flCOCON, "
            SQL = SQL & "RETRIBUZIONI.AddleDIS, "
            SQL = SQL & "RETRIBUZIONI.flAssSostituzione, "
            SQL = SQL & "RETRIBUZIONI.idAccordo, "
            SQL = SQL & "RETRIBUZIONI.N_Scatti, "
            SQL = SQL & "RETRIBUZIONI.Retr_teorica, "
            SQL = SQL & "RETRIBUZIONI.Ore_lavorabili, "
            SQL = SQL & "RETRIBUZIONI.Retr_oraria, "
            SQL = SQL & "RETRIBUZIONI.Int_Salariale, "
            SQL = SQL & "RETRIBUZIONI.Flag_Mass, "
            SQL = SQL & "RETRIBUZIONI.SegnoCngIS, "
            SQL = SQL & "RETRIBUZIONI.ConguaglioIS, "
            SQL = SQL & "RETRIBUZIONI.SgravioDl104, "
            SQL = SQL & "RETRIBUZIONI.SgravioL23421 "
            ' The inner join leaves out any retribuzione whose id_Dipendente has no matching
            ' employee.
            SQL = SQL & "FROM DIPENDENTI INNER JOIN RETRIBUZIONI ON DIPENDENTI.id_Dipendente = RETRIBUZIONI.id_Dipendente "
            ' The period id is concatenated as a bare value, so it must be numeric for the WHERE
            ' clause to parse.
            SQL = SQL & "WHERE RETRIBUZIONI.ID_Periodo = " & Main.rifIDPeriodo

            ManageDB.Query_Execute(SQL, Main.rifCodAzienda, True)

            ' EVENTI.* has no column list, so the template's EVENTI table must have the same
            ' columns in the same order as the source table.
            SQL = "INSERT INTO EVENTI "
            SQL = SQL & "IN '" & Generic.GetApplicationPath() & "DettaglioDASM\dettaglioDasm" & _
                  Main.rifCodAzienda & MonthName(CInt(Main.rifUltimoMese)) & Main.rifUltimoAnno & ".mdb' "
            SQL = SQL & "SELECT EVENTI.* "
            ' The join to TAB_EVENTI drops events whose code is missing from that table. The link
            ' through RETRIBUZIONI restricts events to retribuzioni of the current period.
            SQL = SQL & "FROM TAB_EVENTI INNER JOIN (RETRIBUZIONI INNER JOIN EVENTI ON RETRIBUZIONI.id_Retribuzione = EVENTI.id_Retribuzione) ON TAB_EVENTI.Cod_evento = EVENTI.Codice_evento "
            ' Only events whose Tipo_prestazione is 'C' or 'S' are copied; events of any other
            ' type are left out.
            SQL = SQL & "WHERE (((RETRIBUZIONI.ID_Periodo)=" & Main.rifIDPeriodo & ") AND ((TAB_EVENTI.Tipo_prestazione)='C' Or (TAB_EVENTI.Tipo_prestazione)='S'));"

            ManageDB.Query_Execute(SQL, Main.rifCodAzienda, True)

        Catch ex As Exception
            ' Any failure, including one after the copy, leaves whatever file was already created
            ' in place. The error is logged and shown, but not rethrown, so the caller cannot tell
            ' whether the detail file is complete.
            Generic.RegistraErrore(Main.rifCodAzienda, Me.Name, "CreaDbDettaglio", Err.Number, Err.Description)
            MessageBox.Show("Si è verificato un errore interno. Contattare il supporto Dasm.", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
