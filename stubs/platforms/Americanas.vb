' Stands in for Americanas Delivery's merchant API (Packk), https://merchant.api.packk.com.br and
' its sandbox https://plataforma.guaxinim.packk.com.br, with the calls
' Integracao makes: POST oauth/token (JSON client_credentials), PUT api/v2/stores/{s}/open and
' /close, GET api/v2/stores/{s}/orders, GET .../orders/{id}, POST .../orders/{id}/approve
' {"time"}, /cancel {"reason_id"} and /ready {"vehicle_type_for_delivery"}. Both hosts share one
' state; the Host header of each recorded call tells them apart.
'
' A client reaches the stores registered with it; a store is closed until opened. The orders list
' holds the store's new orders (status R) until approved (A) or cancelled (C); ready makes D.
' Stand-in paths:
'   POST /_stub/credentials {"client_id","client_secret","store_id"}  registers a client and its
'        store; other credentials get no token.
'   POST /_stub/orders[?store=S]  an order, or a list, as orders/{id} returns it (the program's
'        Americanas.Order); id, status "R" and created_at are made when missing. Without ?store= the
'        order goes to the first store. -> [{"id","store_id"}]
'   GET  /_stub/state  {"stores":[{"id","open"}],"orders":[{"id","store_id","status","calls":[...]}]}
Imports System.Text.Json.Nodes

''' <summary>
''' Holds one in-memory State per instance, replaced whole by Reset, with the registered clients,
''' each store's open flag, the issued tokens and the orders. StoreOf lets a call through only when
''' the bearer token's client was registered with the path's {s} store, so any store route answers
''' 401 otherwise, and Find then looks the order up within that store. Change records every approve,
''' cancel and ready call with its body before checking status, so a call refused on a cancelled
''' order still shows in /_stub/state, while an accepted call overwrites status with A, C or D.
''' </summary>
Public Class Americanas
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"merchant.api.packk.com.br", "plataforma.guaxinim.packk.com.br"}

    Private Class Order
        Public Store As String
        Public Json As JsonObject
        Public Calls As New JsonArray
    End Class

    Private Class State
        Public Clients As New Dictionary(Of String, (Secret As String, Store As String))
        Public Open As New Dictionary(Of String, Boolean)
        Public Tokens As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
        Public NextId As Integer = 300001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/oauth/token", AddressOf Token)
        Map("PUT", "/api/v2/stores/{s}/open", Function(r) SetOpen(r, True))
        Map("PUT", "/api/v2/stores/{s}/close", Function(r) SetOpen(r, False))
        Map("GET", "/api/v2/stores/{s}/orders", AddressOf Orders)
        Map("GET", "/api/v2/stores/{s}/orders/{id}", AddressOf Detail)
        Map("POST", "/api/v2/stores/{s}/orders/{id}/approve", Function(r) Change(r, "approve", "A"))
        Map("POST", "/api/v2/stores/{s}/orders/{id}/cancel", Function(r) Change(r, "cancel", "C"))
        Map("POST", "/api/v2/stores/{s}/orders/{id}/ready", Function(r) Change(r, "ready", "D"))

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Token(r As Req) As Resp
        Dim b = r.Json()
        Dim c As (Secret As String, Store As String) = Nothing
        If Str(b, "grant_type") <> "client_credentials" OrElse Not S.Clients.TryGetValue(If(Str(b, "client_id"), ""), c) OrElse c.Secret <> Str(b, "client_secret") Then
            Return Resp.Json(401, New JsonObject From {{"error", "invalid_client"}, {"message", "Client authentication failed"}})
        End If
        Dim t = NewSecret()
        S.Tokens(t) = Str(b, "client_id")
        Return Resp.Json(200, New JsonObject From {{"token_type", "Bearer"}, {"expires_in", 31536000}, {"access_token", t}})
    End Function

    ' The store of the path when the bearer token reaches it, or Nothing.
    Private Function StoreOf(r As Req) As String
        Dim client = S.Tokens.GetValueOrDefault(If(r.Bearer(), ""))
        If client Is Nothing OrElse S.Clients(client).Store <> r.Params("s") Then Return Nothing
        Return r.Params("s")
    End Function

    Private Shared Function Unauthenticated() As Resp
        Return Resp.Json(401, New JsonObject From {{"message", "Unauthenticated."}})
    End Function

    Private Function SetOpen(r As Req, open As Boolean) As Resp
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Unauthenticated()
        S.Open(store) = open
        Return Resp.Json(200, New JsonObject From {{"id", store}, {"is_open", open}})
    End Function

    Private Function Orders(r As Req) As Resp
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Unauthenticated()
        Dim list As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Store = store AndAlso Str(x.Json, "status") = "R")
            list.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"amount", Str(o.Json, "amount")}, {"store_id", store}, {"status", "R"},
                     {"type", Str(o.Json, "type_order")}, {"payment_method", Str(o.Json, "payment_method")},
                     {"delivery_method", Str(o.Json, "delivery_method")}, {"created_at", Str(o.Json, "created_at")}})
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function Find(r As Req) As Order
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Nothing
        Return S.Orders.FirstOrDefault(Function(x) x.Store = store AndAlso Str(x.Json, "id") = r.Params("id"))
    End Function

    Private Function Detail(r As Req) As Resp
        If StoreOf(r) Is Nothing Then Return Unauthenticated()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Pedido não encontrado"}})
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function Change(r As Req, name As String, status As String) As Resp
        If StoreOf(r) Is Nothing Then Return Unauthenticated()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Pedido não encontrado"}})
        o.Calls.Add(New JsonObject From {{"call", name}, {"body", r.Body}})
        If Str(o.Json, "status") = "C" Then Return Resp.Json(422, New JsonObject From {{"message", "Pedido cancelado"}})
        o.Json("status") = status
        Return Resp.Json(200, New JsonObject From {{"message", "OK"}, {"order", New JsonObject From {{"id", Str(o.Json, "id")}, {"amount", Str(o.Json, "amount")}, {"status", status}}}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "client_id") Is Nothing OrElse Str(b, "client_secret") Is Nothing OrElse Str(b, "store_id") Is Nothing Then
            Return Resp.Err(400, "body must be {""client_id"",""client_secret"",""store_id""}")
        End If
        S.Clients(Str(b, "client_id")) = (Str(b, "client_secret"), Str(b, "store_id"))
        If Not S.Open.ContainsKey(Str(b, "store_id")) Then S.Open(Str(b, "store_id")) = False
        Return Resp.Json(200, New JsonObject From {{"client_id", Str(b, "client_id")}, {"store_id", Str(b, "store_id")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim store = If(r.Query.GetValueOrDefault("store"), S.Open.Keys.FirstOrDefault())
        If store Is Nothing OrElse Not S.Open.ContainsKey(store) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = S.NextId.ToString()
            S.NextId += 1
            If Str(json, "status") Is Nothing Then json("status") = "R"
            If Str(json, "created_at") Is Nothing Then json("created_at") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            json("store_id") = store
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Store = store, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"store_id", store}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim stores As New JsonArray, orders As New JsonArray
        For Each kv In S.Open
            stores.Add(New JsonObject From {{"id", kv.Key}, {"open", kv.Value}})
        Next
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"store_id", o.Store}, {"status", Str(o.Json, "status")}, {"calls", o.Calls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", stores}, {"orders", orders}})
    End Function
End Class
