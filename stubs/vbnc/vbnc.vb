' Stand-in for Mono's VB compiler vbnc, which Mono's CodeDom (VBCodeProvider) starts: the same command line goes to the .NET SDK's VB compiler (vbc), against Mono's reference assemblies.
Module vbnc

    Function Main(ByVal args() As String) As Integer
        Dim sVbc As String = PercorsoVbc()
        If sVbc = "" Then
            Console.WriteLine("vbnc : error VBNC0001: compilatore VB del .NET SDK non trovato (dotnet --list-sdks)")
            Return 1
        End If

        ' Gli assembly di riferimento di Mono: la cartella 4.8-api accanto a quella del mscorlib in uso.
        Dim sMono As String = Path.GetDirectoryName(Path.GetDirectoryName(GetType(Object).Assembly.Location))
        Dim sRiferimenti As String = Path.Combine(sMono, "4.8-api")
        If Not Directory.Exists(sRiferimenti) Then sRiferimenti = Path.GetDirectoryName(GetType(Object).Assembly.Location)

        ' La riga di comando di Mono arriva già divisa: ogni argomento torna tra virgolette.
        Dim sArgomenti As String = """" & sVbc & """ -nologo ""-sdkpath:" & sRiferimenti & """ ""-libpath:" & Path.Combine(sRiferimenti, "Facades") & """"
        For Each a As String In args
            sArgomenti &= " """ & a & """"
        Next

        Dim p As New Process()
        p.StartInfo.FileName = "dotnet"
        p.StartInfo.Arguments = sArgomenti
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.Start()
        Console.Write(p.StandardOutput.ReadToEnd())
        p.WaitForExit()
        Return p.ExitCode
    End Function

    ''' <summary>vbc.dll dell'SDK più recente elencato da "dotnet --list-sdks" (righe "10.0.401 [/usr/share/dotnet/sdk]").</summary>
    Private Function PercorsoVbc() As String
        Dim p As New Process()
        p.StartInfo.FileName = "dotnet"
        p.StartInfo.Arguments = "--list-sdks"
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.Start()
        Dim sElenco As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()

        PercorsoVbc = ""
        For Each riga As String In sElenco.Split(New Char() {ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
            Dim i As Integer = riga.IndexOf(" [")
            If i > 0 Then
                Dim sFile As String = Path.Combine(riga.Substring(i + 2).TrimEnd("]"c), riga.Substring(0, i), "Roslyn", "bincore", "vbc.dll")
                If File.Exists(sFile) Then PercorsoVbc = sFile
            End If
        Next
    End Function
End Module
