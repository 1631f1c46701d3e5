Imports System.IO

''' <summary>
''' A fresh data environment beside NORLEBEX.exe in the test output folder (Generic.GetApplicationPath):
''' IniDasm.xml, DB\ with an empty registry, Template\dbNORLEBEXBase.mdb, and companies made as the
''' program's "Nuova" makes them.
''' </summary>
Public Module TestEnv

    Public Const NomeRegistro As String = "dbRegistro.mdb"

    ' The template and the empty registry as the build made them, read once per test run, so that a
    ' test that changes the template leaves the next one a fresh copy.
    Private templateBase As Byte()
    Private registroVuoto As Byte()

    ''' <summary>Main.rifCodAzienda as the program starts with it, read before any test opens a company.</summary>
    Public ReadOnly CodAvvio As String = Main.rifCodAzienda

    ''' <summary>
    ''' The folder NORLEBEX.exe runs from (Generic.GetApplicationPath, as a native path). Under a test
    ''' runner that shadow-copies assemblies it is not the build output folder.
    ''' </summary>
    Public ReadOnly Property AppDir As String
        Get
            Return Generic.GetApplicationPath().TrimEnd("\"c)
        End Get
    End Property

    ''' <summary>
    ''' Closes the main window, lays IniDasm.xml (five nodes, LocazioneDB empty), DB\ holding only a fresh registry, a fresh
    ''' Template\dbNORLEBEXBase.mdb, and clears the rif* globals of Main (rifCodAzienda as at start).
    ''' </summary>
    Public Sub Reset()
        ' A main window left open by another test is closed, so that the next Show starts it afresh.
        Using box As New MessageBoxAnswers()
            NORLEBEX.My.MyProject.Forms.frmMDI.Close()
            NORLEBEX.My.MyProject.Forms.frmMDI.Dispose()
        End Using
        If templateBase Is Nothing Then
            ' The build output folder, where the build laid the template; the empty registry is the one
            ' the program's build makes (src\obj\Database) and lays as DB\dbRegistro.mdb when missing.
            Dim sBuild As String = Path.GetDirectoryName(New Uri(GetType(Generic).Assembly.CodeBase).LocalPath)
            templateBase = File.ReadAllBytes(Path.Combine(sBuild, "Template", "dbNORLEBEXBase.mdb"))
            registroVuoto = File.ReadAllBytes(Path.Combine(sBuild, "..", "..", "..", "..", "..", "src", "obj", "Database", NomeRegistro))
        End If
        Directory.CreateDirectory(Path.Combine(AppDir, "Template"))
        File.WriteAllBytes(Path.Combine(AppDir, "Template", "dbNORLEBEXBase.mdb"), templateBase)

        File.WriteAllText(Path.Combine(AppDir, "IniDasm.xml"),
            "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
            "<Dasm>" & vbLf &
            "  <LocazioneDB></LocazioneDB>" & vbLf &
            "  <NomeDbRegistro>" & NomeRegistro & "</NomeDbRegistro>" & vbLf &
            "  <PercorsoExport></PercorsoExport>" & vbLf &
            "  <PercorsoImport></PercorsoImport>" & vbLf &
            "  <PercorsoOldDasm></PercorsoOldDasm>" & vbLf &
            "</Dasm>" & vbLf)

        Dim sDB As String = Path.Combine(AppDir, "DB")
        If Directory.Exists(sDB) Then Directory.Delete(sDB, True)
        Directory.CreateDirectory(sDB)
        File.WriteAllBytes(Path.Combine(sDB, NomeRegistro), registroVuoto)

        Main.rifCodAzienda = CodAvvio
        Main.rifRagSocAzienda = ""
        Main.rifUltimoMese = ""
        Main.rifUltimoAnno = ""
        Main.rifIDPeriodo = 0
        Main.rifTipoRAI = ""
        Main.rifFileExport = ""
        Main.rifFileStampaPDF = ""
        Main.rifTitoloStampa = ""
        Main.rifDecontribuzioneSud = False
        Main.rifStampaL17820 = False
        Main.rifGiornalistaL17820 = ""
    End Sub

    ''' <summary>
    ''' Creates company <paramref name="code"/> as frmDatiAzienda's "Nuova" does (copy of the template to
    ''' DB\dbDASM&lt;code&gt;C.mdb, its AZIENDA data, the first STORICO_AZ period, the AZIENDE row with
    ''' tipoRAI "C") and opens it (rifCodAzienda, rifTipoRAI, rifRagSocAzienda, rifIDPeriodo,
    ''' rifUltimoMese, rifUltimoAnno). Returns the path of the company file.
    ''' </summary>
    Public Function NewCompany(code As String, anno As Integer, mese As Integer) As String
        Dim sFile As String = Path.Combine(AppDir, "DB", "dbDASM" & code & "C.mdb")
        Dim sRagSoc As String = "Azienda " & code
        File.Copy(Path.Combine(AppDir, "Template", "dbNORLEBEXBase.mdb"), sFile)
        Main.rifTipoRAI = "C"

        Dim sSQL(1) As String
        sSQL(0) = "UPDATE AZIENDA SET Cod_azienda='" & Generic.Apice(code) & "', Cod_Fiscale='12345678903', P_IVA='12345678903'"
        sSQL(0) &= ", Ragione_Sociale1='" & Generic.Apice(sRagSoc) & "', Ragione_Sociale2='', Indirizzo='Via Roma 1', Cap='00100'"
        sSQL(0) &= ", Localita='Roma', Provincia='RM', Indirizzo_PEC='', flNO_PIVA ='0'"
        sSQL(1) = "INSERT INTO STORICO_AZ (Anno_Rif, Mese_Rif, flGP, flGS, Cod_Contribuzione, Cod_Contratto) "
        sSQL(1) &= " VALUES (" & anno & "," & mese & ", 0, -1, 99, 1)"
        ManageDB.Query_Execute_Trans(sSQL, code)

        ManageDB.Query_Execute("INSERT INTO AZIENDE (CodAzienda, RagioneSociale, UltimoMese, UltimoAnno, tipoRAI) VALUES ('" &
                               Generic.Apice(code) & "','" & Generic.Apice(sRagSoc) & "','" & mese.ToString("00") & "','" & anno & "','C')", "", True)

        Dim dt As New System.Data.DataTable
        ManageDB.Query_Select("SELECT max(ID_Periodo) as idPeriodo FROM STORICO_AZ", code, dt)
        Main.rifCodAzienda = code
        Main.rifRagSocAzienda = sRagSoc
        Main.rifIDPeriodo = CLng(dt.Rows(0)("idPeriodo"))
        Main.rifUltimoMese = mese.ToString("00")
        Main.rifUltimoAnno = anno.ToString()
        Return sFile
    End Function

    ''' <summary>
    ''' A collaborator of the open period, as the card saves one: DIPENDENTI, STORICO_DIP and, when
    ''' active, WCOMP Riga 1 paid in the period. Returns his id_Dipendente.
    ''' </summary>
    Public Function Giornalista(ByVal sCognome As String, Optional ByVal sNome As String = "MARIO", Optional ByVal bAttivo As Boolean = True) As Long
        ManageDB.Query_Execute_Trans({
            "INSERT INTO DIPENDENTI (Cod_fiscale, Cognome, Nome, Data_nascita, Sesso) VALUES ('CF" & sCognome & "', '" & sCognome & "', '" & sNome & "', '01/01/1980', 'M')",
            "INSERT INTO STORICO_DIP (id_dipendente, ID_Periodo, Attivo, Nuovo, Modificato, flCoCoCo) SELECT id_dipendente, " & Main.rifIDPeriodo & ", " & If(bAttivo, -1, 0) & ", -1, -1, -1 FROM DIPENDENTI WHERE Cognome = '" & sCognome & "'",
            If(bAttivo, "INSERT INTO WCOMP (id_Dipendente, ID_Periodo, Riga, Anno_Comp, Mese_Comp, Cod_qualifica, flAssicurato, m_Infortuni) SELECT id_dipendente, " & Main.rifIDPeriodo & ", 1, " & Main.rifUltimoAnno & ", " & Main.rifUltimoMese & ", 1, 0, 0 FROM DIPENDENTI WHERE Cognome = '" & sCognome & "'", "")}, Main.rifCodAzienda)
        Dim dt As New System.Data.DataTable
        ManageDB.Query_Select("SELECT id_Dipendente FROM DIPENDENTI WHERE Cognome = '" & sCognome & "'", Main.rifCodAzienda, dt)
        Return dt.Rows(0)(0)
    End Function

End Module
