Imports System.IO
Imports System.Data

''' <summary>
''' The database files the program ships (IniDasm.xml, registry, template) as the program's own checks
''' read them: IsInvalidFileIni, IsInvalidDbRegistro, IsInvalidDbAzienda with its upgrade, and the
''' pre-print checks of Main.ControlliPreStampe.
''' </summary>
Public Class DatabaseFilesTests

    Private Shared Function Leggi(ByVal sSQL As String, ByVal sCod As String) As DataTable
        Dim dt As New DataTable
        ManageDB.Query_Select(sSQL, sCod, dt)
        Return dt
    End Function

    <Fact>
    Public Sub IsInvalidFileIni_RequiresItsFiveNodes()
        TestEnv.Reset()
        ' False means valid: the IniDasm.xml of a fresh environment passes.
        Assert.False(Generic.IsInvalidFileIni())

        Dim sIni As String = Path.Combine(TestEnv.AppDir, "IniDasm.xml")
        ' Removing just the PercorsoOldDasm node makes the file invalid.
        File.WriteAllText(sIni, File.ReadAllText(sIni).Replace("<PercorsoOldDasm></PercorsoOldDasm>", ""))
        Assert.True(Generic.IsInvalidFileIni())
        ' "<Dasm>" is not well-formed XML, and the check reports it as invalid.
        File.WriteAllText(sIni, "<Dasm>")
        Assert.True(Generic.IsInvalidFileIni())
    End Sub

    <Fact>
    Public Sub IsInvalidDbRegistro_WritesTheProgramVersionAndNeedsItsRow()
        TestEnv.Reset()
        ' Writes an older version into the registry, so that the check must overwrite it.
        ManageDB.Query_Execute("UPDATE VERSIONE SET Major = 5, Minor = 6, Revision = 3", "", True)
        Assert.False(Generic.IsInvalidDbRegistro())
        Dim dt As DataTable = Leggi("SELECT * FROM VERSIONE", "")
        Assert.Equal(1, dt.Rows.Count)
        ' The registry's three parts, each zero-padded to two digits, must equal the running
        ' program's version.
        Assert.Equal(Generic.GetAppVersion(), zPad(dt.Rows(0)("Major"), 2) & "." & zPad(dt.Rows(0)("Minor"), 2) & "." & zPad(dt.Rows(0)("Revision"), 2))

        ManageDB.Query_Execute("DELETE * FROM VERSIONE", "", True)
        ' With no VERSIONE row, the registry check fails.
        Assert.True(Generic.IsInvalidDbRegistro())
    End Sub

    <Fact>
    Public Sub IsInvalidDbAzienda_AcceptsANewCompanyAndRefusesWrongOnes()
        TestEnv.Reset()
        TestEnv.NewCompany("A001", 2024, 3)
        Using box As New MessageBoxAnswers()
            ' A new company passes and raises no message.
            Assert.False(Generic.IsInvalidDbAzienda("A001"))
            Assert.Empty(box.Texts)
        End Using
        ' A valid archive carries version "06.00.01".
        Assert.Equal("06.00.01", Leggi("SELECT Versione FROM AZIENDA", "A001").Rows(0)("Versione"))

        ' An archive written by a newer program.
        ManageDB.Query_Execute("UPDATE AZIENDA SET Versione = '07.00.00'", "A001", True)
        Using box As New MessageBoxAnswers()
            Assert.True(Generic.IsInvalidDbAzienda("A001"))
            Assert.Contains("Incongruenza tra le versioni", box.AllText())
        End Using

        ' A latest period outside the Gestione Separata.
        ManageDB.Query_Execute("INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) VALUES (2024, 4, 0, 0, 1, 1)", "A001", True)
        Using box As New MessageBoxAnswers()
            Assert.True(Generic.IsInvalidDbAzienda("A001"))
            Assert.Contains("non è iscritta alla Gestione Separata", box.AllText())
        End Using

        ' A company whose file is missing.
        Using box As New MessageBoxAnswers()
            ' A code with no archive file is reported invalid.
            Assert.True(Generic.IsInvalidDbAzienda("Z999"))
        End Using
    End Sub

    <Fact>
    Public Sub IsInvalidDbAzienda_UpgradesAnArchiveOfVersion050508()
        TestEnv.Reset()
        TestEnv.NewCompany("A002", 2024, 3)

        ' The archive as version 05.05.08 left it: without what the steps 05.05.09 to 05.06.03 create, and
        ' with the tables that step 06.00.00 drops.
        Dim sSQL As New List(Of String) From {
            "UPDATE AZIENDA SET Versione = '05.05.08'",
            "ALTER TABLE WCOMP DROP COLUMN m_Infortuni",
            "ALTER TABLE WRDIP DROP COLUMN m_Infortuni",
            "ALTER TABLE WRDIP DROP COLUMN c_Infortuni",
            "ALTER TABLE WRDIP DROP COLUMN tRec",
            "ALTER TABLE WRDIP DROP COLUMN idCompenso",
            "DROP TABLE WMESII", "DROP TABLE EVENTI_GS", "DROP TABLE TAB_EVENTIGS", "DROP TABLE RAPPORTI", "DROP TABLE CONTRATTI_GS",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_Qualifica, Compenso, Imponibile, nMesi, flAssicurato) VALUES (1, " & Main.rifIDPeriodo & ", 1, 2024, 3, 1, 100, 100, 1, 0)"}
        ' Creates the tables that step 06.00.00 drops, each with a single column, so the upgrade
        ' has something to remove.
        For Each sTab As String In {"ACCORDI_IS", "ConguaglioContrAgg", "CREDITI", "CREDITI_G", "CREDITI_M", "DEBITI", "DEBITI_G",
                                    "DEBITI_M", "EVENTI", "RECUPERI_IS", "RETRIBUZIONI", "RICHIESTE_L17820", "STORICO_TFR", "TAB_ALIQUOTE",
                                    "TAB_CASAGIT", "TAB_CATPROF", "TAB_CONTR_SETT", "TAB_CREDITI", "TAB_DEBITI", "TAB_L17820", "TAB_L19014",
                                    "TAB_L43892", "TAB_MASSIS", "TAB_MINIMI", "TAB_REGIONI", "TAB_RET_CONV", "TabCDALI"}
            sSQL.Add("CREATE TABLE " & sTab & " (Codice LONG)")
        Next
        ' The whole downgrade is applied as one batch on A002.
        ManageDB.Query_Execute_Trans(sSQL.ToArray(), "A002")
        ' The registry is also set to 5.5.8, so archive and registry agree and no version-mismatch
        ' message appears.
        ManageDB.Query_Execute("UPDATE VERSIONE SET Major = 5, Minor = 5, Revision = 8", "", True)

        Using box As New MessageBoxAnswers()
            Assert.False(Generic.IsInvalidDbAzienda("A002"))
            Assert.Contains("Sarà effettuato l'aggiornamento automatico", box.AllText())
            Assert.DoesNotContain("Versioni incongruenti", box.AllText())
        End Using

        ' The upgrade reaches 06.00.01, and the registry is rewritten to match.
        Assert.Equal("06.00.01", Leggi("SELECT Versione FROM AZIENDA", "A002").Rows(0)("Versione"))
        Dim dtVer As DataTable = Leggi("SELECT * FROM VERSIONE", "")
        Assert.Equal(6, CInt(dtVer.Rows(0)("Major")))
        Assert.Equal(1, CInt(dtVer.Rows(0)("Revision")))
        ' What the steps add is there, and what they drop is gone.
        Assert.Equal(0, CInt(Leggi("SELECT m_Infortuni FROM WCOMP", "A002").Rows(0)("m_Infortuni")))
        ' These reads assert nothing themselves: a missing column or table makes Leggi throw, as
        ' the RETRIBUZIONI read below shows.
        Leggi("SELECT m_Infortuni, c_Infortuni, tRec, idCompenso FROM WRDIP", "A002")
        Leggi("SELECT id_Compenso, Mese_inf, Anno_inf FROM WMESII", "A002")
        Leggi("SELECT Id_Periodo, Id_Evento, Id_Dipendente, Data_inizio_c, Data_fine_c, Data_fine_a, Cod_evento, TipoImpiego FROM EVENTI_GS", "A002")
        Leggi("SELECT Id_Dipendente, Id_Evento, TipoImpiego, Data_inizio, Data_fine FROM CONTRATTI_GS", "A002")
        ' The upgrade fills TAB_EVENTIGS with at least the code A01.
        Assert.Equal(1, Leggi("SELECT * FROM TAB_EVENTIGS WHERE Cod_evento = 'A01'", "A002").Rows.Count)
        Using box As New MessageBoxAnswers()
            ' RETRIBUZIONI, created above, is gone after the upgrade.
            Assert.ThrowsAny(Of Exception)(Sub() Leggi("SELECT * FROM RETRIBUZIONI", "A002"))
        End Using
    End Sub

    <Fact>
    Public Sub ControlliPreStampe_ReportsEachAnomaly()
        TestEnv.Reset()
        TestEnv.NewCompany("A003", 2024, 3)
        Dim p As Long = Main.rifIDPeriodo
        ' One collaborator per check: compensation row (Compenso, m_Infortuni, Anno/Mese_Comp), worked months
        ' (WMESIC), insured months (WMESII), contract (EVENTI_GS: type, start, end).
        Dim casi = {
            New With {.Cognome = "ROSSI", .Compenso = 1000, .mInf = 0, .Mesic = "", .Mesii = "", .Tipo = "I", .Fine = ""},
            New With {.Cognome = "BIANCHI", .Compenso = 500, .mInf = 2, .Mesic = "2024,2", .Mesii = "2024,2", .Tipo = "I", .Fine = ""},
            New With {.Cognome = "VERDI", .Compenso = 500, .mInf = 1, .Mesic = "2024,1", .Mesii = "2019,10", .Tipo = "I", .Fine = ""},
            New With {.Cognome = "NERI", .Compenso = 0, .mInf = 0, .Mesic = "2024,1", .Mesii = "", .Tipo = "I", .Fine = ""},
            New With {.Cognome = "GIALLI", .Compenso = 3000, .mInf = 0, .Mesic = "2024,2", .Mesii = "", .Tipo = "I", .Fine = ""},
            New With {.Cognome = "BRUNO", .Compenso = 800, .mInf = 0, .Mesic = "2024,2", .Mesii = "", .Tipo = "", .Fine = ""},
            New With {.Cognome = "ESPOSITO", .Compenso = 800, .mInf = 0, .Mesic = "2024,2", .Mesii = "", .Tipo = "D", .Fine = ""},
            New With {.Cognome = "ROMANO", .Compenso = 800, .mInf = 0, .Mesic = "2024,2", .Mesii = "", .Tipo = "D", .Fine = "31/12/2024"}}
        For i As Integer = 0 To casi.Length - 1
            Dim c = casi(i)
            ' The same number serves as id_Dipendente and id_Compenso, so the "#n" suffix of a
            ' result names its case.
            Dim id As Integer = i + 1
            Dim sSQL As New List(Of String) From {
                "INSERT INTO DIPENDENTI (id_Dipendente, Cod_fiscale, Cognome, Nome, Data_nascita, Sesso, MatricolaAz) VALUES (" & id & ", 'CF" & id & "', '" & c.Cognome & "', 'ANNA', '01/01/1980', 'F', '')",
                "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flCoCoCo) VALUES (" & id & ", " & p & ", -1, -1, -1, -1)",
                "INSERT INTO WCOMP (id_Compenso, id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_Qualifica, Compenso, Imponibile, nMesi, flAssicurato, m_Infortuni, Modificato) VALUES (" &
                    id & ", " & id & ", " & p & ", 1, 2024, 3, 1, " & c.Compenso & ", " & c.Compenso & ", 1, 0, " & c.mInf & ", 0)"}
            ' Mesic and Mesii hold "year,month", which drops into the VALUES list as two values.
            If c.Mesic <> "" Then sSQL.Add("INSERT INTO WMESIC (id_Compenso, Anno_Cop, Mese_Cop) VALUES (" & id & ", " & c.Mesic & ")")
            If c.Mesii <> "" Then sSQL.Add("INSERT INTO WMESII (id_Compenso, Anno_inf, Mese_inf) VALUES (" & id & ", " & c.Mesii & ")")
            ' Each case with a Tipo gets a contract from 01/01/2024; only ROMANO's has an end
            ' date.
            If c.Tipo <> "" Then sSQL.Add("INSERT INTO EVENTI_GS (Id_Periodo, Id_Dipendente, Data_inizio_c, Data_fine_c, Cod_evento, TipoImpiego) VALUES (" &
                                          p & ", " & id & ", '01/01/2024', '" & c.Fine & "', '', '" & c.Tipo & "')")
            ManageDB.Query_Execute_Trans(sSQL.ToArray(), "A003")
        Next

        Dim dt As DataTable = Main.ControlliPreStampe(p)

        Dim trovati As New List(Of String)
        For Each r As DataRow In dt.Rows
            ' Name, check, note, and the pay record the anomaly list opens (ID_Retribuzione).
            Dim sId As String = If(dt.Columns.Contains("ID_Retribuzione"), r("ID_Retribuzione").ToString(), "")
            trovati.Add(Trim(CStr(r("Nominativo"))) & " " & CStr(r("Tipo")) & " " & CStr(r("Nota") & "") & "#" & sId)
        Next
        ' The results are sorted, so the order in which the anomalies are reported does not
        ' matter.
        trovati.Sort()
        ' Each case gives its own check number. BRUNO, who has no contract, gives 6 and also 7
        ' with the note 02/2024. ESPOSITO gives 9 with no pay record, and ROMANO, whose contract
        ' has an end date, gives none.
        Assert.Equal({"BIANCHI ANNA 2 #2", "BRUNO ANNA 6 #6", "BRUNO ANNA 7 02/2024#6", "ESPOSITO ANNA 9 #", "GIALLI ANNA 5 #5",
                      "NERI ANNA 4 #4", "ROSSI ANNA 1 #1", "VERDI ANNA 3 #3"}, trovati.ToArray())
        ' The contracts are rebuilt in CONTRATTI_GS, and the covering ones are stamped with the period.
        Assert.Equal(7, Leggi("SELECT * FROM CONTRATTI_GS", "A003").Rows.Count)
        ' Collaborator 8 is ROMANO, whose contract keeps its type D.
        Assert.Equal("D", Leggi("SELECT TipoImpiego FROM CONTRATTI_GS WHERE Id_Dipendente = 8", "A003").Rows(0)("TipoImpiego"))
    End Sub

End Class
