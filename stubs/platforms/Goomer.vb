' Stands in for Goomer's integration API, https://api-integration.goomer.app and its development host
' https://api-integration.goomer.ninja, with the calls Integracao
' makes: POST auth/v1/authorize {"clientId","clientSecret","storeId","integrationToken"} and
' auth/v1/refresh {"refreshToken"} -> {"authToken","refreshToken"}; with header x-api-key: the
' authToken: GET orders/v1.1/list/new and list/cancelled -> {"orders":[ids]}, GET
' orders/v1.1/details/{id}, POST orders/v1.1/update/{id} {"status"}, deny/{id} {"message"},
' cancel/{id}, and POST bills/v1/update (a table's bill). Both hosts share one state.
'
' A new order (status pending) is listed by list/new until the store answers it (update or deny);
' list/cancelled lists the store's orders cancelled on the platform. A refresh token is good for one
' refresh; an authToken lasts a day. Stand-in paths:
'   POST /_stub/credentials {"clientId","clientSecret","storeId"}  registers a client and its store.
'   POST /_stub/orders[?store=S]  an order, or a list, as details/{id} returns it (the program's
'        Goomer.order; operation delivery, takeaway, table, tab, kiosk); id (a uuid), status
'        "pending" and the date-times are made when missing. -> [{"id","store"}]
'   POST /_stub/orders/{id}/cancel  the order cancelled on the platform's side.
'   GET  /_stub/state  {"orders":[{"id","store","status","updates":[...]}],"bills":[...]}
Imports System.Text.Json.Nodes

