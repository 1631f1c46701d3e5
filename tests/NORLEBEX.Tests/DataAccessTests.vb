Imports System.Data
Imports System.IO

Public Class DataAccessTests

    ''' <summary>
    ''' A fresh environment with company 0001 (its file renamed DBDASM0001C.MDB, to be found without
    ''' regard to case) holding three collaborators, their period rows and compensation rows.
    ''' </summary>
    Private Shared Sub Ambiente()
        TestEnv.Reset()
        Dim sFile As String = TestEnv.NewCompany("0001", 2024, 3)
        File.Move(sFile, Path.Combine(Path.GetDirectoryName(sFile), "DBDASM0001C.MDB"))
        ManageDB.Query_Execute_Trans({"INSERT INTO DIPENDENTI (Cognome, Nome, Data_nascita) VALUES ('Rossi', 'Mario', '31/01/1970')",
            "INSERT INTO DIPENDENTI (Cognome, Nome, Data_nascita) VALUES ('bianchi', NULL, '15/06/1985')",
            "INSERT INTO DIPENDENTI (Cognome, Nome, Data_nascita) VALUES ('Verdi', 'Anna', '02/03/1960')",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (1, 10, -1, 1234.56)",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (2, 10, 0, 0.1)",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (3, 11, -1, 7)",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Compenso) VALUES (1, 10, 100)",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Compenso) VALUES (1, 10, 200)",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Compenso) VALUES (2, 10, 50)",
            "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Compenso) VALUES (3, 11, 10)"}, "0001")
    End Sub

    Private Shared Function Seleziona(ByVal sSql As String, Optional ByVal sPos As String = "0001") As DataTable
        Dim dt As New DataTable
        ManageDB.Query_Select(sSql, sPos, dt)
        Return dt
    End Function

    <Fact>
    Public Sub QueryHelpers_WorkOnTheRegistryAndAFailingBatchRollsBackAndIsLogged()
        Ambiente()
        Assert.True(ManageDB.Query_Execute("INSERT INTO AZIENDE (CodAzienda, RagioneSociale) VALUES ('0002', 'Beta')", ""))
        Dim dt As DataTable = Seleziona("SELECT * FROM AZIENDE ORDER BY CodAzienda", "")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal("C", dt.Rows(1)("tipoRAI"))

        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.Query_Execute_Trans({"DELETE * FROM AZIENDE", "", "INSERT INTO NONESISTE VALUES (1)"}, ""))
        Assert.Equal(2, Seleziona("SELECT * FROM AZIENDE", "").Rows.Count)
        Assert.True(ManageDB.Query_Execute_Trans({"UPDATE AZIENDE SET UltimoMese = '03'", Nothing, "DELETE * FROM AZIENDE WHERE CodAzienda = '0002'"}, ""))
        dt = Seleziona("SELECT * FROM AZIENDE", "")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("03", dt.Rows(0)("UltimoMese"))

        ' RegistraErrore logged the failing statement, dated by its #MM/dd/yyyy HH:mm:ss# literal.
        dt = Seleziona("SELECT * FROM ERRORI", "")
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("Query_Execute_Trans", dt.Rows(0)("Descr_Evento"))
        Assert.Contains("INSERT INTO NONESISTE", CStr(dt.Rows(0)("Desc_Errore")))
        Assert.InRange(CDate(dt.Rows(0)("Data")), Now.AddMinutes(-1), Now.AddMinutes(1))
        Assert.Equal(CInt(Main.rifIDPeriodo), dt.Rows(0)("IDPeriodo"))
    End Sub

    <Fact>
    Public Sub Connections_OpenTheCompanyArchiveAndAMissingOneFailsWithoutBeingCreated()
        Ambiente()
        Dim cn = ManageDB.OpenDBConnection("0001")
        Dim n As Integer
        Assert.True(ManageDB.Connection_Execute("UPDATE STORICO_DIP SET Attivo = 0 WHERE ID_Periodo = 10", cn, n))
        Assert.Equal(2, n)
        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.Connection_Execute_Trans({"UPDATE STORICO_DIP SET Attivo = -1", "UPDATE NONESISTE SET x = 1"}, cn))
        Assert.True(ManageDB.Connection_Execute_Trans({"DELETE * FROM STORICO_DIP WHERE ID_Periodo = 11"}, cn))
        Dim dt As New DataTable
        Assert.True(ManageDB.Connection_Select("SELECT * FROM STORICO_DIP WHERE Attivo = 0", cn, dt))
        Assert.Equal(ConnectionState.Open, cn.State)
        cn.Close()
        Assert.Equal(2, dt.Rows.Count)

        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.OpenDBConnection("0009"))
        Assert.False(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0009C.mdb")))
    End Sub

    <Fact>
    Public Sub Dialect_TextJoinsComparesAndSortsAsJet()
        Ambiente()
        Dim dt As DataTable = Seleziona("SELECT Trim(Cognome) + ' ' + trim(Nome) AS a, Trim(Cognome) & ' ' & Trim(Nome) AS b, " &
            "left(Cognome,1) AS l, right(Data_nascita,4) + mid(Data_nascita,4,2) AS r, CStr(id_Dipendente) AS s, ""d'x"" AS q " &
            "FROM DIPENDENTI WHERE Cognome >= 'B' ORDER BY Cognome")
        Assert.Equal({"bianchi ", "Rossi Mario", "Verdi Anna"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("b"))).ToArray())
        Assert.True(dt.Rows(0).IsNull("a"))
        Assert.Equal("b", dt.Rows(0)("l"))
        Assert.Equal("Rossi Mario", dt.Rows(1)("a"))
        Assert.Equal("197001", dt.Rows(1)("r"))
        Assert.Equal("1", dt.Rows(1)("s"))
        Assert.Equal("d'x", dt.Rows(1)("q"))
        ' The record navigation of the personal data form: a text key compared without regard to case.
        dt = Seleziona("SELECT * FROM DIPENDENTI WHERE (Trim([DIPENDENTI].[Cognome])+Trim([DIPENDENTI].[Nome])+CStr([DIPENDENTI].[id_Dipendente])) > 'ROSSIMARIO1' ORDER BY DIPENDENTI.Cognome, DIPENDENTI.Nome;")
        Assert.Equal("Verdi", dt.Rows(0)("Cognome"))
    End Sub

    <Fact>
    Public Sub Dialect_ValuesComeBackWithJetTypes()
        Ambiente()
        Assert.True(ManageDB.Query_Execute("UPDATE STORICO_DIP SET Attivo = True WHERE ID_Periodo = 10 AND 1=1And TotaleImponibile > 1", "0001"))
        Dim dt As DataTable = Seleziona("SELECT STORICO_DIP.*, CLng(TotaleImponibile * 2) AS c, IIf(Attivo = -1, 'S', 'N') AS f FROM STORICO_DIP WHERE Attivo = -1 ORDER BY TotaleImponibile")
        Assert.Equal(2, dt.Rows.Count)
        Assert.Equal(True, dt.Rows(0)("Attivo"))
        Assert.Equal(7.0, dt.Rows(0)("TotaleImponibile"))
        Assert.IsType(Of Integer)(dt.Rows(0)("id_Dipendente"))
        Assert.Equal(2469, CInt(dt.Rows(1)("c")))
        Assert.Equal("S", dt.Rows(1)("f"))
        ' Italian dd/MM/yyyy text read through CDate, in WHERE and ORDER BY.
        dt = Seleziona("SELECT Cognome FROM DIPENDENTI WHERE cDate(Data_nascita) <= cDate('01/03/1970') ORDER BY CDate(Data_nascita) DESC")
        Assert.Equal({"Rossi", "Verdi"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub Dialect_DeleteTopDistinctrowAndJoinNames()
        Ambiente()
        ' The columns both tables have are named TABLE.column, and Fill appends to the rows already there.
        Dim dt As DataTable = Seleziona("SELECT * FROM STORICO_DIP INNER JOIN DIPENDENTI ON STORICO_DIP.id_Dipendente = DIPENDENTI.id_Dipendente WHERE DIPENDENTI.id_Dipendente = 1")
        ManageDB.Query_Select("SELECT TOP 2 Cognome FROM DIPENDENTI ORDER BY Cognome DESC", "0001", dt)
        Assert.Equal(3, dt.Rows.Count)
        Assert.Equal(1, dt.Rows(0)("DIPENDENTI.id_dipendente"))
        Assert.Equal("Verdi", dt.Rows(1)("Cognome"))
        ' DISTINCTROW drops the repeats of a joined table none of whose columns are output, not those of one table.
        Assert.Equal(3, Seleziona("SELECT DISTINCTROW DIPENDENTI.Cognome FROM DIPENDENTI INNER JOIN WCOMP ON DIPENDENTI.id_Dipendente = WCOMP.id_Dipendente").Rows.Count)
        Assert.Equal(4, Seleziona("SELECT DISTINCTROW WCOMP.ID_Periodo FROM WCOMP").Rows.Count)
        Assert.Equal(3, Seleziona("SELECT (select top 1 Cognome from DIPENDENTI order by Cognome desc) AS u, WCOMP.* FROM WCOMP WHERE ID_Periodo = 10").Rows.Count)

        Assert.True(ManageDB.Query_Execute_Trans({"DELETE WCOMP.*, STORICO_DIP.ID_Periodo FROM WCOMP INNER JOIN STORICO_DIP ON (WCOMP.ID_Periodo = STORICO_DIP.ID_Periodo) AND (WCOMP.id_Dipendente = STORICO_DIP.id_Dipendente) WHERE (((STORICO_DIP.id_Dipendente)=1))",
                                                  "Delete * from DIPENDENTI WHERE Cognome = 'VERDI';"}, "0001"))
        Assert.Equal(2, Seleziona("SELECT * FROM WCOMP").Rows.Count)
        Assert.Equal(3, Seleziona("SELECT * FROM STORICO_DIP").Rows.Count)
        Assert.Equal(2, Seleziona("SELECT * FROM DIPENDENTI").Rows.Count)
    End Sub

    <Fact>
    Public Sub Dialect_UpgradeDDLRunsInOneTransaction()
        Ambiente()
        Assert.True(ManageDB.Query_Execute_Trans({"ALTER TABLE WMESIC ADD COLUMN m_Infortuni integer", "UPDATE WMESIC set m_Infortuni = 0",
            " CREATE TABLE EVENTI_T (Id_Periodo long NOT NULL,Id_Evento AUTOINCREMENT, Id_Dipendente long NOT NULL,Data_inizio_c text(10), Cod_evento text(3));",
            "ALTER TABLE EVENTI_T ADD COLUMN  TipoImpiego text(1) not null",
            "CREATE UNIQUE INDEX Prova ON WCOMP (id_Dipendente, id_Compenso) With PRIMARY",
            "INSERT INTO EVENTI_T (Id_Periodo, Id_Dipendente, Cod_evento) VALUES (10, 1, 'a01')", " DROP TABLE STORICO_DIP"}, "0001"))
        Dim dt As DataTable = Seleziona("SELECT * FROM EVENTI_T WHERE Cod_evento = 'A01'")
        Assert.Equal(1, dt.Rows(0)("Id_Evento"))
        Assert.Equal("", dt.Rows(0)("TipoImpiego"))
        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.Query_Execute_Trans({"DROP TABLE WCOMP", "DROP TABLE STORICO_DIP"}, "0001"))
        Assert.Equal(4, Seleziona("SELECT * FROM WCOMP").Rows.Count)
    End Sub

    <Fact>
    Public Sub RepairMDB_ReplacesTheArchiveWithItsCompactedCopy()
        Ambiente()
        Dim sArchivio As String = Generic.GetLocazioneDB() & "dbDASM0001C.mdb"
        Dim sCopia As String = Generic.GetLocazioneDB() & "Repair.mdb"
        Generic.RepairMDB(sArchivio, sCopia)
        Assert.False(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "Repair.mdb")))
        Assert.Equal(3, Seleziona("SELECT * FROM DIPENDENTI").Rows.Count)
        ' As with JRO, the destination must not exist.
        File.WriteAllText(Path.Combine(TestEnv.AppDir, "DB", "Repair.mdb"), "")
        Assert.ThrowsAny(Of Exception)(Sub() Generic.RepairMDB(sArchivio, sCopia))
        Assert.Equal(3, Seleziona("SELECT * FROM DIPENDENTI").Rows.Count)
    End Sub

End Class
