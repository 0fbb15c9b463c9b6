' Stands in for Delivery Much, https://auth.deliverymuch.com.br/oauth/token/ and
' https://api.deliverymuch.com.br, with the calls Integracao
' makes: POST oauth/token/ (JSON body, grant_type password, scope offline_access), which answers
' a JWT signed with HS256 whose claim "https://deliverymuch.com.br/user_claims" lists the user's
' companies; and with that Bearer token PATCH companies/{id}/online, /offline and companies/{id}
' ({"delivery_time","pickup_time"}), POST companies/{id}/offline-orders (a courier request, or
' {"id"} alone to cancel one), GET orders (?status=OPENED&stage=WAITING_COMPANY, ?status=CANCELED,
' or ?_id=ID), PATCH orders/{id}/receive/, /accept/, /cancel ({"cancellation_description"}) and
' /ready.
'
' A new order is OPENED / WAITING_COMPANY; receive marks it integrated, accept makes it ACCEPTED /
' PREPARING, ready ACCEPTED / READY, cancel CANCELED. Stand-in paths on both hosts:
'   POST /_stub/credentials {"clientId","clientSecret","username","password","companies":["id"]}
'        registers a user; other credentials are refused.
'   POST /_stub/orders?company=ID  an order, or a list, as GET orders gives each of "docs" (the
'        program's DeliveryMuch.Order); id (numeric) and code are made when missing. -> [{"id","code"}]
'   POST /_stub/orders/{id}/cancel  the order is cancelled on the platform.
'   GET  /_stub/state  {"companies":[{"id","is_online","delivery_time","pickup_time"}],
'        "orders":[{"id","code","status","stage","integrated","calls"}],"offlineOrders":[bodies]}
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json.Nodes