Public Class Goomer
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"api-integration.goomer.app", "api-integration.goomer.ninja"}

    Private Class Order
        Public Store As String
        Public Json As JsonObject
        Public Updates As New JsonArray
        Public CancelledOnPlatform As Boolean
    End Class

    Private Class State
        Public Clients As New Dictionary(Of String, (Secret As String, Store As String))
        Public Tokens As New Dictionary(Of String, (Store As String, Expires As Date))
        Public Refresh As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
        Public Bills As New JsonArray
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/auth/v1/authorize", AddressOf Authorize)
        Map("POST", "/auth/v1/refresh", AddressOf RefreshToken)
        Map("GET", "/orders/v1.1/list/new", Function(r) List(r, Function(o) Str(o.Json, "status") = "pending"))
        Map("GET", "/orders/v1.1/list/cancelled", Function(r) List(r, Function(o) o.CancelledOnPlatform))
        Map("GET", "/orders/v1.1/details/{id}", AddressOf Details)
        Map("POST", "/orders/v1.1/update/{id}", Function(r) Change(r, "update", Str(r.Json(), "status")))
        Map("POST", "/orders/v1.1/deny/{id}", Function(r) Change(r, "deny", "denied"))
        Map("POST", "/orders/v1.1/cancel/{id}", Function(r) Change(r, "cancel", "canceled"))
        Map("POST", "/bills/v1/update", AddressOf Bill)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/cancel", AddressOf StubCancel)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Issue(store As String) As Resp
        Dim auth = NewSecret(), refresh = NewSecret()
        S.Tokens(auth) = (store, Date.UtcNow.AddDays(1))
        S.Refresh(refresh) = store
        Return Resp.Json(200, New JsonObject From {{"authToken", auth}, {"refreshToken", refresh}})
    End Function

    Private Function Authorize(r As Req) As Resp
        Dim b = r.Json()
        Dim c As (Secret As String, Store As String) = Nothing
        If Not S.Clients.TryGetValue(If(Str(b, "clientId"), ""), c) OrElse c.Secret <> Str(b, "clientSecret") OrElse c.Store <> Str(b, "storeId") Then
            Return Resp.Json(401, New JsonObject From {{"message", "Invalid credentials"}})
        End If
        Return Issue(c.Store)
    End Function

    Private Function RefreshToken(r As Req) As Resp
        Dim t = If(Str(r.Json(), "refreshToken"), "")
        Dim store As String = Nothing
        If Not S.Refresh.TryGetValue(t, store) Then Return Resp.Json(401, New JsonObject From {{"message", "Invalid refresh token"}})
        S.Refresh.Remove(t)
        Return Issue(store)
    End Function

    Private Function StoreOf(r As Req) As String
        Dim entry As (Store As String, Expires As Date) = Nothing
        If Not S.Tokens.TryGetValue(r.Headers.GetValueOrDefault("x-api-key", ""), entry) OrElse entry.Expires < Date.UtcNow Then Return Nothing
        Return entry.Store
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"message", "Unauthorized"}})
    End Function

    Private Function List(r As Req, which As Func(Of Order, Boolean)) As Resp
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Unauthorized()
        Dim ids As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Store = store AndAlso which(x))
            ids.Add(Str(o.Json, "id"))
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", ids}})
    End Function

    Private Function Find(r As Req, store As String) As Order
        Return S.Orders.FirstOrDefault(Function(x) x.Store = store AndAlso Str(x.Json, "id") = r.Params("id"))
    End Function

    Private Function Details(r As Req) As Resp
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Unauthorized()
        Dim o = Find(r, store)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Order not found"}})
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function Change(r As Req, name As String, status As String) As Resp
        Dim store = StoreOf(r)
        If store Is Nothing Then Return Unauthorized()
        Dim o = Find(r, store)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Order not found"}})
        o.Updates.Add(New JsonObject From {{"call", name}, {"body", r.Body}})
        If Not {"accepted", "preparing", "delivering", "finished", "denied", "canceled"}.Contains(status) Then Return Resp.Json(400, New JsonObject From {{"message", "Invalid status"}})
        If {"canceled", "denied", "finished"}.Contains(Str(o.Json, "status")) Then Return Resp.Json(409, New JsonObject From {{"message", "Order is " & Str(o.Json, "status")}})
        o.Json("status") = status
        Return Resp.Json(200, New JsonObject From {{"id", Str(o.Json, "id")}, {"status", status}})
    End Function

    Private Function Bill(r As Req) As Resp
        If StoreOf(r) Is Nothing Then Return Unauthorized()
        Dim b = TryCast(r.Json(), JsonObject)
        If b Is Nothing OrElse Not {"CLOSED", "AVAILABLE", "CONSUMING", "IN_PAYMENT"}.Contains(Str(b, "status")) Then Return Resp.Json(400, New JsonObject From {{"message", "Invalid bill"}})
        S.Bills.Add(b.DeepClone())
        Return Resp.Json(200, New JsonObject From {{"message", "Bill updated"}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "clientId") Is Nothing OrElse Str(b, "clientSecret") Is Nothing OrElse Str(b, "storeId") Is Nothing Then
            Return Resp.Err(400, "body must be {""clientId"",""clientSecret"",""storeId""}")
        End If
        S.Clients(Str(b, "clientId")) = (Str(b, "clientSecret"), Str(b, "storeId"))
        Return Resp.Json(200, New JsonObject From {{"clientId", Str(b, "clientId")}, {"storeId", Str(b, "storeId")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim store = If(r.Query.GetValueOrDefault("store"), S.Clients.Values.Select(Function(c) c.Store).FirstOrDefault())
        If store Is Nothing OrElse Not S.Clients.Values.Any(Function(c) c.Store = store) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = Guid.NewGuid().ToString()
            If Str(json, "status") Is Nothing Then json("status") = "pending"
            For Each k In {"orderDateTime", "deliveryDateTime"}
                If Str(json, k) Is Nothing Then json(k) = Date.Now.ToString("yyyy-MM-dd'T'HH:mm:ss")
            Next
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Store = store, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"store", store}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubCancel(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "unknown order")
        o.Json("status") = "canceled"
        o.CancelledOnPlatform = True
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"store", o.Store}, {"status", Str(o.Json, "status")}, {"updates", o.Updates.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", orders}, {"bills", S.Bills.DeepClone()}})
    End Function
End Class
