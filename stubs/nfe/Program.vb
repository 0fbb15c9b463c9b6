' Stands in for the NFe web service (namespace urn:dalrator) that Integracao's two SOAP client
' libraries were generated for, for their examples and tests:
'   001_IntegracaowsTeste  getNFe.CallgetNFe(token, chave)          SOAPAction urn:getNFeAction,
'                          document/encoded, bare: answers <getNFeReturn xsi:type="xsd:string">
'   002_IntegracaowsNFe    wsDalratorNFeService.getNFe(token, chave) SOAPAction urn:dalratorNFeAction,
'                          rpc/literal: answers <getNFeResponse xmlns="urn:dalrator"><return>
' It listens on 127.0.0.1:9090 (http, any path) and tells the two operations apart by SOAPAction.
' It keeps the NFe documents a tester puts in, in memory, and returns the one put in under the
' token and access key (chave) asked for; an unknown token or key gets a SOAP 1.1 fault (HTTP 500).
'
'   POST /_stub/nfe?token=T&chave=K   body: the document (XML text), kept under T and K
'
' Usage: dotnet run --project stubs/nfe [-- --port N]; or NFESTUB_PORT. Default port 9090.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Xml.Linq

Module Program
    Private ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    ' token -> (chave -> document)
    Private ReadOnly Notas As New Dictionary(Of String, Dictionary(Of String, String))

    Sub Main(args As String())
        Dim i = Array.IndexOf(args, "--port")
        Dim port = If(i >= 0 AndAlso i + 1 < args.Length, args(i + 1), If(Environment.GetEnvironmentVariable("NFESTUB_PORT"), "9090"))
        Dim listener As New HttpListener
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()
        Console.WriteLine($"[nfe] NFe service stand-in listening on 127.0.0.1:{port}")
        While True
            Dim ctx = listener.GetContext()
            Try
                Atende(ctx)
            Catch ex As Exception
                Console.WriteLine($"[nfe] {ex.Message}")
                Responde(ctx, 500, "text/plain", ex.Message)
            End Try
        End While
    End Sub

    Private Sub Atende(ctx As HttpListenerContext)
        Dim req = ctx.Request
        Dim corpo As String
        Using r As New StreamReader(req.InputStream, Encoding.UTF8)
            corpo = r.ReadToEnd()
        End Using
        If req.Url.AbsolutePath = "/_stub/nfe" Then
            Dim token = req.QueryString("token"), chave = req.QueryString("chave")
            If Not Notas.ContainsKey(token) Then Notas(token) = New Dictionary(Of String, String)
            Notas(token)(chave) = corpo
            Responde(ctx, 200, "text/plain", "ok")
            Return
        End If

        Dim acao = If(req.Headers("SOAPAction"), "").Trim(""""c)
        If acao <> "urn:getNFeAction" AndAlso acao <> "urn:dalratorNFeAction" Then
            Responde(ctx, 500, "text/xml; charset=utf-8", Falha(False, "soap:Client", $"Unknown SOAPAction '{acao}'"))
            Return
        End If
        Dim encoded = acao = "urn:getNFeAction"
        ' token and chave, in this order: the Body's children (encoded, bare; the client names them
        ' by type only) or those of the operation's element (rpc/literal).
        Dim body = XDocument.Parse(corpo).Root.Element(Soap + "Body")
        Dim partes = If(encoded, body.Elements(), body.Elements().First().Elements()).Select(Function(e) e.Value).ToArray()
        Dim doc As String = Nothing
        If Not Notas.ContainsKey(partes(0)) Then
            Responde(ctx, 500, "text/xml; charset=utf-8", Falha(encoded, "soap:Client", "Token inválido"))
        ElseIf Not Notas(partes(0)).TryGetValue(partes(1), doc) Then
            Responde(ctx, 500, "text/xml; charset=utf-8", Falha(encoded, "soap:Client", $"NFe não encontrada: {partes(1)}"))
        ElseIf encoded Then
            Responde(ctx, 200, "text/xml; charset=utf-8", Envelope(True, $"<getNFeReturn xsi:type=""xsd:string"">{SecurityElement.Escape(doc)}</getNFeReturn>"))
        Else
            Responde(ctx, 200, "text/xml; charset=utf-8", Envelope(False, $"<getNFeResponse xmlns=""urn:dalrator""><return>{SecurityElement.Escape(doc)}</return></getNFeResponse>"))
        End If
    End Sub

    Private Function Envelope(encoded As Boolean, conteudo As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" &
               "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
               If(encoded, "<soap:Body soap:encodingStyle=""http://schemas.xmlsoap.org/soap/encoding/"">", "<soap:Body>") & conteudo & "</soap:Body></soap:Envelope>"
    End Function

    ' A SOAP 1.1 fault: the client raises SoapException with faultstring as its message (without
    ' detail the fault is read as one of a header, SoapHeaderException).
    Private Function Falha(encoded As Boolean, codigo As String, texto As String) As String
        Return Envelope(encoded, $"<soap:Fault><faultcode>{codigo}</faultcode><faultstring>{SecurityElement.Escape(texto)}</faultstring><detail/></soap:Fault>")
    End Function

    Private Sub Responde(ctx As HttpListenerContext, status As Integer, tipo As String, texto As String)
        Dim bytes = Encoding.UTF8.GetBytes(texto)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = tipo
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Module