Public Class DeliveryMuch
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"auth.deliverymuch.com.br", "api.deliverymuch.com.br"}

    Private Class User
        Public ClientId, ClientSecret, Password As String
        Public Companies As List(Of String)
    End Class

    Private Class Order
        Public Company As String
        Public Json As JsonObject
        Public Calls As New JsonArray
    End Class

    Private ReadOnly Key As Byte() = RandomNumberGenerator.GetBytes(32)
    Private Users As New Dictionary(Of String, User)
    Private Tokens As New Dictionary(Of String, String)
    Private Companies As New Dictionary(Of String, JsonObject)
    Private Orders As New List(Of Order)
    Private OfflineOrders As New List(Of JsonObject)
    Private NextId As Long = Date.UtcNow.Ticks \ 10000000 - 63900000000

    Protected Overrides Sub Reset()
        Users.Clear() : Tokens.Clear() : Companies.Clear() : Orders.Clear() : OfflineOrders.Clear()
    End Sub

    Public Sub New()
        Map("POST", "/oauth/token", AddressOf Token)
        Map("PATCH", "/companies/{id}/online", Function(r) Online(r, True))
        Map("PATCH", "/companies/{id}/offline", Function(r) Online(r, False))
        Map("PATCH", "/companies/{id}", AddressOf Times)
        Map("POST", "/companies/{id}/offline-orders", AddressOf OfflineOrder)
        Map("GET", "/orders", AddressOf List)
        Map("PATCH", "/orders/{id}/receive", Function(r) Change(r, "receive"))
        Map("PATCH", "/orders/{id}/accept", Function(r) Change(r, "accept"))
        Map("PATCH", "/orders/{id}/cancel", Function(r) Change(r, "cancel"))
        Map("PATCH", "/orders/{id}/ready", Function(r) Change(r, "ready"))
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/cancel", AddressOf StubCancel)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function B64(bytes As Byte()) As String
        Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Private Function Token(r As Req) As Resp
        Dim b = r.Json()
        Dim u As User = Nothing
        If Str(b, "grant_type") <> "password" Then Return Resp.Json(400, New JsonObject From {{"error", "unsupported_grant_type"}})
        If Str(b, "username") Is Nothing OrElse Not Users.TryGetValue(Str(b, "username"), u) OrElse u.Password <> Str(b, "password") OrElse
           u.ClientId <> Str(b, "client_id") OrElse u.ClientSecret <> Str(b, "client_secret") Then
            Return Resp.Json(403, New JsonObject From {{"error", "invalid_grant"}, {"error_description", "Wrong email or password."}})
        End If
        Dim now = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        Dim payload As New JsonObject From {
            {"https://deliverymuch.com.br/user_claims", New JsonObject From {{"companies", New JsonArray(u.Companies.Select(Function(c) CType(JsonValue.Create(c), JsonNode)).ToArray())}}},
            {"iss", "https://auth.deliverymuch.com.br/"}, {"sub", "auth0|" & Str(b, "username")}, {"aud", "https://api.deliverymuch.com.br"},
            {"iat", now}, {"exp", now + 86400}, {"azp", u.ClientId}, {"scope", If(Str(b, "scope"), "")}, {"gty", "password"}}
        Dim unsigned = B64(Encoding.UTF8.GetBytes("{""alg"":""HS256"",""typ"":""JWT""}")) & "." & B64(Encoding.UTF8.GetBytes(payload.ToJsonString()))
        Dim jwt = unsigned & "." & B64(HMACSHA256.HashData(Key, Encoding.UTF8.GetBytes(unsigned)))
        Tokens(jwt) = Str(b, "username")
        Return Resp.Json(200, New JsonObject From {{"access_token", jwt}, {"refresh_token", NewSecret()}, {"scope", If(Str(b, "scope"), "")}, {"expires_in", 86400}, {"token_type", "Bearer"}})
    End Function

    ' The companies of the user a valid bearer token was issued to, or Nothing.
    Private Function CompaniesOf(r As Req) As List(Of String)
        Dim name As String = Nothing
        ' In this stub a bearer token is accepted for as long as the stub runs, because only its
        ' presence in Tokens is checked and never its exp claim or expires_in of 86400 seconds;
        ' the real service refuses a token once it has expired.
        If r.Bearer() Is Nothing OrElse Not Tokens.TryGetValue(r.Bearer(), name) Then Return Nothing
        Return Users(name).Companies
    End Function

    Private Shared Function Fail(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"statusCode", status}, {"message", message}})
    End Function

    Private Function Company(r As Req) As JsonObject
        Dim mine = CompaniesOf(r)
        If mine Is Nothing OrElse Not mine.Contains(r.Params("id")) Then Return Nothing
        Return Companies(r.Params("id"))
    End Function

    Private Function Online(r As Req, open As Boolean) As Resp
        Dim c = Company(r)
        If c Is Nothing Then Return Fail(If(CompaniesOf(r) Is Nothing, 401, 403), "Forbidden")
        c("is_online") = open
        Return Resp.Json(200, c)
    End Function

    Private Function Times(r As Req) As Resp
        Dim c = Company(r)
        If c Is Nothing Then Return Fail(If(CompaniesOf(r) Is Nothing, 401, 403), "Forbidden")
        Dim b = TryCast(r.Json(), JsonObject)
        If b Is Nothing Then Return Fail(400, "body must be a JSON object")
        For Each k In {"delivery_time", "pickup_time"}.Where(Function(x) b.ContainsKey(x))
            c(k) = b(k)?.DeepClone()
        Next
        Return Resp.Json(200, c)
    End Function

    Private Function OfflineOrder(r As Req) As Resp
        Dim c = Company(r)
        If c Is Nothing Then Return Fail(If(CompaniesOf(r) Is Nothing, 401, 403), "Forbidden")
        If Not c("is_online").GetValue(Of Boolean)() Then Return Fail(409, "Company is offline")
        Dim b = TryCast(r.Json(), JsonObject)
        If b Is Nothing OrElse Str(b, "id") Is Nothing Then Return Fail(400, "id is required")
        If b.Count = 1 Then
            Dim o = OfflineOrders.FirstOrDefault(Function(x) Str(x, "company") = Str(c, "id") AndAlso Str(x, "id") = Str(b, "id") AndAlso Str(x, "status") <> "CANCELED")
            If o Is Nothing Then Return Fail(404, "Offline order not found")
            o("status") = "CANCELED"
            Return Resp.Json(200, o)
        End If
        Dim made = CType(b.DeepClone(), JsonObject)
        made("company") = Str(c, "id")
        made("status") = "REQUESTED"
        OfflineOrders.Add(made)
        Return Resp.Json(201, made)
    End Function

    Private Function List(r As Req) As Resp
        Dim mine = CompaniesOf(r)
        If mine Is Nothing Then Return Fail(401, "Unauthorized")
        Dim q = r.Query
        Dim docs As New JsonArray(Orders.Where(Function(o) mine.Contains(o.Company) AndAlso
            (Not q.ContainsKey("_id") OrElse Str(o.Json, "id") = q("_id")) AndAlso
            (Not q.ContainsKey("status") OrElse Str(o.Json, "status") = q("status")) AndAlso
            (Not q.ContainsKey("stage") OrElse Str(o.Json, "stage") = q("stage"))).Select(Function(o) o.Json.DeepClone()).ToArray())
        Return Resp.Json(200, New JsonObject From {{"total", docs.Count}, {"limit", 50}, {"page", 1}, {"pages", 1}, {"offset", 0}, {"docs", docs}})
    End Function

    Private Function Change(r As Req, action As String) As Resp
        Dim mine = CompaniesOf(r)
        If mine Is Nothing Then Return Fail(401, "Unauthorized")
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id") AndAlso mine.Contains(x.Company))
        If o Is Nothing Then Return Fail(404, "Order not found")
        o.Calls.Add(New JsonObject From {{"action", action}, {"body", r.Body}})
        Dim status = Str(o.Json, "status")
        Dim allowed = If(action = "cancel", status <> "CANCELED", If(action = "ready", status = "ACCEPTED", status = "OPENED"))
        If Not allowed Then Return Fail(409, "Order is " & status)
        Select Case action
            Case "receive" : o.Json("integrated") = True
            Case "accept" : o.Json("status") = "ACCEPTED" : o.Json("stage") = "PREPARING"
            Case "ready" : o.Json("stage") = "READY"
            Case "cancel"
                o.Json("status") = "CANCELED"
                o.Json("cancellation_reason") = "COMPANY"
                o.Json("cancellation_description") = Str(r.Json(), "cancellation_description")
        End Select
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "username") Is Nothing OrElse TypeOf b("companies") IsNot JsonArray Then Return Resp.Err(400, "body must be {""clientId"",""clientSecret"",""username"",""password"",""companies"":[...]}")
        Dim u As New User With {.ClientId = Str(b, "clientId"), .ClientSecret = Str(b, "clientSecret"), .Password = Str(b, "password"), .Companies = b("companies").AsArray().Select(Function(c) c.ToString()).ToList()}
        Users(Str(b, "username")) = u
        For Each c In u.Companies.Where(Function(x) Not Companies.ContainsKey(x))
            Companies(c) = New JsonObject From {{"id", c}, {"is_online", False}, {"delivery_time", 0}, {"pickup_time", 0}}
        Next
        Return Resp.Json(200, New JsonObject From {{"username", Str(b, "username")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim company = r.Query.GetValueOrDefault("company")
        If company Is Nothing OrElse Not Companies.ContainsKey(company) Then Return Resp.Err(400, "?company= must name a registered company")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = NextId.ToString() : NextId += 1
            If Str(json, "code") Is Nothing Then json("code") = "DM" & Str(json, "id")
            If Str(json, "created_at") Is Nothing Then json("created_at") = IsoNow()
            json("status") = "OPENED" : json("stage") = "WAITING_COMPANY" : json("integrated") = False
            Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            Orders.Add(New Order With {.Company = company, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"code", Str(json, "code")}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubCancel(r As Req) As Resp
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "unknown order")
        o.Json("status") = "CANCELED" : o.Json("cancellation_reason") = "CONSUMER"
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim list As New JsonArray
        For Each o In Orders
            list.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"code", Str(o.Json, "code")}, {"status", Str(o.Json, "status")}, {"stage", Str(o.Json, "stage")},
                     {"integrated", o.Json("integrated")?.DeepClone()}, {"calls", o.Calls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"companies", New JsonArray(Companies.Values.Select(Function(c) c.DeepClone()).ToArray())}, {"orders", list},
                         {"offlineOrders", New JsonArray(OfflineOrders.Select(Function(o) o.DeepClone()).ToArray())}})
    End Function
End Class
