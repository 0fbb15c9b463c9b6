' Stands in for Delivery Direto, https://deliverydireto.com.br, with the calls
' Integracao makes, each with the headers X-DeliveryDireto-ID (the store) and
' X-DeliveryDireto-Client-Id: POST /store-api/token {grant_type client_credentials, client_id,
' client_secret}; POST /admin-api/token {grant_type password, client_id, client_secret, username,
' password}; with the admin token as "Authorization: Bearer": GET /admin-api/v1/orders
' (dateStart, dateEnd yyyy-MM-dd, status, limit) and PUT /admin-api/v1/orders/{id}/status
' {"status":"APPROVED"|"IN_TRANSIT"|"DONE"|"CANCELED"}.
'
' Orders are listed by their status and creation day. A cancelled order takes no other status.
' Stand-in paths on this host:
'   POST /_stub/credentials {"storeId","clientId","clientSecret","username","password"}  registers a
'        store's app and admin login; other credentials are refused.
'   POST /_stub/orders[?storeId=S]  an order, or a list, as orders lists it (the program's
'        DeliveryDiretoNovo.order); id (a number), status ("WAITING") and created are made when
'        missing. Without ?storeId= the order goes to the first store registered. -> [{"id","storeId"}]
'   POST /_stub/orders/{id}/status {"status":"CANCELED"}  a change on the platform's side.
'   GET  /_stub/state  {"stores","orders":[{"id","storeId","status","statusCalls":[...]}]}
Imports System.Text.Json.Nodes

Public Class DeliveryDireto
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"deliverydireto.com.br"}

    Private Class Store
        Public ClientId, ClientSecret, Username, Password As String
    End Class

    Private Class Order
        Public StoreId As String
        Public Json As JsonObject
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Stores As New Dictionary(Of String, Store)
        Public Tokens As New Dictionary(Of String, (StoreId As String, Admin As Boolean, Expires As Date))
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/store-api/token", Function(r) Token(r, False))
        Map("POST", "/admin-api/token", Function(r) Token(r, True))
        Map("GET", "/admin-api/v1/orders", AddressOf Orders)
        Map("PUT", "/admin-api/v1/orders/{id}/status", AddressOf Status)
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Fail(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"status", "ERROR"}, {"message", message}})
    End Function

    ' The store the headers name, when its client id comes with it.
    Private Function StoreOf(r As Req) As String
        Dim id = r.Headers.GetValueOrDefault("X-DeliveryDireto-ID")
        Dim st As Store = Nothing
        If id Is Nothing OrElse Not S.Stores.TryGetValue(id, st) OrElse st.ClientId <> r.Headers.GetValueOrDefault("X-DeliveryDireto-Client-Id") Then Return Nothing
        Return id
    End Function

    Private Function Token(r As Req, admin As Boolean) As Resp
        Dim id = StoreOf(r)
        Dim b = r.Json()
        If id Is Nothing Then Return Fail(401, "Loja ou aplicação desconhecida")
        Dim st = S.Stores(id)
        Dim grant = Str(b, "grant_type")
        If grant <> If(admin, "password", "client_credentials") Then Return Fail(400, "grant_type inválido")
        If Str(b, "client_id") <> st.ClientId OrElse Str(b, "client_secret") <> st.ClientSecret Then Return Fail(401, "Credenciais inválidas")
        If admin AndAlso (Str(b, "username") <> st.Username OrElse Str(b, "password") <> st.Password) Then Return Fail(401, "Usuário ou senha inválidos")
        Dim access = NewSecret()
        S.Tokens(access) = (id, admin, Date.UtcNow.AddSeconds(3600))
        Return Resp.Json(200, New JsonObject From {{"token_type", "Bearer"}, {"expires_in", 3600}, {"access_token", access}})
    End Function

    Private Function AdminStore(r As Req) As String
        Dim id = StoreOf(r)
        Dim t = r.Bearer()
        Dim e As (StoreId As String, Admin As Boolean, Expires As Date) = Nothing
        If id Is Nothing OrElse t Is Nothing OrElse Not S.Tokens.TryGetValue(t, e) OrElse Not e.Admin OrElse e.StoreId <> id OrElse e.Expires < Date.UtcNow Then Return Nothing
        Return id
    End Function

    Private Function Orders(r As Req) As Resp
        Dim id = AdminStore(r)
        If id Is Nothing Then Return Fail(401, "Não autorizado")
        Dim d1 = r.Query.GetValueOrDefault("dateStart", "")
        Dim d2 = r.Query.GetValueOrDefault("dateEnd", "9999")
        Dim st = r.Query.GetValueOrDefault("status")
        Dim limit = CInt(r.Query.GetValueOrDefault("limit", "100"))
        Dim list = S.Orders.Where(Function(o) o.StoreId = id AndAlso (st Is Nothing OrElse Str(o.Json, "status") = st) AndAlso
                                      String.CompareOrdinal(Left(Str(o.Json, "created"), 10), d1) >= 0 AndAlso String.CompareOrdinal(Left(Str(o.Json, "created"), 10), d2) <= 0).ToList()
        Dim page As New JsonArray
        For Each o In list.Take(limit)
            page.Add(o.Json.DeepClone())
        Next
        Dim pagination As New JsonObject From {{"currentOffset", "0"}, {"limit", limit.ToString()}, {"totalItems", list.Count.ToString()}}
        Return Resp.Json(200, New JsonObject From {{"status", "SUCCESS"}, {"data", New JsonObject From {{"orders", page}, {"pagination", pagination}}}})
    End Function

    Private Function Status(r As Req) As Resp
        Dim id = AdminStore(r)
        If id Is Nothing Then Return Fail(401, "Não autorizado")
        Dim o = S.Orders.FirstOrDefault(Function(x) x.StoreId = id AndAlso Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Fail(404, "Pedido não encontrado")
        Dim st = Str(r.Json(), "status")
        If Not {"APPROVED", "IN_TRANSIT", "DONE", "CANCELED"}.Contains(st) Then Return Fail(400, "Status inválido")
        o.StatusCalls.Add(st)
        If Str(o.Json, "status") = "CANCELED" Then Return Fail(409, "Pedido cancelado")
        o.Json("status") = st
        Return Resp.Json(200, New JsonObject From {{"status", "SUCCESS"}, {"data", New JsonObject From {{"id", Str(o.Json, "id")}, {"status", st}}}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        Dim keys = {"storeId", "clientId", "clientSecret", "username", "password"}
        If keys.Any(Function(k) Str(b, k) Is Nothing) Then Return Resp.Err(400, "body must be {""storeId"",""clientId"",""clientSecret"",""username"",""password""}")
        S.Stores(Str(b, "storeId")) = New Store With {.ClientId = Str(b, "clientId"), .ClientSecret = Str(b, "clientSecret"), .Username = Str(b, "username"), .Password = Str(b, "password")}
        Return Resp.Json(200, New JsonObject From {{"storeId", Str(b, "storeId")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim id = If(r.Query.GetValueOrDefault("storeId"), S.Stores.Keys.FirstOrDefault())
        If id Is Nothing OrElse Not S.Stores.ContainsKey(id) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = (700001 + S.Orders.Count).ToString()
            If Str(json, "status") Is Nothing Then json("status") = "WAITING"
            If Str(json, "created") Is Nothing Then json("created") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.StoreId = id, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"storeId", id}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown id, or body not {""status""}")
        o.Json("status") = st
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"storeId", o.StoreId}, {"status", Str(o.Json, "status")}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", New JsonArray(S.Stores.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
