' Stands in for aiqfome's partner API "alfredo", https://purple-box.aiqfome.com/alfredo and its
' sandbox http://sandbox-raimundo.aiqfome.com:8889/alfredo, with the calls
' Integracao makes: POST auth/token (Basic client id:secret, body {"username","password"}), POST
' auth/token/refresh (header RefreshToken), GET store, POST store/open and store/close {"store_id"},
' GET orders, GET orders/{id}, POST orders/mark-as-read and orders/mark-as-ready {"order_id"}, GET
' orders/cancelled. Both hosts share one state; the Host header of each recorded call tells them apart.
'
' An account (user and password) owns one store, CLOSED until opened. GET orders lists the account's
' orders not yet read: a new order until mark-as-read, and again once cancelled on the platform
' (is_cancelled true); orders/cancelled lists its cancelled orders not yet read. Stand-in paths:
'   POST /_stub/credentials {"client_id","client_secret","username","password","store_id",
'        "store_name"[,"expires_in"]}  registers the application and an account with its store
'        (tokens last expires_in seconds, 3600 by default); other credentials are refused.
'   POST /_stub/orders?store=ID  an order, or a list, as orders/{id} returns its "data" (the
'        program's AiqFome.DataPedidoDetail); id and created_at are made when missing. -> [{"id","store_id"}]
'   POST /_stub/orders/{id}/cancel  the order cancelled on the platform's side.
'   GET  /_stub/state  {"stores":[{"id","status"}],"orders":[{"id","store_id","read","ready","cancelled"}]}
Imports System.Text
Imports System.Text.Json.Nodes

