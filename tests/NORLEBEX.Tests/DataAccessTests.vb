Imports System.Data
Imports System.IO
Imports Mono.Data.Sqlite

Public Class DataAccessTests

    Private Shared ReadOnly DbDir As String = Path.Combine(Path.GetTempPath(), "norlebex-data-tests")

    ''' <summary>
    ''' A fresh registry (Registro.mdb) and company archive 0001 (stored as DBDASM0001C.MDB, to be
    ''' found without regard to case) as SQLite files, and IniDasm.xml beside NORLEBEX.exe.
    ''' </summary>
    Private Shared Sub Ambiente()
        If Directory.Exists(DbDir) Then Directory.Delete(DbDir, True)
        Directory.CreateDirectory(DbDir)
        File.WriteAllText(Generic.GetApplicationPath().Replace("\", "/") & "IniDasm.xml",
            "<Dasm><LocazioneDB>" & DbDir & "/</LocazioneDB><NomeDbRegistro>Registro.mdb</NomeDbRegistro><PercorsoExport /><PercorsoImport /><PercorsoOldDasm /></Dasm>")
        Crea("Registro.mdb", "CREATE TABLE AZIENDE (CodAzienda TEXT(4), RagioneSociale TEXT(50), UltimoMese TEXT(2), UltimoAnno TEXT(4), tipoRAI TEXT(1) DEFAULT 'C');" &
            "CREATE TABLE VERSIONE (Major LONG, Minor LONG, Revision LONG); INSERT INTO VERSIONE VALUES (6, 0, 1);" &
            "CREATE TABLE ERRORI (Data DATETIME, Cod_azienda TEXT(10), versioneDASM TEXT(8), Modulo TEXT(50), Descr_Evento TEXT(50), Cod_Errore LONG, Desc_Errore MEMO, IDPeriodo LONG);" &
            "INSERT INTO AZIENDE (CodAzienda, RagioneSociale) VALUES ('0001', 'Alfa')")
        Crea("DBDASM0001C.MDB", "CREATE TABLE DIPENDENTI (id_Dipendente INTEGER PRIMARY KEY AUTOINCREMENT, Cognome TEXT(25), Nome TEXT(15), Data_nascita TEXT(10));" &
            "CREATE TABLE STORICO_DIP (id_Dipendente LONG, ID_Periodo LONG, Attivo YESNO, TotaleImponibile DOUBLE);" &
            "INSERT INTO DIPENDENTI (Cognome, Nome, Data_nascita) VALUES ('Rossi', 'Mario', '31/01/1970'), ('bianchi', NULL, '15/06/1985'), ('Verdi', 'Anna', '02/03/1960');" &
            "INSERT INTO STORICO_DIP VALUES (1, 10, -1, 1234.56), (2, 10, 0, 0.1), (3, 11, -1, 7)")
        Main.rifCodAzienda = "0001"
        Main.rifTipoRAI = "C"
        Main.rifIDPeriodo = 10
    End Sub

    Private Shared Sub Crea(ByVal sNome As String, ByVal sDDL As String)
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(DbDir, sNome))
            cn.Open()
            Using cmd As New SqliteCommand(sDDL, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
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
        Assert.Equal(10, dt.Rows(0)("IDPeriodo"))
    End Sub

End Class
