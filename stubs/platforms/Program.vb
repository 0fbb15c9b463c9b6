' Stands in for the delivery platforms' web APIs that Integracao calls with RestSharp.
' One Kestrel server on 127.0.0.1 listens on 443 (TLS, with the
' server certificate that stubs/setup.sh makes for every platform host) and on 80 and 8889 (http),
' and hands each request to the platform whose host the Host header names: one file a platform
' (IFood.vb, Wabiz.vb, ...). A host with no file here gets 404. State is kept in memory.
'
' Every platform host also answers these stand-in paths (the platform files add their own):
'   GET    /_stub/calls[?since=N][&path=TEXT]  the calls the program made on this platform, oldest
'          first: [{"seq","time","method","path","query","headers":{},"body","status"}]
'   DELETE /_stub/calls                         forgets the recorded calls
'   DELETE /_stub                               forgets the calls and all of the platform's state
'
' Usage (as root, for ports 443 and 80): dotnet run --project stubs/platforms [-- --certs DIR]
'   [--https-port N] [--http-ports N,M] [--verbose]; or PLATSTUB_CERTS, PLATSTUB_HTTPS_PORT,
'   PLATSTUB_HTTP_PORTS, PLATSTUB_VERBOSE=1. Defaults: stubs/platforms/certs, 443, 80,8889.
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.Encodings.Web
Imports System.Text.Json
Imports System.Text.Json.Nodes
Imports System.Text.RegularExpressions
Imports Microsoft.AspNetCore.Builder
Imports Microsoft.AspNetCore.Hosting
Imports Microsoft.AspNetCore.Http
Imports Microsoft.Extensions.Logging

