' Stand-in for the support's SMTP server (the host named in frmInviaSegnalazioni.InviaMail): receives each message and stores it, with its attachments, in a folder.
' Uso: mono SmtpServer.exe <cartella della posta> [porta, 25]
' Ogni messaggio va in <cartella>\<yyyyMMddHHmmssfff>\: messaggio.eml (com'è arrivato), testo.txt (il testo) e gli allegati coi loro nomi.
Module SmtpServer

    ' ISO-8859-1 porta ogni byte in un carattere e ritorno: il messaggio si salva così com'è arrivato.
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.Error.WriteLine("Uso: SmtpServer.exe <cartella della posta> [porta]")
            Environment.Exit(2)
        End If
        Dim sCartella As String = Path.GetFullPath(args(0))
        Directory.CreateDirectory(sCartella)
        Dim iPorta As Integer = If(args.Length > 1, CInt(args(1)), 25)

        Dim listener As New TcpListener(IPAddress.Loopback, iPorta)
        listener.Start()
        Console.WriteLine("SmtpServer in ascolto su 127.0.0.1:" & iPorta & ", posta in " & sCartella)
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Sessione(client.GetStream(), sCartella)
                Catch ex As Exception
                    Console.Error.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Sessione(ByVal stream As NetworkStream, ByVal sCartella As String)
        Dim r As New StreamReader(stream, Latin1)
        Dim w As New StreamWriter(stream, Latin1) With {.NewLine = vbCrLf, .AutoFlush = True}
        Dim sMittente As String = ""
        Dim destinatari As New List(Of String)

        w.WriteLine("220 " & Dns.GetHostName() & " ESMTP")
        Do
            Dim sRiga As String = r.ReadLine()
            If sRiga Is Nothing Then Exit Do
            Dim sComando As String = sRiga.ToUpperInvariant()
            ' The sender and recipients of an earlier transaction survive a new EHLO or HELO here,
            ' whereas RFC 5321 has both commands reset the transaction as RSET does.
            If sComando.StartsWith("EHLO") Then
                w.WriteLine("250-" & Dns.GetHostName())
                w.WriteLine("250-AUTH LOGIN PLAIN")
                w.WriteLine("250 8BITMIME")
            ElseIf sComando.StartsWith("HELO") Then
                w.WriteLine("250 " & Dns.GetHostName())
            ElseIf sComando.StartsWith("AUTH LOGIN") Then
                ' Le credenziali si leggono ma non si verificano: il server vero non c'è.
                w.WriteLine("334 VXNlcm5hbWU6")
                r.ReadLine()
                w.WriteLine("334 UGFzc3dvcmQ6")
                r.ReadLine()
                w.WriteLine("235 2.7.0 Authentication successful")
            ElseIf sComando.StartsWith("AUTH PLAIN") Then
                If sComando.Trim() = "AUTH PLAIN" Then
                    w.WriteLine("334 ")
                    r.ReadLine()
                End If
                w.WriteLine("235 2.7.0 Authentication successful")
            ElseIf sComando.StartsWith("MAIL FROM:") Then
                sMittente = sRiga.Substring(10).Trim()
                destinatari.Clear()
                w.WriteLine("250 2.1.0 Ok")
            ElseIf sComando.StartsWith("RCPT TO:") Then
                ' RCPT TO is accepted without a preceding MAIL FROM, where RFC 5321 answers 503,
                ' so a DATA after it stores a message with an empty envelope sender.
                destinatari.Add(sRiga.Substring(8).Trim())
                w.WriteLine("250 2.1.5 Ok")
            ElseIf sComando = "DATA" Then
                If destinatari.Count = 0 Then
                    w.WriteLine("554 5.5.1 No valid recipients")
                Else
                    w.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim sb As New StringBuilder()
                    Do
                        Dim sDato As String = r.ReadLine()
                        ' A connection closed before the final dot line still ends the data, and
                        ' the partial message is saved, though the client never gets the 250 reply
                        ' that SMTP requires before a message counts as accepted.
                        If sDato Is Nothing OrElse sDato = "." Then Exit Do
                        If sDato.StartsWith("..") Then sDato = sDato.Substring(1)
                        sb.Append(sDato).Append(vbCrLf)
                    Loop
                    Dim sDove As String = Salva(sb.ToString(), sMittente, destinatari, sCartella)
                    Console.WriteLine("Ricevuto da " & sMittente & " per " & String.Join(", ", destinatari) & ": " & sDove)
                    w.WriteLine("250 2.0.0 Ok: queued")
                End If
            ElseIf sComando = "RSET" Then
                sMittente = ""
                destinatari.Clear()
                w.WriteLine("250 2.0.0 Ok")
            ElseIf sComando = "NOOP" Then
                w.WriteLine("250 2.0.0 Ok")
            ElseIf sComando = "QUIT" Then
                w.WriteLine("221 2.0.0 Bye")
                Exit Do
            Else
                w.WriteLine("502 5.5.2 Command not recognized")
            End If
        Loop
    End Sub

    ''' <summary>Salva il messaggio in una cartella nuova e ne estrae testo e allegati.</summary>
    Private Function Salva(ByVal sMessaggio As String, ByVal sMittente As String, ByVal destinatari As List(Of String), ByVal sCartella As String) As String
        Dim sDove As String = Path.Combine(sCartella, Now.ToString("yyyyMMddHHmmssfff"))
        Do While Directory.Exists(sDove)
            sDove &= "_"
        Loop
        Directory.CreateDirectory(sDove)
        File.WriteAllText(Path.Combine(sDove, "messaggio.eml"), "X-Envelope-From: " & sMittente & vbCrLf & "X-Envelope-To: " & String.Join(", ", destinatari) & vbCrLf & sMessaggio, Latin1)
        Dim sTesta As String = "", sCorpo As String = ""
        Dividi(sMessaggio, sTesta, sCorpo)
        SalvaParte(Intestazioni(sTesta), sCorpo, sDove)
        Return sDove
    End Function

    ''' <summary>Una parte MIME: multipart si scende nelle parti, un allegato va nel suo file, il testo in testo.txt.</summary>
    Private Sub SalvaParte(ByVal testa As Dictionary(Of String, String), ByVal sCorpo As String, ByVal sDove As String)
        Dim sTipo As String = If(testa.ContainsKey("content-type"), testa("content-type"), "text/plain")
        If sTipo.ToLowerInvariant().StartsWith("multipart/") Then
            Dim sConfine As String = "--" & Parametro(sTipo, "boundary")
            For Each sParte As String In sCorpo.Split(New String() {sConfine}, StringSplitOptions.None).Skip(1)
                If sParte.StartsWith("--") Then Exit For
                Dim sTesta As String = "", sCorpoParte As String = ""
                Dividi(sParte.TrimStart(ControlChars.Cr, ControlChars.Lf), sTesta, sCorpoParte)
                SalvaParte(Intestazioni(sTesta), sCorpoParte, sDove)
            Next
            Return
        End If

        Dim dati() As Byte
        Dim sCodifica As String = If(testa.ContainsKey("content-transfer-encoding"), testa("content-transfer-encoding").Trim().ToLowerInvariant(), "")
        If sCodifica = "base64" Then
            dati = Convert.FromBase64String(sCorpo.Replace(vbCr, "").Replace(vbLf, "").Trim())
        ElseIf sCodifica = "quoted-printable" Then
            dati = QuotedPrintable(sCorpo)
        Else
            dati = Latin1.GetBytes(sCorpo)
        End If

        Dim sNome As String = ""
        If testa.ContainsKey("content-disposition") Then sNome = Parametro(testa("content-disposition"), "filename")
        If sNome = "" Then sNome = Parametro(sTipo, "name")
        If sNome <> "" Then
            File.WriteAllBytes(Path.Combine(sDove, Path.GetFileName(Parola(sNome))), dati)
        Else
            Dim sCharset As String = Parametro(sTipo, "charset")
            Dim enc As Encoding = Latin1
            Try
                If sCharset <> "" Then enc = Encoding.GetEncoding(sCharset)
            Catch
            End Try
            File.AppendAllText(Path.Combine(sDove, "testo.txt"), enc.GetString(dati), New UTF8Encoding(False))
        End If
    End Sub

    Private Sub Dividi(ByVal s As String, ByRef sTesta As String, ByRef sCorpo As String)
        Dim i As Integer = s.IndexOf(vbCrLf & vbCrLf)
        If i < 0 Then
            sTesta = s : sCorpo = ""
        Else
            sTesta = s.Substring(0, i) : sCorpo = s.Substring(i + 4)
        End If
    End Sub

    ''' <summary>Le intestazioni per nome in minuscolo; le righe che iniziano con uno spazio continuano la precedente.</summary>
    Private Function Intestazioni(ByVal sTesta As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        Dim sUltima As String = ""
        For Each sRiga As String In sTesta.Split(New String() {vbCrLf}, StringSplitOptions.None)
            If sRiga.Length > 0 AndAlso (sRiga(0) = " "c OrElse sRiga(0) = ControlChars.Tab) Then
                If sUltima <> "" Then d(sUltima) &= " " & sRiga.Trim()
            ElseIf sRiga.Contains(":") Then
                sUltima = sRiga.Substring(0, sRiga.IndexOf(":")).Trim().ToLowerInvariant()
                d(sUltima) = sRiga.Substring(sRiga.IndexOf(":") + 1).Trim()
            End If
        Next
        Return d
    End Function

    ''' <summary>Il valore di un parametro (nome=valore o nome="valore") di un'intestazione, "" se manca.</summary>
    Private Function Parametro(ByVal sValore As String, ByVal sNome As String) As String
        For Each sPezzo As String In sValore.Split(";"c)
            Dim i As Integer = sPezzo.IndexOf("=")
            If i > 0 AndAlso sPezzo.Substring(0, i).Trim().ToLowerInvariant() = sNome Then
                Return sPezzo.Substring(i + 1).Trim().Trim(""""c)
            End If
        Next
        Return ""
    End Function

    ''' <summary>Decodifica una parola =?charset?B|Q?...?= (RFC 2047); altro testo resta com'è.</summary>
    Private Function Parola(ByVal s As String) As String
        If Not (s.StartsWith("=?") AndAlso s.EndsWith("?=")) Then Return s
        Dim pezzi() As String = s.Substring(2, s.Length - 4).Split("?"c)
        If pezzi.Length <> 3 Then Return s
        Dim dati() As Byte = If(pezzi(1).ToUpperInvariant() = "B", Convert.FromBase64String(pezzi(2)), QuotedPrintable(pezzi(2).Replace("_", " ")))
        Return Encoding.GetEncoding(pezzi(0)).GetString(dati)
    End Function

    Private Function QuotedPrintable(ByVal s As String) As Byte()
        Dim dati As New List(Of Byte)
        Dim i As Integer = 0
        Do While i < s.Length
            If s(i) = "="c AndAlso i + 1 < s.Length AndAlso s(i + 1) = ControlChars.Cr Then
                i += 3
            ElseIf s(i) = "="c AndAlso i + 2 < s.Length Then
                dati.Add(Convert.ToByte(s.Substring(i + 1, 2), 16))
                i += 3
            Else
                dati.Add(CByte(AscW(s(i)) And 255))
                i += 1
            End If
        Loop
        Return dati.ToArray()
    End Function
End Module
