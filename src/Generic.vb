Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Reflection
Imports Microsoft.Win32
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksum
Imports System.Xml
Public Class Generic
    ''' <summary>
    ''' Reads Dasm/LocazioneDB. When the node is empty it writes the application folder plus "DB\"
    ''' into the file and saves it, so later calls return the stored value. A missing file or node
    ''' is rethrown to the caller.
    ''' </summary>
    Public Shared Function GetLocazioneDB() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            Dim oNode As XmlNode = XDoc.SelectSingleNode("Dasm/LocazioneDB")
            If oNode.InnerText = "" Then
                XDoc.SelectSingleNode("Dasm/LocazioneDB").InnerText = GetApplicationPath() & "DB\"
                XDoc.Save(GetApplicationPath() & "IniDasm.xml")
            End If
            GetLocazioneDB = XDoc.SelectSingleNode("Dasm/LocazioneDB").InnerText
        Catch ex As Exception
            Throw ex
        Finally
            XDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the XML only to confirm it parses, and the result never comes from the file. It is the
    ''' application folder plus "Stampe" with no trailing separator, or an empty string when loading
    ''' fails.
    ''' </summary>
    Public Shared Function GetPercorsoStampePDF() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            GetPercorsoStampePDF = GetApplicationPath() & "Stampe"
        Catch ex As Exception
            GetPercorsoStampePDF = ""
        Finally
            XDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares sName against the Name of every open form, ignoring case, and returns on the first
    ''' match.
    ''' </summary>
    Public Shared Function CheckOpenForm(ByVal sName As String) As Boolean
        Dim i As Integer
        Try
            For i = 0 To Application.OpenForms.Count - 1
                If LCase(Application.OpenForms(i).Name) = LCase(sName) Then
                    Return True
                End If
            Next i
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' True when the file is missing or unreadable, or when any of the five nodes read by the
    ''' getters below is absent. An empty node still counts as present. GetLocazioneDB and
    ''' GetNomeDBregistro read these nodes with no null check.
    ''' </summary>
    Public Shared Function IsInvalidFileIni() As Boolean
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            Dim oNode As XmlNode
            oNode = XDoc.SelectSingleNode("Dasm/LocazioneDB")
            If oNode Is Nothing Then
                Return True
            End If
            oNode = XDoc.SelectSingleNode("Dasm/NomeDbRegistro")
            If oNode Is Nothing Then
                Return True
            End If
            oNode = XDoc.SelectSingleNode("Dasm/PercorsoExport")
            If oNode Is Nothing Then
                Return True
            End If
            oNode = XDoc.SelectSingleNode("Dasm/PercorsoImport")
            If oNode Is Nothing Then
                Return True
            End If
            oNode = XDoc.SelectSingleNode("Dasm/PercorsoOldDasm")
            If oNode Is Nothing Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Return True
        Finally
            XDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Compares every character of sFileName against each invalid file-name character. Any match,
    ''' or a Nothing name making Length throw, gives True. An empty name returns False.
    ''' </summary>
    Public Shared Function IsInvalidExportFileName(ByVal sFileName As String) As Boolean
        Dim I As Integer, t As Integer
        Try
            For I = 0 To Path.GetInvalidFileNameChars.Length - 1
                'Lettera digitata = carattere invalido
                For t = 0 To sFileName.Length - 1
                    If Path.GetInvalidFileNameChars(I) = sFileName.Substring(t, 1) Then
                        Return True
                    End If
                Next
            Next I
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Returns the configured import folder only if it exists on disk, otherwise an empty string. A
    ''' missing node also ends as an empty string through the catch.
    ''' </summary>
    Public Shared Function GetPercorsoImport() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            If Directory.Exists(XDoc.SelectSingleNode("Dasm/PercorsoImport").InnerText) Then
                GetPercorsoImport = XDoc.SelectSingleNode("Dasm/PercorsoImport").InnerText
            Else
                GetPercorsoImport = ""
            End If
        Catch ex As Exception
            GetPercorsoImport = ""
        Finally
            XDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A configured folder that does not exist falls back to the application folder plus "Export",
    ''' which is not checked or created here. Only a load or node failure returns an empty string.
    ''' </summary>
    Public Shared Function GetPercorsoExport() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            If Directory.Exists(XDoc.SelectSingleNode("Dasm/PercorsoExport").InnerText) Then
                GetPercorsoExport = XDoc.SelectSingleNode("Dasm/PercorsoExport").InnerText
            Else
                GetPercorsoExport = GetApplicationPath() & "Export"
            End If
        Catch ex As Exception
            GetPercorsoExport = ""
        Finally
            XDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same rule as GetPercorsoImport: the folder if it exists, otherwise an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetPercorsoOldDasm() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            If Directory.Exists(XDoc.SelectSingleNode("Dasm/PercorsoOldDasm").InnerText) Then
                GetPercorsoOldDasm = XDoc.SelectSingleNode("Dasm/PercorsoOldDasm").InnerText
            Else
                GetPercorsoOldDasm = ""
            End If

        Catch ex As Exception
            GetPercorsoOldDasm = ""
        Finally
            XDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Concatenates str Times times; zero or negative Times gives an empty string, so ("0", 3)
    ''' gives "000".
    ''' </summary>
    Public Shared Function strReplica(ByVal str As String, ByVal Times As Integer) As String
        Dim k As Integer
        strReplica = String.Empty
        For k = 1 To Times
            strReplica += str
        Next
    End Function
    ''' <summary>
    ''' Tells whether a period comes before the reference period rifUltimoAnno/rifUltimoMese. Months
    ''' above 12, which okPeriodo admits as 13 and 14, are compared by year only: an earlier year
    ''' gives True, the same or a later year False.
    ''' </summary>
    Public Shared Function isArretrato(ByVal pMese As String, ByVal pAnno As String) As Boolean
        Try
            If CInt(pMese) > 12 Then
                If CInt(pAnno) < rifUltimoAnno Then Return True
                Return False
            End If
            ' Both sides are first-of-month dates, so only year and month matter. Month 3 against
            ' reference month 5 of the same year gives True; month 5 gives False.
            If DateSerial(pAnno, pMese, 1) < DateSerial(rifUltimoAnno, rifUltimoMese, 1) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            isArretrato = False
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Rounds half up with Int, which floors: 2.5 gives 3, 2.49 gives 2 and -2.5 gives -2. A value
    ''' that cannot be added to 0.5 returns 0.
    ''' </summary>
    Public Shared Function Arr1(ByVal pImporto) As Long
        Try
            Arr1 = Int(pImporto + 0.5)
        Catch ex As Exception
            Arr1 = 0
        End Try
    End Function
    ''' <summary>
    ''' Looks up Cod_Qualifica_base in the current company's database (rifCodAzienda). An unknown
    ''' code leaves the table empty, so Rows(0) throws and 0 is returned; a code CLng cannot convert
    ''' also returns 0.
    ''' </summary>
    Public Shared Function getQualificaBase(ByVal pCodQualifica) As Integer
        Try
            Dim dtQualifica As New DataTable
            Dim SQL As String
            SQL = "Select Cod_Qualifica_base from TAB_Qualifica where Cod_qualifica = " & CLng(pCodQualifica)
            Query_Select(SQL, rifCodAzienda, dtQualifica)
            Return dtQualifica.Rows(0)("Cod_Qualifica_base")
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup pattern as getQualificaBase for Cod_sgravio, returning 0 for no row or
    ''' a bad code.
    ''' </summary>
    Public Shared Function getCodSgravio(ByVal pCodQualifica) As Integer
        Try
            Dim dtQualifica As New DataTable
            Dim SQL As String
            SQL = "Select Cod_sgravio from TAB_Qualifica where Cod_qualifica = " & CLng(pCodQualifica)
            Query_Select(SQL, rifCodAzienda, dtQualifica)
            Return dtQualifica.Rows(0)("Cod_sgravio")
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' True when Perc_Part_Time is non-zero. Unlike the two lookups above, a missing row or bad
    ''' code is rethrown, so callers see the error rather than False.
    ''' </summary>
    Public Shared Function getQualificaPT(ByVal pCodQualifica) As Boolean
        Try
            Dim dtTemp As New DataTable
            Dim SQL As String
            SQL = "Select Perc_Part_Time from TAB_QUALIFICA "
            SQL += "where cod_qualifica = " & CLng(pCodQualifica)
            Query_Select(SQL, rifCodAzienda, dtTemp)
            If dtTemp.Rows(0)("Perc_Part_Time") = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            getQualificaPT = False
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' True only when a TAB_Qualifica row matches both codes; zero rows gives False. Query and
    ''' conversion errors are rethrown.
    ''' </summary>
    Public Shared Function okQualifica(ByVal pCodQualifica, ByVal pCodContratto) As Boolean
        Try
            Dim dtQualifica As New DataTable
            Dim SQL As String
            SQL = "Select Cod_Qualifica from TAB_Qualifica where Cod_qualifica = " & CLng(pCodQualifica)
            SQL = SQL & " and Cod_contratto = " & CLng(pCodContratto)
            Query_Select(SQL, rifCodAzienda, dtQualifica)
            If dtQualifica.Rows.Count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            okQualifica = False
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates a period and shows a warning for each rejection. Months 13 and 14 are accepted,
    ''' and DateSerial rolls them into January and February of the next year.
    ''' </summary>
    Public Shared Function okPeriodo(ByVal pMese As String, ByVal pAnno As String) As Boolean
        Try
            If CInt(pMese) < 1 Or CInt(pMese) > 14 Then
                MessageBox.Show("Mese non valido !", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                Dim myDate As Date = DateSerial(pAnno, pMese, 1)
                If Not IsDate(myDate) Then
                    MessageBox.Show("Mese/Anno: data non valida !", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                ' DateDiff counts month boundaries from the period to the reference month. With
                ' reference month 5, month 5 of five years earlier gives 60 and passes, while
                ' month 4 gives 61 and is refused.
                If DateDiff("m", myDate, DateSerial(rifUltimoAnno, rifUltimoMese, 1)) > 60 Then
                    MessageBox.Show("Periodo oltre 5 anni: non ammesso !", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                ' A negative difference means the period lies after the reference month. A
                ' non-numeric month or year makes CInt throw, and the catch turns that into False
                ' with no message.
                If DateDiff("m", myDate, DateSerial(rifUltimoAnno, rifUltimoMese, 1)) < 0 Then
                    MessageBox.Show("Periodo successivo alla denuncia !", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If
                Return True

            End If
        Catch ex As Exception
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Returns Dasm/NomeDbRegistro; a missing file or node is rethrown.
    ''' </summary>
    Public Shared Function GetNomeDBregistro() As String
        Dim XDoc As New XmlDocument
        Try
            XDoc.Load(GetApplicationPath() & "IniDasm.xml")
            GetNomeDBregistro = XDoc.SelectSingleNode("Dasm/NomeDbRegistro").InnerText
        Catch ex As Exception
            Throw ex
        Finally
            XDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives the folder of the executing assembly with a trailing backslash. Every XML, template,
    ''' backup and export path in this class is built on it.
    ''' </summary>
    Public Shared Function GetApplicationPath() As String
        Try
            GetApplicationPath = Assembly.GetExecutingAssembly.Location
            GetApplicationPath = GetApplicationPath.Substring(0, GetApplicationPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) & "\"
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs only when IniDasm.xml exists. It reads the VERSIONE row through Query_Select with an
    ''' empty company code and stores the assembly version text in the shared AppVersion. If that
    ''' text differs from the stored Major.Minor.Revision, it overwrites the row with the assembly's
    ''' numbers. True comes only from a missing ini file or an exception, such as an empty VERSIONE
    ''' table.
    ''' </summary>
    Public Shared Function IsInvalidDbRegistro() As Boolean
        IsInvalidDbRegistro = False
        Try
            If System.IO.File.Exists(GetApplicationPath() & "IniDasm.xml") Then
                Dim dt As DataTable
                Dim sSQL As String
                dt = New DataTable
                sSQL = "SELECT * FROM VERSIONE"
                Query_Select(sSQL, "", dt)
                AppVersion = zPad(Assembly.GetExecutingAssembly.GetName.Version.Major, 2) & "." & zPad(Assembly.GetExecutingAssembly.GetName.Version.Minor, 2) & "." & zPad(Assembly.GetExecutingAssembly.GetName.Version.Revision, 2)
                Dim sVersioneDB As String
                sVersioneDB = zPad(dt.Rows(0)("Major"), 2) & "." & zPad(dt.Rows(0)("Minor"), 2) & "." & zPad(dt.Rows(0)("Revision"), 2)
                ' The comparison is on the joined text, so a difference in either direction
                ' triggers the update.
                If (AppVersion <> sVersioneDB) Then
                    sSQL = "Update Versione set "
                    sSQL = sSQL & " Major = " & Assembly.GetExecutingAssembly.GetName.Version.Major
                    sSQL = sSQL & ", Minor = " & Assembly.GetExecutingAssembly.GetName.Version.Minor
                    sSQL = sSQL & ", Revision = " & Assembly.GetExecutingAssembly.GetName.Version.Revision
                    Query_Execute(sSQL, "", False)

                End If

            Else
                Return True
            End If
        Catch ex As Exception
            IsInvalidDbRegistro = True
        End Try
    End Function

    ''' <summary>
    ''' Checks that the Template folder and its base .mdb file exist, warning the user about the
    ''' first one that is missing.
    ''' </summary>
    Public Shared Function IsInvalidTemplate() As Boolean
        IsInvalidTemplate = False
        Try
            If Not Directory.Exists(GetApplicationPath() & "\Template") Then
                MessageBox.Show("Cartella '\Template' non trovata", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return True
            End If
            If Not System.IO.File.Exists(GetApplicationPath() & "\Template\dbNORLEBEXBase.mdb") Then
                MessageBox.Show("File 'dbNORLEBEXBase.mdb' non trovato", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return True
            End If

        Catch ex As Exception
            IsInvalidTemplate = True
        End Try
    End Function
    'Function Ritorna se il Database è invalid
    Public Shared Function IsInvalidDbAzienda(ByVal sPosGarleria As String) As Boolean
        ' Three checks run in order, each returning True after a warning. The ini file must exist,
        ' the newest STORICO_AZ row (highest ID_Periodo) must have Cod_contribuzione 99, and the
        ' executable must not be older than the archive. An older archive is updated in place and
        ' then accepted.
        IsInvalidDbAzienda = False
        Try
            If System.IO.File.Exists(GetApplicationPath() & "IniDasm.xml") Then
                Dim dt As DataTable
                Dim sSQL As String

                'Controllo che l'azienda sia iscritta alla  gestione separata
                dt = New DataTable
                Dim valoreCod_Contribuzione As Integer
                Dim VersioneEXE As Integer
                Dim VersioneDB As Integer

                sSQL = "SELECT Cod_contribuzione FROM STORICO_AZ order by ID_Periodo desc"
                Query_Select(sSQL, sPosGarleria, dt)
                ' Converting the text to Integer means a non-numeric value throws, and so does an
                ' empty table; the outer catch then returns True.
                valoreCod_Contribuzione = dt.Rows(0)("Cod_contribuzione").ToString
                If valoreCod_Contribuzione <> 99 Then
                    MessageBox.Show("L'Azienda non è iscritta alla Gestione Separata." & vbLf & "Impossibile proseguire l'elaborazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return True
                End If

                dt = New DataTable
                sSQL = "SELECT Versione FROM AZIENDA"
                Query_Select(sSQL, sPosGarleria, dt)
                ' Dots are removed before the Integer conversion, so a version text of 01.02.03 is
                ' compared as 10203.
                VersioneEXE = GetAppVersion().Replace(".", "")
                VersioneDB = dt.Rows(0)("Versione").ToString.Replace(".", "")

                If VersioneEXE < VersioneDB Then
                    MessageBox.Show("Incongruenza tra le versioni." & vbLf & "Impossibile proseguire l'elaborazione", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return True
                End If
                If VersioneEXE <> VersioneDB Then
                    MessageBox.Show("La versione dell'archivio non è aggiornata." & vbLf & "Sarà effettuato l'aggiornamento automatico", "NORLEBEX", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' UpdateDB receives the archive's numeric version. A failure is logged through
                    ' RegistraErrore and reported as invalid, and the Finally clears the wait
                    ' message and cursor on both paths.
                    Try
                        Attesa("Aggiornamento Archivio")
                        frmMDI.Cursor = Cursors.WaitCursor
                        Dim aC As New AggiornamentiArchvio
                        aC.UpdateDB(VersioneDB)
                    Catch ex As Exception
                        RegistraErrore(rifCodAzienda, "Generic", "IsInvalidDbAzienda", Err.Number, Err.Description)
                        Return True
                    Finally
                        Attesa("")
                        frmMDI.Cursor = Cursors.Default
                    End Try
                    IsInvalidDbAzienda = False
                Else
                    IsInvalidDbAzienda = False
                End If

            Else
                IsInvalidDbAzienda = True
            End If

        Catch ex As Exception
            IsInvalidDbAzienda = True
            frmMDI.Cursor = Cursors.Default
        End Try
        ' Clears the wait message on the paths that reach the end; the Return True paths leave
        ' before this line.
        Attesa("")
    End Function
    ''' <summary>
    ''' Builds the same Major.Minor.Revision text that IsInvalidDbRegistro stores in AppVersion and
    ''' RegistraErrore writes. IsInvalidDbAzienda strips its dots to compare it as a number.
    ''' </summary>
    Public Shared Function GetAppVersion() As String
        Dim major As String = zPad(Assembly.GetExecutingAssembly.GetName.Version.Major, 2)
        Dim minor As String = zPad(Assembly.GetExecutingAssembly.GetName.Version.Minor, 2)
        Dim revision As String = zPad(Assembly.GetExecutingAssembly.GetName.Version.Revision, 2)
        GetAppVersion = major & "." & minor & "." & revision
    End Function

    ''' <summary>
    ''' Filters keys by the first character code. Digits 48-57 and backspace 8 pass, and comma 44
    ''' passes only when bVirgola is True. An empty string makes Asc throw and returns False.
    ''' </summary>
    Public Shared Function OnlyNum(ByVal sChar As String, Optional ByVal bVirgola As Boolean = False) As Boolean
        Try
            If bVirgola = True And Asc(sChar) = 44 Then Return True
            If (Asc(sChar) < 48 And Asc(sChar) <> 8) Or Asc(sChar) > 57 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    
    ''' <summary>
    ''' True only when rifCodAzienda equals one of seven fixed codes. The comparison is exact text,
    ''' so leading zeros matter.
    ''' </summary>
    Public Shared Function IsAziendaRai() As Boolean
        If rifCodAzienda <> "0152" And _
            rifCodAzienda <> "1499" And _
            rifCodAzienda <> "3266" And _
            rifCodAzienda <> "2992" And _
            rifCodAzienda <> "3048" And _
            rifCodAzienda <> "3656" And _
            rifCodAzienda <> "5607" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Works like OnlyNum with the comma always allowed: digits, backspace and comma pass, and
    ''' everything else fails.
    ''' </summary>
    Public Shared Function OnlyDouble(ByVal sChar As String) As Boolean
        Try
            If ((Asc(sChar) < 48 Or Asc(sChar) > 57) And (Asc(sChar) <> 8) And (Asc(sChar) <> 44)) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inverts the digit test: any character except 0-9 passes, including backspace and
    ''' punctuation. An empty string returns False.
    ''' </summary>
    Public Shared Function OnlyString(ByVal sChar As String) As Boolean
        Try
            If Asc(sChar) >= 48 And Asc(sChar) <= 57 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal: O'Neil becomes
    ''' O''Neil. RegistraErrore uses it for every text field.
    ''' </summary>
    Public Shared Function Apice(ByVal sValore As String) As String
        Try
            Apice = sValore.Replace("'", "''")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Turns comma-decimal text into dot-decimal for SQL, so "1.234,56" becomes "1234.56". Input
    ''' must use the comma form, because every dot is removed first; "1.5" becomes "15".
    ''' </summary>
    Public Shared Function Virgola(ByVal sValore As String) As String
        Try
            Virgola = sValore.Replace(".", "").Replace(",", ".")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates an 11-digit number whose last digit is a check digit. Digits at even indexes are
    ''' added as they are; digits at odd indexes are doubled and their two digits added, so 7 gives
    ''' 14 and then 5. The check digit is (10 - sum mod 10) mod 10, so a sum of 40 needs 0 and a sum
    ''' of 43 needs 7. Short strings or non-digits throw and return False, and characters after the
    ''' eleventh are ignored.
    ''' </summary>
    Public Shared Function ControllaPIVA(ByVal sPIVA As String) As Boolean
        Try
            Dim i As Integer
            Dim somma As Integer
            Dim sommaTemp As Long
            Dim check As Integer
            Dim digits(10) As Integer

            somma = 0
            i = 0
            While i < 10
                digits(i) = CInt(sPIVA.Substring(i, 1))
                i = i + 1
            End While
            check = CInt(sPIVA.Substring(i, 1))
            i = 0
            While i < 10
                somma = somma + digits(i)
                i = i + 1
                sommaTemp = CLng(digits(i)) * 2
                If sommaTemp > 0 Then
                    ' For a doubled value of 10 to 18 this gives tens plus units, so 14 becomes 5.
                    ' Below 10 the value is unchanged, so 8 stays 8.
                    sommaTemp = CLng((sommaTemp - (sommaTemp Mod 10)) / 10 + (sommaTemp Mod 10))
                Else
                    sommaTemp = 0
                End If
                somma = somma + sommaTemp
                i = i + 1
            End While

            sommaTemp = somma
            sommaTemp = sommaTemp Mod 10
            sommaTemp = 10 - sommaTemp
            sommaTemp = sommaTemp Mod 10

            If sommaTemp <> check Then Return False Else Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

    ''' <summary>
    ''' Valid only when CodiceFiscale.TestCheckCF returns exactly "OK"; any other result or an
    ''' exception gives False.
    ''' </summary>
    Public Shared Function ControllaCF(ByVal CF As String) As Boolean
        Dim objCF As New CodiceFiscale
        Try
            If (objCF.TestCheckCF(CF)) = "OK" Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CodiceFiscale and turns any exception into an empty string.
    ''' </summary>
    Public Shared Function SoloAnagraficaCF(ByVal Cognome As String, ByVal nome As String, ByVal dataNascita As Date, ByVal Sesso As String) As String
        Dim cod As New CodiceFiscale
        Try
            Return cod.SoloAnagraficaCF(Cognome, nome, dataNascita, Sesso)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Logs a row to ERRORI with the current time, the assembly version and rifIDPeriodo. INSERT
    ''' ... SELECT takes these as constants FROM VERSIONE, so one row is written per VERSIONE row,
    ''' and nothing is written when VERSIONE is empty. Failures are rethrown.
    ''' </summary>
    Public Shared Sub RegistraErrore(ByVal sCodAzienda As String, ByVal sModulo As String, ByVal sEvento As String, ByVal lCodErrore As Long, ByVal sDescErrore As String)
        Dim sSQl As String
        Try
            sSQl = "INSERT INTO ERRORI (Data, Cod_azienda, versioneDASM, Modulo, Descr_Evento, Cod_Errore, Desc_Errore, IDPeriodo) "
            sSQl += " SELECT "
            ' Writes a Jet date literal between # signs, month first.
            sSQl += "#" + Format(Now, "MM/dd/yyyy HH:mm:ss") + "#"
            sSQl += ",'" & Apice(sCodAzienda) & "'"
            sSQl += ",'" & zPad(Assembly.GetExecutingAssembly.GetName.Version.Major, 2) _
                          & "." & zPad(Assembly.GetExecutingAssembly.GetName.Version.Minor, 2) _
                          & "." & zPad(Assembly.GetExecutingAssembly.GetName.Version.Revision, 2) _
                          & "' as Versione "
            sSQl += ",'" & Apice(sModulo) & "'"
            sSQl += ",'" & Apice(sEvento) & "'"
            sSQl += "," & lCodErrore
            sSQl += ",'" & Apice(sDescErrore) & "'"
            sSQl += "," & rifIDPeriodo


            sSQl += " FROM VERSIONE "
            Query_Execute(sSQl, "", False)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Filters a typed character: codes above 126 give an empty string, and the rest are
    ''' uppercased. An empty input also gives an empty string.
    ''' </summary>
    Public Shared Function IsValidInputChar(ByVal sChar As String) As String
        Try
            If Asc(sChar) > 126 Then
                Return ""
            Else
                Return UCase(sChar)
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works like IsValidInputChar, but also drops carriage return 13.
    ''' </summary>
    Public Shared Function IsValidInputCharL17820(ByVal sChar As String) As String
        Try
            If Asc(sChar) = 13 Then       'Caso fine riguardo
                Return ""
            End If
            If Asc(sChar) > 126 Then
                Return ""
            Else
                Return UCase(sChar)
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Works like IsValidInputChar without uppercasing.
    ''' </summary>
    Public Shared Function IsValidInputCharNoUpper(ByVal sChar As String) As String
        Try
            If Asc(sChar) > 126 Then
                Return ""
            Else
                Return sChar
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Works like IsValidInputCharL17820 without uppercasing.
    ''' </summary>
    Public Shared Function IsValidInputCharNoUpperL17820(ByVal sChar As String) As String
        Try
            If Asc(sChar) = 13 Then       'Caso fine riguardo
                Return ""
            End If
            If Asc(sChar) > 126 Then
                Return ""
            Else
                Return sChar
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    'Serve per decodificare il numero dell'azienda
    Public Shared Function DecodificaCodiceAzienda(ByVal pCodice As String) As Integer
        ' A numeric code is returned as it is, converted to Integer. Otherwise the first letter
        ' becomes a two-digit prefix from 10 to 28, skipping I, O and Q, followed by the last
        ' three characters, so "B123" gives 11123. Lowercase or unmapped letters fall through the
        ' Select and return 0.
        If IsNumeric(pCodice) Then Return pCodice
        Dim vCaratteri As String = Left(pCodice, 1)
        Select Case vCaratteri
            Case "A" : Return "10" & Right(pCodice, 3)
            Case "B" : Return "11" & Right(pCodice, 3)
            Case "C" : Return "12" & Right(pCodice, 3)
            Case "D" : Return "13" & Right(pCodice, 3)
            Case "E" : Return "14" & Right(pCodice, 3)
            Case "F" : Return "15" & Right(pCodice, 3)
            Case "G" : Return "16" & Right(pCodice, 3)
            Case "H" : Return "17" & Right(pCodice, 3)
            Case "J" : Return "18" & Right(pCodice, 3)
            Case "K" : Return "19" & Right(pCodice, 3)
            Case "L" : Return "20" & Right(pCodice, 3)
            Case "M" : Return "21" & Right(pCodice, 3)
            Case "N" : Return "22" & Right(pCodice, 3)
            Case "P" : Return "23" & Right(pCodice, 3)
            Case "R" : Return "24" & Right(pCodice, 3)
            Case "S" : Return "25" & Right(pCodice, 3)
            Case "T" : Return "26" & Right(pCodice, 3)
            Case "U" : Return "27" & Right(pCodice, 3)
            Case "V" : Return "28" & Right(pCodice, 3)
        End Select

    End Function

    ''' <summary>
    ''' Writes one zip of the folder path into path2Save, which must end with a separator because
    ''' the two are joined directly. An empty name takes the folder's name. ".zip" is appended
    ''' unless the name already ends with it in lowercase, so "Data.ZIP" becomes "Data.ZIP.zip".
    ''' </summary>
    Public Shared Sub ZipFolder(ByVal path As String, _
                         ByVal path2Save As String, _
                         ByVal name As String, _
                         ByVal recursive As Boolean)

        Try
            Dim basepath As String
            Dim crc As New Crc32
            If name = "" Then 'wenn kein name für die zip gegeben ist
                name = (New DirectoryInfo(path)).Name 'nimmt er den namen des foldes
            End If

            If Right(name, 4) <> ".zip" Then
                name += ".zip" 'checkt ob name mit .zip endet, wenn nicht hängt er die endung an
            End If
            If Not Directory.Exists(path2Save) Then
                Directory.CreateDirectory(path2Save) 'checkt ob das dir wo er die zip speichern soll auch vorhanden ist, wenn nicht wird das dir erstell 
            End If
            Dim s
            Try
                s = New ZipOutputStream(File.Create(path2Save & name))

                ' Sets compression level 6 on the 0-9 scale. basepath, computed next, is path with
                ' its last folder name removed: C:\Data\Export gives C:\Data\, so entry names
                ' start with export\.
                s.SetLevel(6)

                'Alle Verzeichnisse holen und gleich kontrollieren ob es ein rekursiver aufruf sein soll
                'Wenn er in 2 gleichnamigen Verzeichnissen das selbe File hat, hatte das im oberen Verzeichnis zur folge das auch das falsche File hinzugefügt wurde 
                'deshalb ist dies jetzt so intergriert das entweder alles oder nichts
                basepath = path.Remove(path.LastIndexOf((New DirectoryInfo(path)).Name), (New DirectoryInfo(path)).Name.Length)
                If Right(basepath, 4) = "\\\\" Then

                    basepath = basepath.Replace("\\\\", "\\")
                    Exit Sub
                End If
                ' Entries are written under the folder's own name, and Finish writes the zip
                ' directory before Close.
                AddToZip(path, s, crc, basepath, recursive)
                s.Finish()
                s.Close()
            Catch ex As Exception
                ' On any failure while writing, the partial zip is closed and deleted, and the
                ' exception is not rethrown.
                If Not s Is Nothing Then s.Close()
                File.Delete(path2Save & name)
            End Try
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    '---- Funktion um alles hinzuzufügen ----
    Public Shared Sub AddToZip(ByVal path As String, ByVal s As ZipOutputStream, ByVal crc As Crc32, ByVal basepath As String, ByVal recursive As Boolean)
        ' Adds the files of path first, then one folder entry for each subfolder. A subfolder's
        ' contents follow only when recursive is True, so a non-recursive call still lists
        ' subfolders as empty entries.
        Try
            Dim file As String
            Dim folder As String
            For Each file In Directory.GetFiles(path)
                ' Rebuilds the source path from path and the file name, so it keeps the prefix
                ' that basepath strips.
                Dim newpath As String = path & "\" & New DirectoryInfo(file).Name
                AddFile(s, newpath, crc, basepath)
            Next

            For Each folder In Directory.GetDirectories(path)
                AddFolder(s, folder, crc, basepath)
                If recursive Then
                    AddToZip(folder, s, crc, basepath, recursive)
                End If
            Next


        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Reads the whole file into one buffer with a single Read, so a file longer than the Integer
    ''' range makes CInt throw. The entry name is the path without basepath, lowercased, and size
    ''' and CRC are set before PutNextEntry.
    ''' </summary>
    Public Shared Sub AddFile(ByVal s As ZipOutputStream, ByVal file As String, ByVal crc As Crc32, ByVal basepath As String)
        Dim fstream As FileStream = Nothing
        Try
            fstream = System.IO.File.OpenRead(file)
            Dim buffer(CInt(fstream.Length) - 1) As Byte 'Fast Buffer
            fstream.Read(buffer, 0, buffer.Length)
            ' Replace removes basepath wherever it occurs in the path, not only at the start.
            Dim entry As ZipEntry = New ZipEntry(file.Replace(basepath, String.Empty).ToLower)
            entry.DateTime = DateTime.Now
            entry.Size = fstream.Length
            crc.Reset() 'Reset Crc
            crc.Update(buffer) 'CRC Hash Berechneng
            entry.Crc = crc.Value
            s.PutNextEntry(entry)
            s.Write(buffer, 0, buffer.Length)
            fstream.Close()


        Catch ex As Exception
            If fstream IsNot Nothing Then fstream.Close()
            Throw (ex)
        End Try
    End Sub
    '--- Dateien komprimieren und in Ordner speichern ---
    Public Shared Sub AddFolder(ByVal s As ZipOutputStream, ByVal file As String, ByVal crc As Crc32, ByVal basepath As String)
        ' Writes an empty directory entry. The shared Crc32 is reset so its value is that of no
        ' data. With an empty basepath the full path is kept and not lowercased.
        Try
            Dim entry As ZipEntry
            ' The final "/" makes the entry a folder, not an empty file.
            If basepath <> "" Then
                entry = New ZipEntry(file.Replace(basepath, String.Empty).ToLower & "/")
            Else
                entry = New ZipEntry(file & "/")
            End If

            entry.DateTime = DateTime.Now
            crc.Reset() 'Reset Crc
            entry.Crc = crc.Value

            s.PutNextEntry(entry)

        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    '--- Datenbank Repair ---
    Public Shared Sub RepairMDB(ByVal NeedToRepair As String, ByVal RepairMdb As String)
        ' Compacts NeedToRepair into the RepairMdb file through JRO, then copies the result over
        ' the original and deletes RepairMdb. If compacting fails, the original is untouched and
        ' the error is rethrown.
        Try
            Dim dbDir As Object = New JRO.JetEngineClass()

            dbDir.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & NeedToRepair & ";Persist Security Info=True;Jet OLEDB:Database Password=<DB_PASSWORD>", "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & RepairMdb & ";Jet OLEDB:Database Password=<DB_PASSWORD>;Jet OLEDB:Engine Type=5")

            System.IO.File.Copy(RepairMdb, NeedToRepair, True)
            System.IO.File.Delete(RepairMdb)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies the file into BCK_DB under the application folder, creating the folder first and
    ''' overwriting an earlier copy with the same name. The name is taken from the last backslash
    ''' on, so sNeedToBackup must contain one or Substring throws.
    ''' </summary>
    Public Shared Sub BackupMDB(ByVal sNeedToBackup As String)
        Try
            If Not System.IO.Directory.Exists(GetApplicationPath() & "BCK_DB") Then
                System.IO.Directory.CreateDirectory(GetApplicationPath() & "BCK_DB")
            End If
            System.IO.File.Copy(sNeedToBackup, GetApplicationPath() & "BCK_DB\" & sNeedToBackup.Substring(sNeedToBackup.LastIndexOf("\")), True)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
