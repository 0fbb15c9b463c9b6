' Stands in for Wabiz's delivery API, https://delivery.wabiz.com.br/api/v1/, with the
' calls Integracao makes: POST token (grant_type=password), GET orders/pending and
' POST orders/status (internalKey, newOrderStatus 1-7, sendNotification, additionalMessage,
' isProcessed; 2 accepted, 3 in production, 5 dispatched, 6 finished, 7 cancelled).
'
' An account's orders are listed by orders/pending while they hold a change the integrator has not
' taken: a new order until a status call with isProcessed=true, and again after a change made on
' the platform's side; a cancellation is listed once, as the integrator posts no status for it. A
' cancelled order (7) takes no other status. Stand-in paths on this host:
'   POST /_stub/credentials {"username","password"}  registers (or replaces) an account; other
'        usernames and passwords are refused.
'   POST /_stub/orders[?account=username]  an order, or a list, as orders/pending returns it (the
'        program's Wabiz.Pedido); orderNumber, internalKey and status ("1") are made when missing.
'        Without ?account= the order goes to the first account registered.
'        -> [{"orderNumber","internalKey","account"}]
'   POST /_stub/orders/{orderNumber}/status {"status":"7"}  a change on the platform's side.
'   GET  /_stub/state  {"accounts","orders":[{"orderNumber","internalKey","account","status",
'        "pending","statusCalls":[the form of each orders/status call]}]}
Imports System.Text.Json.Nodes

Public Class Wabiz
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"delivery.wabiz.com.br"}

    Private Class Order
        Public Account As String
        Public Json As JsonObject
        Public Pending As Boolean = True
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Accounts As New Dictionary(Of String, String)
        Public Tokens As New Dictionary(Of String, (Account As String, Expires As Date))
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/api/v1/token", AddressOf Token)
        Map("GET", "/api/v1/orders/pending", AddressOf Pending)
        Map("POST", "/api/v1/orders/status", AddressOf Status)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{orderNumber}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function OAuthError(code As String, description As String) As Resp
        Return Resp.Json(400, New JsonObject From {{"error", code}, {"error_description", description}})
    End Function

    Private Function Token(r As Req) As Resp
        Dim f = r.Form()
        If f.GetValueOrDefault("grant_type") <> "password" Then Return OAuthError("unsupported_grant_type", "grant_type must be password")
        Dim user = f.GetValueOrDefault("username")
        If user Is Nothing OrElse Not S.Accounts.ContainsKey(user) OrElse S.Accounts(user) <> f.GetValueOrDefault("password") Then
            Return OAuthError("invalid_grant", "O nome de usuário ou a senha está incorreto.")
        End If
        Dim access = NewSecret()
        S.Tokens(access) = (user, Date.UtcNow.AddSeconds(86400))
        Return Resp.Json(200, New JsonObject From {{"access_token", access}, {"token_type", "bearer"}, {"expires_in", 86399}})
    End Function

    ' The account a valid bearer token was issued to, or Nothing.
    Private Function AccountOf(r As Req) As String
        Dim t = r.Bearer()
        Dim entry As (Account As String, Expires As Date) = Nothing
        If t Is Nothing OrElse Not S.Tokens.TryGetValue(t, entry) OrElse entry.Expires < Date.UtcNow Then Return Nothing
        Return entry.Account
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"message", "Authorization has been denied for this request."}})
    End Function

    Private Function Pending(r As Req) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Unauthorized()
        Dim list As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Account = account AndAlso x.Pending)
            list.Add(o.Json.DeepClone())
            If Str(o.Json, "status") = "7" Then o.Pending = False
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function Status(r As Req) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Unauthorized()
        Dim f = r.Form()
        Dim key = f.GetValueOrDefault("internalKey")
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Account = account AndAlso Str(x.Json, "internalKey") = key)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"success", False}, {"message", "Pedido não encontrado"}})
        Dim newStatus = f.GetValueOrDefault("newOrderStatus")
        Dim n As Integer
        If Not Integer.TryParse(newStatus, n) OrElse n < 1 OrElse n > 7 Then
            Return Resp.Json(400, New JsonObject From {{"success", False}, {"message", "newOrderStatus inválido"}})
        End If
        Dim call_ As New JsonObject
        For Each kv In f
            call_(kv.Key) = kv.Value
        Next
        o.StatusCalls.Add(call_)
        If Str(o.Json, "status") = "7" AndAlso n <> 7 Then
            Return Resp.Json(409, New JsonObject From {{"success", False}, {"message", "Pedido cancelado"}})
        End If
        o.Json("status") = n.ToString()
        If f.GetValueOrDefault("isProcessed") = "true" Then o.Pending = False
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"message", "Status atualizado"}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim body = r.Json()
        If Str(body, "username") Is Nothing OrElse Str(body, "password") Is Nothing Then Return Resp.Err(400, "body must be {""username"",""password""}")
        S.Accounts(Str(body, "username")) = Str(body, "password")
        Return Resp.Json(200, New JsonObject From {{"username", Str(body, "username")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim account = If(r.Query.GetValueOrDefault("account"), S.Accounts.Keys.FirstOrDefault())
        If account Is Nothing OrElse Not S.Accounts.ContainsKey(account) Then Return Resp.Err(400, "register the account first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "orderNumber") Is Nothing Then json("orderNumber") = 100001 + S.Orders.Count
            If Str(json, "internalKey") Is Nothing Then json("internalKey") = Guid.NewGuid().ToString()
            If Str(json, "status") Is Nothing Then json("status") = "1"
            S.Orders.RemoveAll(Function(x) Str(x.Json, "internalKey") = Str(json, "internalKey"))
            S.Orders.Add(New Order With {.Account = account, .Json = json})
            result.Add(New JsonObject From {{"orderNumber", json("orderNumber").DeepClone()}, {"internalKey", Str(json, "internalKey")}, {"account", account}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "orderNumber") = r.Params("orderNumber"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown orderNumber, or body not {""status""}")
        o.Json("status") = st
        o.Pending = True
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"orderNumber", o.Json("orderNumber").DeepClone()}, {"internalKey", Str(o.Json, "internalKey")}, {"account", o.Account},
                       {"status", Str(o.Json, "status")}, {"pending", o.Pending}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"accounts", New JsonArray(S.Accounts.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
