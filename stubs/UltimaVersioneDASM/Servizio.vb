' Stand-in for the web server that hosts UltimaVersioneDASM.asmx: serves its WSDL (?wsdl) and answers its SOAP calls.
' Uso: mono UltimaVersioneDASM.exe <ultima versione> [porta, 8089]
' Il programma lo raggiunge come proxy HTTP (http_proxy=http://127.0.0.1:<porta>).
Imports System.Reflection
Imports System.Web.Services
Imports System.Web.Services.Description

Module Servizio

    Sub Main(ByVal args() As String)
        If args.Length = 0 Then
            Console.Error.WriteLine("Uso: UltimaVersioneDASM.exe <ultima versione> [porta]")
            Environment.Exit(2)
        End If
        UltimaVersioneDASM.UltimaVersione = args(0)
        Dim sPorta As String = If(args.Length > 1, args(1), "8089")

        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://*:" & sPorta & "/")
        listener.Start()
        Console.WriteLine("UltimaVersioneDASM in ascolto sulla porta " & sPorta & ", versione " & args(0))

        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Rispondi(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Try
                    ctx.Response.StatusCode = 500
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        Loop
    End Sub

    Private Sub Rispondi(ByVal ctx As HttpListenerContext)
        Dim req As HttpListenerRequest = ctx.Request
        ' Attraverso il proxy la richiesta porta l'indirizzo intero del servizio: è quello scritto nel WSDL.
        Dim sIndirizzo As String = If(req.RawUrl.StartsWith("http"), req.RawUrl, req.Url.ToString()).Split("?"c)(0)
        Console.WriteLine(req.HttpMethod & " " & req.Url.ToString())

        If Not req.Url.AbsolutePath.EndsWith("/" & GetType(UltimaVersioneDASM).Name & ".asmx", StringComparison.OrdinalIgnoreCase) Then
            ctx.Response.StatusCode = 404
            ctx.Response.Close()
            Return
        End If

        If req.HttpMethod = "GET" AndAlso req.Url.Query.ToLowerInvariant() = "?wsdl" Then
            ' La descrizione del servizio è quella che System.Web.Services ricava dalla classe.
            Dim reflector As New ServiceDescriptionReflector()
            reflector.Reflect(GetType(UltimaVersioneDASM), sIndirizzo)
            Dim ms As New MemoryStream()
            reflector.ServiceDescriptions(0).Write(ms)
            Invia(ctx, "text/xml; charset=utf-8", ms.ToArray())
            Return
        End If

        If req.HttpMethod = "POST" Then
            Dim richiesta As New XmlDocument()
            richiesta.Load(req.InputStream)
            Dim envelope As XmlElement = richiesta.DocumentElement
            Dim nsSoap As String = envelope.NamespaceURI
            Dim body As XmlElement = Nothing
            For Each n As XmlNode In envelope.ChildNodes
                If TypeOf n Is XmlElement AndAlso n.LocalName = "Body" Then body = CType(n, XmlElement)
            Next
            Dim chiamata As XmlElement = Nothing
            For Each n As XmlNode In body.ChildNodes
                If TypeOf n Is XmlElement Then chiamata = CType(n, XmlElement) : Exit For
            Next

            ' The method is found from the name of the first element in the SOAP body, and the
            ' SOAPAction header is not read, whereas ASP.NET routes SOAP 1.1 calls by SOAPAction
            ' by default; an unknown name gets a bare 500 instead of the SOAP fault ASP.NET
            ' returns.
            Dim metodo As MethodInfo = GetType(UltimaVersioneDASM).GetMethod(chiamata.LocalName)
            If metodo Is Nothing OrElse metodo.GetCustomAttributes(GetType(WebMethodAttribute), False).Length = 0 Then
                ctx.Response.StatusCode = 500
                ctx.Response.Close()
                Return
            End If
            Dim risultato As Object = metodo.Invoke(New UltimaVersioneDASM(), Nothing)

            Dim ms As New MemoryStream()
            Dim w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            w.WriteStartDocument()
            w.WriteStartElement("soap", "Envelope", nsSoap)
            w.WriteStartElement("soap", "Body", nsSoap)
            w.WriteStartElement(metodo.Name & "Response", chiamata.NamespaceURI)
            w.WriteElementString(metodo.Name & "Result", chiamata.NamespaceURI, Convert.ToString(risultato))
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndDocument()
            w.Flush()

            ' SOAP 1.2 risponde con application/soap+xml, SOAP 1.1 con text/xml.
            Dim sTipo As String = If(nsSoap = "http://www.w3.org/2003/05/soap-envelope", "application/soap+xml; charset=utf-8", "text/xml; charset=utf-8")
            Invia(ctx, sTipo, ms.ToArray())
            Return
        End If

        ' A GET without ?wsdl ends here with 405, where ASP.NET would return the service's HTML
        ' help page.
        ctx.Response.StatusCode = 405
        ctx.Response.Close()
    End Sub

    Private Sub Invia(ByVal ctx As HttpListenerContext, ByVal sTipo As String, ByVal dati() As Byte)
        ctx.Response.ContentType = sTipo
        ctx.Response.ContentLength64 = dati.Length
        ctx.Response.OutputStream.Write(dati, 0, dati.Length)
        ctx.Response.Close()
    End Sub
End Module
