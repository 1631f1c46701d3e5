Imports System.Data
Imports System.IO

Public Class DataAccessTests

    ''' <summary>
    ''' A fresh environment with company 0001 (its file renamed DBDASM0001C.MDB, to be found without
    ''' regard to case) holding the period rows of three collaborators.
    ''' </summary>
    Private Shared Sub Ambiente()
        TestEnv.Reset()
        Dim sFile As String = TestEnv.NewCompany("0001", 2024, 3)
        ' The archive is renamed to the upper-case DBDASM0001C.MDB, unlike the dbDASM…mdb form
        ' checked at the end, so the queries on 0001 below succeed only if the file is found
        ' without regard to case.
        File.Move(sFile, Path.Combine(Path.GetDirectoryName(sFile), "DBDASM0001C.MDB"))
        ' Two rows belong to period 10, one active and one not, and one active row belongs to
        ' period 11; the connection test counts these.
        ManageDB.Query_Execute_Trans({"INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (1, 10, -1, 1234.56)",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (2, 10, 0, 0.1)",
            "INSERT INTO STORICO_DIP (id_Dipendente, ID_Periodo, Attivo, TotaleImponibile) VALUES (3, 11, -1, 7)"}, "0001")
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
        ' The second row, 0002, was inserted without tipoRAI, so its "C" comes from the column's
        ' default.
        Assert.Equal("C", dt.Rows(1)("tipoRAI"))

        ' The batch includes an empty statement and a failing one; it throws and undoes the DELETE
        ' before them, so both companies remain.
        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.Query_Execute_Trans({"DELETE * FROM AZIENDE", "", "INSERT INTO NONESISTE VALUES (1)"}, ""))
        Assert.Equal(2, Seleziona("SELECT * FROM AZIENDE", "").Rows.Count)
        ' The Nothing entry is passed over and the batch commits, leaving only 0001 with
        ' UltimoMese "03".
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
        ' n receives the number of rows changed: the two rows of period 10.
        Assert.True(ManageDB.Connection_Execute("UPDATE STORICO_DIP SET Attivo = 0 WHERE ID_Periodo = 10", cn, n))
        Assert.Equal(2, n)
        ' The second statement fails, and the first one's update to every row is undone.
        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.Connection_Execute_Trans({"UPDATE STORICO_DIP SET Attivo = -1", "UPDATE NONESISTE SET x = 1"}, cn))
        Assert.True(ManageDB.Connection_Execute_Trans({"DELETE * FROM STORICO_DIP WHERE ID_Periodo = 11"}, cn))
        Dim dt As New DataTable
        Assert.True(ManageDB.Connection_Select("SELECT * FROM STORICO_DIP WHERE Attivo = 0", cn, dt))
        ' The connection helpers leave the connection open, and the caller closes it.
        Assert.Equal(ConnectionState.Open, cn.State)
        cn.Close()
        ' Both period-10 rows are still inactive after the rollback, and the period-11 row has
        ' been deleted.
        Assert.Equal(2, dt.Rows.Count)

        Assert.ThrowsAny(Of Exception)(Sub() ManageDB.OpenDBConnection("0009"))
        ' The failed open leaves no new archive file behind.
        Assert.False(File.Exists(Path.Combine(TestEnv.AppDir, "DB", "dbDASM0009C.mdb")))
    End Sub

End Class
