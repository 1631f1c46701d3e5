Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Utility: controllo versione all'avvio, Invia Segnalazioni, Compatta/Ripristina Archivio,
''' Passaggio ad altra Azienda, Aggiorna tabelle. I servizi di fuori sono i sostituti in stubs/,
''' raggiunti con le impostazioni della macchina (http_proxy, hosts, vbnc sul PATH).
''' </summary>
Public Class UtilitiesTests

    ''' <summary>Avvia un sostituto (exe copiato accanto ai test) e aspetta che ascolti sulla porta.</summary>
    Private Shared Function AvviaSostituto(ByVal sExe As String, ByVal sArgomenti As String, ByVal iPorta As Integer) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sExe) & """ " & sArgomenti) With {.UseShellExecute = False})
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", iPorta)
                    Return p
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        p.Kill()
        Throw New Exception(sExe & " non risponde sulla porta " & iPorta)
    End Function

    ''' <summary>frmMDI_Load come all'avvio; i testi dei messaggi mostrati.</summary>
    Private Shared Function AvvioConServizio(ByVal sUltimaVersione As String) As String
        Dim proxy As String = Environment.GetEnvironmentVariable("http_proxy")
        Assert.True(proxy IsNot Nothing AndAlso New Uri(proxy).Host = "127.0.0.1", "http_proxy deve puntare al sostituto del servizio su 127.0.0.1")
        Dim servizio As Process = AvviaSostituto("UltimaVersioneDASM.exe", sUltimaVersione & " " & New Uri(proxy).Port, New Uri(proxy).Port)
        Try
            Using box As New MessageBoxAnswers()
                NORLEBEX.My.MyProject.Forms.frmMDI.Show()
                NORLEBEX.My.MyProject.Forms.frmMDI.Close()
                NORLEBEX.My.MyProject.Forms.frmMDI.Dispose()
                Return box.AllText()
            End Using
        Finally
            servizio.Kill()
            servizio.WaitForExit()
        End Try
    End Function

    <Fact>
    Public Sub ControlloVersione_AvvisaSoloDiUnaVersionePiuNuova()
        Dim v As Version = GetType(frmMDI).Assembly.GetName().Version
        Assert.Contains("è stata rilasciata una nuova versione", AvvioConServizio(Main.zPad(v.Major, 2) & "." & Main.zPad(v.Minor, 2) & "." & Main.zPad(v.Revision + 1, 2)))

        Dim sTesti As String = AvvioConServizio(Generic.GetAppVersion())
        Assert.DoesNotContain("CONTROLLO VERSIONE", sTesti)
    End Sub

End Class