''' <summary>
''' Keeps one in-memory State per instance, filled through the _stub routes and replaced whole by
''' Reset, while the constructor maps each route to its handler. A bearer token leads to an account
''' through UserOf. Order calls go through Mine, which reads only the orders of that account's store
''' and gives Nothing for a missing or expired token, so the caller answers 401. Token checks the
''' Basic client pair against Clients, then the username and password. Issue records an access token
''' that lasts the account's ExpiresIn, plus a single-use refresh token that RefreshToken removes
''' before issuing a new pair.
''' </summary>
Public Class AiqFome
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"purple-box.aiqfome.com", "sandbox-raimundo.aiqfome.com"}

    Private Class Account
        Public Password, StoreId, StoreName As String
        Public Status As String = "CLOSED"
        Public ExpiresIn As Integer = 3600
    End Class

    Private Class Order
        Public StoreId As String
        Public Json As JsonObject
        Public Read, Ready, Cancelled As Boolean
        Public CancelledAt As String
    End Class

    Private Class State
        Public Clients As New Dictionary(Of String, String)
        Public Accounts As New Dictionary(Of String, Account)
        Public Tokens As New Dictionary(Of String, (User As String, Expires As Date))
        Public Refresh As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/alfredo/auth/token", AddressOf Token)
        Map("POST", "/alfredo/auth/token/refresh", AddressOf RefreshToken)
        Map("GET", "/alfredo/store", AddressOf Store)
        Map("POST", "/alfredo/store/open", Function(r) SetStore(r, "OPEN"))
        Map("POST", "/alfredo/store/close", Function(r) SetStore(r, "CLOSED"))
        Map("GET", "/alfredo/orders", AddressOf Orders)
        Map("GET", "/alfredo/orders/cancelled", AddressOf Cancelled)
        Map("POST", "/alfredo/orders/mark-as-read", Function(r) Mark(r, Sub(o) o.Read = True))
        Map("POST", "/alfredo/orders/mark-as-ready", Function(r) Mark(r, Sub(o) o.Ready = True))
        Map("GET", "/alfredo/orders/{id}", AddressOf Detail)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/cancel", AddressOf StubCancel)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Fail(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"error", New JsonObject From {{"message", message}}}})
    End Function

    Private Function Issue(user As String) As Resp
        Dim access = NewSecret(), refresh = NewSecret(), expires = S.Accounts(user).ExpiresIn
        S.Tokens(access) = (user, Date.UtcNow.AddSeconds(expires))
        S.Refresh(refresh) = user
        Return Resp.Json(200, New JsonObject From {{"data", New JsonObject From {{"access_token", access}, {"expires_in", expires},
            {"refresh_expires_in", 86400}, {"refresh_token", refresh}, {"token_type", "Bearer"}, {"user_token", NewSecret()}}}})
    End Function

    Private Function Token(r As Req) As Resp
        Dim basic = r.Headers.GetValueOrDefault("Authorization", "")
        Dim pair = ""
        Try
            pair = Encoding.UTF8.GetString(Convert.FromBase64String(basic.Substring(6)))
        Catch ex As Exception
        End Try
        Dim i = pair.IndexOf(":"c)
        If Not basic.StartsWith("Basic ") OrElse i < 0 OrElse S.Clients.GetValueOrDefault(pair.Substring(0, i)) <> pair.Substring(i + 1) Then Return Fail(401, "invalid client")
        Dim user = Str(r.Json(), "username")
        If user Is Nothing OrElse Not S.Accounts.ContainsKey(user) OrElse S.Accounts(user).Password <> Str(r.Json(), "password") Then Return Fail(401, "invalid username or password")
        Return Issue(user)
    End Function

    Private Function RefreshToken(r As Req) As Resp
        Dim user As String = Nothing
        If Not S.Refresh.TryGetValue(r.Headers.GetValueOrDefault("RefreshToken", ""), user) Then Return Fail(401, "invalid refresh token")
        S.Refresh.Remove(r.Headers("RefreshToken"))
        Return Issue(user)
    End Function

    ' The account a valid bearer token was issued to, or Nothing.
    Private Function UserOf(r As Req) As String
        Dim t = r.Bearer()
        Dim entry As (User As String, Expires As Date) = Nothing
        If t Is Nothing OrElse Not S.Tokens.TryGetValue(t, entry) OrElse entry.Expires < Date.UtcNow Then Return Nothing
        Return entry.User
    End Function

    Private Function Store(r As Req) As Resp
        Dim user = UserOf(r)
        If user Is Nothing Then Return Fail(401, "Unauthenticated.")
        Dim a = S.Accounts(user)
        Return Resp.Json(200, New JsonObject From {{"data", New JsonArray(New JsonObject From {{"id", a.StoreId}, {"name", a.StoreName},
            {"status", a.Status}, {"city_name", "Maringá"}, {"uf", "PR"}})}})
    End Function

    Private Function SetStore(r As Req, status As String) As Resp
        Dim user = UserOf(r)
        If user Is Nothing Then Return Fail(401, "Unauthenticated.")
        If Str(r.Json(), "store_id") <> S.Accounts(user).StoreId Then Return Fail(404, "store not found")
        S.Accounts(user).Status = status
        Return Resp.Json(200, New JsonObject From {{"data", New JsonObject From {{"id", S.Accounts(user).StoreId}, {"status", status}}}})
    End Function

    Private Function Mine(r As Req) As IEnumerable(Of Order)
        Dim user = UserOf(r)
        If user Is Nothing Then Return Nothing
        Return S.Orders.Where(Function(o) o.StoreId = S.Accounts(user).StoreId)
    End Function

    Private Function Orders(r As Req) As Resp
        Dim list = Mine(r)
        If list Is Nothing Then Return Fail(401, "Unauthenticated.")
        Dim data As New JsonArray
        For Each o In list.Where(Function(x) Not x.Read)
            data.Add(New JsonObject From {{"order_id", Str(o.Json, "id")}, {"created_at", Str(o.Json, "created_at")}, {"is_ready", o.Ready},
                     {"is_read", o.Read}, {"is_cancelled", o.Cancelled}, {"user_name", Str(o.Json("user"), "name")},
                     {"order_is_pickup", o.Json("is_pickup")?.DeepClone()}, {"store_id", o.StoreId}})
        Next
        Return Resp.Json(200, New JsonObject From {{"data", data}})
    End Function

    Private Function Detail(r As Req) As Resp
        Dim list = Mine(r)
        If list Is Nothing Then Return Fail(401, "Unauthenticated.")
        Dim o = list.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Fail(404, "order not found")
        Dim json = CType(o.Json.DeepClone(), JsonObject)
        json("is_read") = o.Read : json("is_ready") = o.Ready : json("is_cancelled") = o.Cancelled
        Return Resp.Json(200, New JsonObject From {{"data", json}})
    End Function

    Private Function Cancelled(r As Req) As Resp
        Dim list = Mine(r)
        If list Is Nothing Then Return Fail(401, "Unauthenticated.")
        Dim data As New JsonArray
        For Each o In list.Where(Function(x) x.Cancelled And Not x.Read)
            data.Add(New JsonObject From {{"order_id", Str(o.Json, "id")}, {"cancelled_at", o.CancelledAt}, {"reason", "Cliente desistiu"}, {"cancelled_by", "user"}})
        Next
        Return Resp.Json(200, New JsonObject From {{"data", data}})
    End Function

    Private Function Mark(r As Req, change As Action(Of Order)) As Resp
        Dim list = Mine(r)
        If list Is Nothing Then Return Fail(401, "Unauthenticated.")
        Dim o = list.FirstOrDefault(Function(x) Str(x.Json, "id") = Str(r.Json(), "order_id"))
        If o Is Nothing Then Return Fail(404, "order not found")
        change(o)
        Return Resp.Json(200, New JsonObject From {{"data", New JsonObject From {{"order_id", Str(o.Json, "id")}, {"is_read", o.Read}, {"is_ready", o.Ready}}}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        For Each k In {"client_id", "client_secret", "username", "password", "store_id"}
            If Str(b, k) Is Nothing Then Return Resp.Err(400, "body needs client_id, client_secret, username, password, store_id")
        Next
        S.Clients(Str(b, "client_id")) = Str(b, "client_secret")
        S.Accounts(Str(b, "username")) = New Account With {.Password = Str(b, "password"), .StoreId = Str(b, "store_id"),
            .StoreName = If(Str(b, "store_name"), "Loja " & Str(b, "store_id")), .ExpiresIn = CInt(If(Str(b, "expires_in"), "3600"))}
        Return Resp.Json(200, New JsonObject From {{"username", Str(b, "username")}, {"store_id", Str(b, "store_id")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim store = r.Query.GetValueOrDefault("store")
        If Not S.Accounts.Values.Any(Function(a) a.StoreId = store) Then Return Resp.Err(400, "?store= must name a registered store")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = (700001 + S.Orders.Count).ToString()
            If Str(json, "created_at") Is Nothing Then json("created_at") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.StoreId = store, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"store_id", store}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubCancel(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "unknown order")
        o.Cancelled = True : o.Read = False : o.CancelledAt = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Return Resp.Json(200, New JsonObject From {{"id", r.Params("id")}, {"cancelled", True}})
    End Function

    Private Function StubState(r As Req) As Resp
        Dim stores As New JsonArray, orders As New JsonArray
        For Each a In S.Accounts.Values
            stores.Add(New JsonObject From {{"id", a.StoreId}, {"status", a.Status}})
        Next
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"store_id", o.StoreId}, {"read", o.Read}, {"ready", o.Ready}, {"cancelled", o.Cancelled}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", stores}, {"orders", orders}})
    End Function
End Class
