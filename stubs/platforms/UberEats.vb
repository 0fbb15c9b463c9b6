' Stands in for Uber Eats, https://login.uber.com/oauth/v2/token and https://api.uber.com
' with the calls Integracao makes: POST oauth/v2/token (client_id, client_secret,
' grant_type=client_credentials and scope in the query string), GET v1/eats/stores/{store}/
' created-orders and /canceled-orders, GET v2/eats/order/{id}, POST v1/eats/orders/{id}/
' accept_pos_order and /deny_pos_order (body {"reason"}).
'
' A store's created-orders lists its orders in state CREATED (until accepted or denied), its
' canceled-orders those cancelled on the platform. Stand-in paths on login.uber.com and api.uber.com:
'   POST /_stub/credentials {"clientId","clientSecret","stores":["id",...]}  registers a client and
'        the stores it may reach; other clients are refused.
'   POST /_stub/orders?store=S  an order, or a list, as v2/eats/order/{id} returns it (the program's
'        UberEats.Order); id is made when missing, current_state is set to CREATED. -> [{"id","store"}]
'   POST /_stub/orders/{id}/cancel  the order is cancelled on the platform (CANCELED).
'   GET  /_stub/state  {"orders":[{"id","store","current_state","reasons":[bodies of accept/deny]}]}
Imports System.Text.Json.Nodes

Public Class UberEats
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"login.uber.com", "api.uber.com"}

    Private Class Order
        Public Store As String
        Public Json As JsonObject
        Public Reasons As New JsonArray
    End Class

    Private Clients As New Dictionary(Of String, (Secret As String, Stores As List(Of String)))
    Private Tokens As New Dictionary(Of String, String)
    Private Orders As New List(Of Order)

    Protected Overrides Sub Reset()
        Clients.Clear() : Tokens.Clear() : Orders.Clear()
    End Sub

    Public Sub New()
        Map("POST", "/oauth/v2/token", AddressOf Token)
        Map("GET", "/v1/eats/stores/{store}/created-orders", Function(r) StoreOrders(r, "CREATED"))
        Map("GET", "/v1/eats/stores/{store}/canceled-orders", Function(r) StoreOrders(r, "CANCELED"))
        Map("GET", "/v2/eats/order/{id}", AddressOf Details)
        Map("POST", "/v1/eats/orders/{id}/accept_pos_order", Function(r) Answer(r, "ACCEPTED"))
        Map("POST", "/v1/eats/orders/{id}/deny_pos_order", Function(r) Answer(r, "DENIED"))
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/cancel", AddressOf StubCancel)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Token(r As Req) As Resp
        Dim id = r.Query.GetValueOrDefault("client_id")
        Dim c As (Secret As String, Stores As List(Of String)) = Nothing
        If r.Query.GetValueOrDefault("grant_type") <> "client_credentials" Then Return Resp.Json(400, New JsonObject From {{"error", "unsupported_grant_type"}})
        If id Is Nothing OrElse Not Clients.TryGetValue(id, c) OrElse c.Secret <> r.Query.GetValueOrDefault("client_secret") Then
            Return Resp.Json(401, New JsonObject From {{"error", "invalid_client"}})
        End If
        Dim access = NewSecret()
        Tokens(access) = id
        Return Resp.Json(200, New JsonObject From {{"access_token", access}, {"token_type", "Bearer"}, {"expires_in", 2592000}, {"scope", r.Query.GetValueOrDefault("scope")}})
    End Function

    ' The stores of the client a valid bearer token was issued to, or Nothing.
    Private Function StoresOf(r As Req) As List(Of String)
        Dim id As String = Nothing
        If r.Bearer() Is Nothing OrElse Not Tokens.TryGetValue(r.Bearer(), id) Then Return Nothing
        Return Clients(id).Stores
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"code", "unauthorized"}, {"message", "Invalid OAuth 2.0 credentials provided."}})
    End Function

    Private Function Find(r As Req) As Order
        Dim stores = StoresOf(r)
        Return Orders.FirstOrDefault(Function(o) Str(o.Json, "id") = r.Params("id") AndAlso stores.Contains(o.Store))
    End Function

    Private Function StoreOrders(r As Req, state As String) As Resp
        Dim stores = StoresOf(r)
        If stores Is Nothing Then Return Unauthorized()
        If Not stores.Contains(r.Params("store")) Then Return Resp.Json(404, New JsonObject From {{"code", "not_found"}, {"message", "store not found"}})
        Dim list As New JsonArray
        For Each o In Orders.Where(Function(x) x.Store = r.Params("store") AndAlso Str(x.Json, "current_state") = state)
            list.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"current_state", state}, {"placed_at", Str(o.Json, "placed_at")}})
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", list}})
    End Function

    Private Function Details(r As Req) As Resp
        If StoresOf(r) Is Nothing Then Return Unauthorized()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"code", "not_found"}, {"message", "order not found"}})
        Return Resp.Json(200, o.Json)
    End Function

    Private Function Answer(r As Req, state As String) As Resp
        If StoresOf(r) Is Nothing Then Return Unauthorized()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"code", "not_found"}, {"message", "order not found"}})
        o.Reasons.Add(New JsonObject From {{"state", state}, {"body", r.Body}})
        ' An accepted order can still be denied: that is how the program cancels it ("Cancelar").
        If Str(o.Json, "current_state") <> "CREATED" AndAlso Not (state = "DENIED" AndAlso Str(o.Json, "current_state") = "ACCEPTED") Then Return Resp.Json(409, New JsonObject From {{"code", "conflict"}, {"message", "order is " & Str(o.Json, "current_state")}})
        o.Json("current_state") = state
        Return Resp.Empty(204)
    End Function

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "clientId") Is Nothing OrElse Str(b, "clientSecret") Is Nothing OrElse TypeOf b("stores") IsNot JsonArray Then Return Resp.Err(400, "body must be {""clientId"",""clientSecret"",""stores"":[...]}")
        Clients(Str(b, "clientId")) = (Str(b, "clientSecret"), b("stores").AsArray().Select(Function(s) s.ToString()).ToList())
        Return Resp.Json(200, New JsonObject From {{"clientId", Str(b, "clientId")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim store = r.Query.GetValueOrDefault("store")
        If store Is Nothing Then Return Resp.Err(400, "?store= is required")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = Guid.NewGuid().ToString()
            If Str(json, "placed_at") Is Nothing Then json("placed_at") = IsoNow()
            json("current_state") = "CREATED"
            Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            Orders.Add(New Order With {.Store = store, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"store", store}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubCancel(r As Req) As Resp
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "unknown order")
        o.Json("current_state") = "CANCELED"
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim list As New JsonArray
        For Each o In Orders
            list.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"store", o.Store}, {"current_state", Str(o.Json, "current_state")}, {"reasons", o.Reasons.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", list}})
    End Function
End Class