Module Program
    Private ReadOnly ByHost As New Dictionary(Of String, Platform)(StringComparer.OrdinalIgnoreCase)
    Public Verbose As Boolean

    Sub Main(args As String())
        Dim certDir = Path.GetFullPath(Setting(args, "--certs", "PLATSTUB_CERTS", Path.Combine(FindProjectDir(), "certs")))
        Dim httpsPort = CInt(Setting(args, "--https-port", "PLATSTUB_HTTPS_PORT", "443"))
        Dim httpPorts = Setting(args, "--http-ports", "PLATSTUB_HTTP_PORTS", "80,8889").Split(","c, StringSplitOptions.RemoveEmptyEntries)
        Verbose = args.Contains("--verbose") OrElse Environment.GetEnvironmentVariable("PLATSTUB_VERBOSE") = "1"
        ' Every class of this program that inherits Platform (one file a platform) serves its hosts.
        For Each p As Platform In From t In GetType(Platform).Assembly.GetTypes Where t.IsSubclassOf(GetType(Platform)) Select CType(Activator.CreateInstance(t), Platform)
            For Each h In p.Hosts
                ByHost(h) = p
            Next
        Next

        Dim cert = X509Certificate2.CreateFromPemFile(Path.Combine(certDir, "server.crt"), Path.Combine(certDir, "server.key"))
        Dim builder = WebApplication.CreateBuilder()
        builder.Logging.SetMinimumLevel(LogLevel.Warning)
        builder.WebHost.ConfigureKestrel(
            Sub(k)
                k.Listen(IPAddress.Loopback, httpsPort, Sub(l) l.UseHttps(cert))
                For Each port In httpPorts
                    k.Listen(IPAddress.Loopback, CInt(port))
                Next
            End Sub)
        Dim app = builder.Build()
        app.Run(AddressOf Handle)
        System.Console.WriteLine($"[platforms] stand-ins for {String.Join(", ", ByHost.Keys)} on 127.0.0.1:{httpsPort} (https, {certDir}) and :{String.Join(", :", httpPorts)} (http)")
        app.Run()
    End Sub

    Private Async Function Handle(ctx As HttpContext) As Task
        Dim body As String
        Using reader As New StreamReader(ctx.Request.Body, Encoding.UTF8)
            body = Await reader.ReadToEndAsync()
        End Using
        Dim req As New Req(ctx.Request, body)
        Dim p As Platform = Nothing
        Dim res = If(ByHost.TryGetValue(req.Host, p), p.Serve(req), Resp.Err(404, $"no stand-in for host {req.Host}"))
        If Verbose Then System.Console.WriteLine($"[platforms] {req.Method} {req.Host}{req.Path}{req.QueryString} {body} -> {res.Status}")
        ctx.Response.StatusCode = res.Status
        If res.Body IsNot Nothing Then
            ctx.Response.ContentType = res.ContentType
            Await ctx.Response.WriteAsync(res.Body)
        End If
    End Function

    Private Function Setting(args As String(), flag As String, env As String, fallback As String) As String
        Dim i = Array.IndexOf(args, flag)
        If i >= 0 AndAlso i + 1 < args.Length Then Return args(i + 1)
        Dim v = Environment.GetEnvironmentVariable(env)
        Return If(String.IsNullOrEmpty(v), fallback, v)
    End Function

    ' The folder of PlatformStandIns.vbproj, from the built program's folder upwards.
    Private Function FindProjectDir() As String
        Dim d = New DirectoryInfo(AppContext.BaseDirectory)
        While d IsNot Nothing
            If File.Exists(Path.Combine(d.FullName, "PlatformStandIns.vbproj")) Then Return d.FullName
            d = d.Parent
        End While
        Return Directory.GetCurrentDirectory()
    End Function

    ' JSON as the platforms write it: compact, one line, accents left as they are.
    Public ReadOnly JsonOut As New JsonSerializerOptions With {.Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping}

    Public Function ParseJson(text As String) As JsonNode
        Try
            Return JsonNode.Parse(text)
        Catch ex As JsonException
            Return Nothing
        End Try
    End Function

    ' What a tester posts to a stand-in (POST /_stub/orders...): one object, or a list of them.
    Public Function Itens(body As JsonNode) As List(Of JsonNode)
        Return If(TypeOf body Is JsonArray, CType(body, JsonArray).ToList(), New List(Of JsonNode) From {body})
    End Function

    ' Copies of the orders a tester puts in (the body's object, or each of its list); Nothing when
    ' one of them is not an object.
    Public Function Copias(r As Req) As List(Of JsonObject)
        Dim items = Itens(r.Json())
        If items.Any(Function(x) TypeOf x IsNot JsonObject) Then Return Nothing
        Return items.Select(Function(x) CType(x.DeepClone(), JsonObject)).ToList()
    End Function

    ' POST /_stub/credentials {"<Nome>"}: the stand-in learns one more store key (token, api key).
    Public Function RegistraChave(r As Req, Nome As String, Chaves As ICollection(Of String)) As Resp
        Dim chave = Str(r.Json(), Nome)
        If chave Is Nothing Then Return Resp.Err(400, $"body must be {{""{Nome}""}}")
        If Not Chaves.Contains(chave) Then Chaves.Add(chave)
        Return Resp.Json(200, New JsonObject From {{Nome, chave}})
    End Function

    ' A member as text, whether the JSON holds it as a string or a number; Nothing when absent.
    Public Function Str(node As JsonNode, key As String) As String
        Dim o = TryCast(node, JsonObject)
        If o Is Nothing OrElse Not o.ContainsKey(key) OrElse o(key) Is Nothing Then Return Nothing
        Return o(key).ToString()
    End Function

    Public Function NewSecret() As String
        Return Convert.ToHexString(RandomNumberGenerator.GetBytes(20)).ToLowerInvariant()
    End Function

    Public Function IsoNow() As String
        Return Date.UtcNow.ToString("yyyy-MM-dd'T'HH:mm:ss.fff'Z'")
    End Function
End Module

' One request, its body already read.
Public Class Req
    Public Method, Host, Path, QueryString, Body As String
    Public ReadOnly Query As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Params As New Dictionary(Of String, String)

    Public Sub New(r As HttpRequest, body As String)
        Method = r.Method
        Host = r.Host.Host
        Path = r.Path.Value
        QueryString = r.QueryString.Value
        Me.Body = body
        For Each q In r.Query
            Query(q.Key) = q.Value.ToString()
        Next
        For Each h In r.Headers
            Headers(h.Key) = h.Value.ToString()
        Next
    End Sub

    ' The body read as name=value&... whatever the Content-Type says (the program sends some form
    ' bodies as hand-built raw strings with odd Content-Types). Values are URL-decoded.
    Public Function Form() As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each pair In Body.Split("&"c, StringSplitOptions.RemoveEmptyEntries)
            Dim i = pair.IndexOf("="c)
            Dim k = WebUtility.UrlDecode(If(i < 0, pair, pair.Substring(0, i)))
            f(k) = If(i < 0, "", WebUtility.UrlDecode(pair.Substring(i + 1)))
        Next
        Return f
    End Function

    Public Function Json() As JsonNode
        Return ParseJson(Body)
    End Function

    ' The token of "Authorization: Bearer TOKEN", or Nothing.
    Public Function Bearer() As String
        Dim a As String = Nothing
        If Not Headers.TryGetValue("Authorization", a) Then Return Nothing
        If Not a.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return a.Substring(7).Trim()
    End Function
