' Stands in for Cardápio Web's partner API, https://integracao.cardapioweb.com/api/partner/v1 and
' its sandbox https://integracao.sandbox.cardapioweb.com, with the calls
' Integracao makes, each with header X-API-KEY: GET orders, GET orders/{id}, POST orders/{id}/confirm,
' /cancel {"data":{"cancellation_reason"}}, /ready and /finalize. Both hosts share one state.
'
' GET orders lists the merchant's open orders (waiting_confirmation and confirmed); an order goes
' waiting_confirmation -> confirmed -> ready -> closed, or to canceled (which takes no other change).
' Stand-in paths:
'   POST /_stub/credentials {"api_key"}  registers a merchant's key; other keys are refused.
'   POST /_stub/orders[?api_key=K]  an order, or a list, as orders/{id} returns it (the program's
'        CardapioWeb.DetalhePedido); id, status "waiting_confirmation", created_at and updated_at are
'        made when missing. Without ?api_key= the order goes to the first key. -> [{"id","api_key"}]
'   GET  /_stub/state  {"orders":[{"id","status","calls":[...]}]}
Imports System.Text.Json.Nodes

Public Class CardapioWeb
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"integracao.cardapioweb.com", "integracao.sandbox.cardapioweb.com"}

    Private Class Order
        Public Key As String
        Public Json As JsonObject
        Public Calls As New JsonArray
    End Class

    Private Class State
        Public Keys As New List(Of String)
        Public Orders As New List(Of Order)
        Public NextId As Integer = 4001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    ' The status each call moves an order to, and the statuses it may come from.
    Private Shared ReadOnly Moves As New Dictionary(Of String, (ToStatus As String, From As String())) From {
        {"confirm", ("confirmed", {"waiting_confirmation"})},
        {"cancel", ("canceled", {"waiting_confirmation", "confirmed", "ready"})},
        {"ready", ("ready", {"confirmed"})},
        {"finalize", ("closed", {"ready"})}}

    Public Sub New()
        Map("GET", "/api/partner/v1/orders", AddressOf Orders)
        Map("GET", "/api/partner/v1/orders/{id}", AddressOf Detail)
        Map("POST", "/api/partner/v1/orders/{id}/{action}", AddressOf Move)

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "api_key", S.Keys))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function KeyOf(r As Req) As String
        Dim k = r.Headers.GetValueOrDefault("X-API-KEY", "")
        Return If(S.Keys.Contains(k), k, Nothing)
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"message", "Unauthenticated."}})
    End Function

    Private Function Orders(r As Req) As Resp
        Dim key = KeyOf(r)
        If key Is Nothing Then Return Unauthorized()
        Dim list As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Key = key AndAlso {"waiting_confirmation", "confirmed"}.Contains(Str(x.Json, "status")))
            list.Add(New JsonObject From {{"id", o.Json("id").DeepClone()}, {"status", Str(o.Json, "status")}, {"created_at", Str(o.Json, "created_at")},
                     {"order_type", Str(o.Json, "order_type")}, {"updated_at", Str(o.Json, "updated_at")}, {"order_timing", Str(o.Json, "order_timing")},
                     {"sales_channel", Str(o.Json, "sales_channel")}})
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function Find(r As Req) As Order
        Dim key = KeyOf(r)
        Return S.Orders.FirstOrDefault(Function(x) x.Key = key AndAlso Str(x.Json, "id") = r.Params("id"))
    End Function

    Private Function Detail(r As Req) As Resp
        If KeyOf(r) Is Nothing Then Return Unauthorized()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Pedido não encontrado"}})
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function Move(r As Req) As Resp
        If KeyOf(r) Is Nothing Then Return Unauthorized()
        Dim m As (ToStatus As String, From As String()) = Nothing
        If Not Moves.TryGetValue(r.Params("action"), m) Then Return Resp.Json(404, New JsonObject From {{"message", "Rota não encontrada"}})
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Pedido não encontrado"}})
        o.Calls.Add(New JsonObject From {{"call", r.Params("action")}, {"body", r.Body}})
        If r.Params("action") = "cancel" AndAlso If(Str(r.Json()?("data"), "cancellation_reason"), "").Trim = "" Then
            Return Resp.Json(422, New JsonObject From {{"message", "cancellation_reason é obrigatório"}})
        End If
        If Not m.From.Contains(Str(o.Json, "status")) Then Return Resp.Json(422, New JsonObject From {{"message", "Pedido com status " & Str(o.Json, "status")}})
        o.Json("status") = m.ToStatus
        o.Json("updated_at") = IsoNow()
        If m.ToStatus = "canceled" Then o.Json("cancellation_reason") = Str(r.Json()("data"), "cancellation_reason")
        Return Resp.Empty(204)
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim key = If(r.Query.GetValueOrDefault("api_key"), S.Keys.FirstOrDefault())
        If key Is Nothing OrElse Not S.Keys.Contains(key) Then Return Resp.Err(400, "register the key first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = S.NextId
            S.NextId += 1
            If Str(json, "status") Is Nothing Then json("status") = "waiting_confirmation"
            For Each k In {"created_at", "updated_at"}
                If Str(json, k) Is Nothing Then json(k) = Date.Now.ToString("yyyy-MM-dd'T'HH:mm:ss-03:00")
            Next
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Key = key, .Json = json})
            result.Add(New JsonObject From {{"id", json("id").DeepClone()}, {"api_key", key}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"status", Str(o.Json, "status")}, {"calls", o.Calls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", orders}})
    End Function
End Class