End Class

Public Class Resp
    Public Status As Integer
    Public Body As String
    Public ContentType As String = "application/json; charset=utf-8"

    Public Shared Function Json(status As Integer, node As JsonNode) As Resp
        Return New Resp With {.Status = status, .Body = If(node Is Nothing, "null", node.ToJsonString(JsonOut))}
    End Function

    Public Shared Function Empty(status As Integer) As Resp
        Return New Resp With {.Status = status}
    End Function

    Public Shared Function Err(status As Integer, message As String) As Resp
        Return Json(status, New JsonObject From {{"error", New JsonObject From {{"code", CType(status, HttpStatusCode).ToString()}, {"message", message}}}})
    End Function
End Class

' A platform stand-in: its hosts, its routes (method and path, {name} for a path segment) and the
' record of the calls the program made on it. Requests to one platform are served one at a time.
Public MustInherit Class Platform
    Public MustOverride ReadOnly Property Hosts As String()
    Protected MustOverride Sub Reset()

    Private ReadOnly Routes As New List(Of (Method As String, Pattern As Regex, Handler As Func(Of Req, Resp)))
    Private ReadOnly Calls As New List(Of JsonObject)
    Private Seq As Integer

    Protected Sub Map(method As String, path As String, handler As Func(Of Req, Resp))
        Dim pattern = Regex.Replace(Regex.Escape(path), "\\\{(\w+)}", "(?<$1>[^/]+)")
        Routes.Add((method, New Regex("^" & pattern & "/?$"), handler))
    End Sub

    Public Function Serve(req As Req) As Resp
        SyncLock Me
            Dim res = Dispatch(req)
            If Not req.Path.StartsWith("/_stub") Then
                Seq += 1
                Dim headers As New JsonObject
                For Each h In req.Headers
                    headers(h.Key) = h.Value
                Next
                Calls.Add(New JsonObject From {{"seq", Seq}, {"time", IsoNow()}, {"method", req.Method}, {"path", req.Path},
                          {"query", req.QueryString}, {"headers", headers}, {"body", req.Body}, {"status", res.Status}})
            End If
            Return res
        End SyncLock
    End Function

    Private Function Dispatch(req As Req) As Resp
        If req.Path = "/_stub/calls" AndAlso req.Method = "GET" Then
            Dim since = If(req.Query.ContainsKey("since"), CInt(req.Query("since")), 0)
            Dim part = If(req.Query.ContainsKey("path"), req.Query("path"), "")
            Dim list As New JsonArray
            For Each c In Calls.Where(Function(x) CInt(x("seq")) > since AndAlso Str(x, "path").Contains(part))
                list.Add(c.DeepClone())
            Next
            Return Resp.Json(200, list)
        ElseIf req.Path = "/_stub/calls" AndAlso req.Method = "DELETE" Then
            Calls.Clear()
            Return Resp.Empty(204)
        ElseIf req.Path = "/_stub" AndAlso req.Method = "DELETE" Then
            Calls.Clear()
            Reset()
            Return Resp.Empty(204)
        End If
        Dim pathMatched = False
        For Each r In Routes
            Dim m = r.Pattern.Match(req.Path)
            If Not m.Success Then Continue For
            pathMatched = True
            If r.Method <> req.Method Then Continue For
            For Each g As Group In m.Groups
                If Not Integer.TryParse(g.Name, Nothing) Then req.Params(g.Name) = Uri.UnescapeDataString(g.Value)
            Next
            Return r.Handler(req)
        Next
        Return If(pathMatched, Resp.Err(405, $"{req.Method} not allowed on {req.Path}"), Resp.Err(404, $"no route {req.Method} {req.Path}"))
    End Function
End Class
