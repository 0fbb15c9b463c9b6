' Stands in for Neemo's integration API, https://deliveryapp.neemo.com.br/api/integration/v1/
' with the calls Integracao makes, each with the form field
' token_account: POST order (created_at, status: the account's orders created since then in that
' status), POST order/{id} (one order) and PUT order/{id} (status 1 accepted, 2 finished,
' 3 cancelled, 4 dispatched).
'
' A store has one or more account tokens; an order belongs to the token it was put in under. A
' cancelled order (3) takes no other status. Stand-in paths on this host:
'   POST /_stub/credentials {"token"}  registers an account token; other tokens are refused.
'   POST /_stub/orders[?token=T]  an order, or a list, as "Order" in order/{id}'s reply (the
'        program's NeemoPedido.Order); id, order_number, status ("0") and date are made when
'        missing. Without ?token= the order goes to the first token registered. -> [{"id","token"}]
'   POST /_stub/orders/{id}/status {"status":"3"}  a change on the platform's side.
'   GET  /_stub/state  {"tokens","orders":[{"id","token","status","statusCalls":["1",...]}]}
Imports System.Text.Json.Nodes

Public Class Neemo
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"deliveryapp.neemo.com.br"}

    Private Class Order
        Public Token As String
        Public Json As JsonObject
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Tokens As New List(Of String)
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/api/integration/v1/order", AddressOf List)
        Map("POST", "/api/integration/v1/order/{id}", AddressOf Detail)
        Map("PUT", "/api/integration/v1/order/{id}", AddressOf Status)
        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Reply(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"code", status.ToString()}, {"message", message}})
    End Function

    ' The account of the token_account field, or Nothing.
    Private Function TokenOf(f As Dictionary(Of String, String)) As String
        Dim t = f.GetValueOrDefault("token_account")
        Return If(t IsNot Nothing AndAlso S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Function Find(token As String, id As String) As Order
        Return S.Orders.FirstOrDefault(Function(o) o.Token = token AndAlso Str(o.Json, "id") = id)
    End Function

    Private Function List(r As Req) As Resp
        Dim f = r.Form()
        Dim token = TokenOf(f)
        If token Is Nothing Then Return Reply(401, "Token inválido")
        Dim since = f.GetValueOrDefault("created_at", "")
        Dim st = f.GetValueOrDefault("status")
        Dim orders As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Token = token AndAlso String.CompareOrdinal(Str(x.Json, "date"), since) >= 0 AndAlso (st Is Nothing OrElse Str(x.Json, "status") = st))
            orders.Add(o.Json.DeepClone())
        Next
        Return Resp.Json(200, New JsonObject From {{"code", "200"}, {"Orders", orders}})
    End Function

    Private Function Detail(r As Req) As Resp
        Dim token = TokenOf(r.Form())
        If token Is Nothing Then Return Reply(401, "Token inválido")
        Dim o = Find(token, r.Params("id"))
        If o Is Nothing Then Return Reply(404, "Pedido não encontrado")
        Return Resp.Json(200, New JsonObject From {{"code", "200"}, {"Order", o.Json.DeepClone()}})
    End Function

    Private Function Status(r As Req) As Resp
        Dim f = r.Form()
        Dim token = TokenOf(f)
        If token Is Nothing Then Return Reply(401, "Token inválido")
        Dim o = Find(token, r.Params("id"))
        If o Is Nothing Then Return Reply(404, "Pedido não encontrado")
        Dim st = f.GetValueOrDefault("status")
        If Not {"1", "2", "3", "4"}.Contains(st) Then Return Reply(400, "Status inválido")
        o.StatusCalls.Add(st)
        If Str(o.Json, "status") = "3" AndAlso st <> "3" Then Return Reply(409, "Pedido cancelado")
        o.Json("status") = st
        o.Json("updated_at") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Return Reply(200, "Status alterado")
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim token = If(r.Query.GetValueOrDefault("token"), S.Tokens.FirstOrDefault())
        If token Is Nothing OrElse Not S.Tokens.Contains(token) Then Return Resp.Err(400, "register the token first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = 500001 + S.Orders.Count
            If Str(json, "order_number") Is Nothing Then json("order_number") = Str(json, "id")
            If Str(json, "status") Is Nothing Then json("status") = "0"
            If Str(json, "date") Is Nothing Then json("date") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            If Str(json, "updated_at") Is Nothing Then json("updated_at") = Str(json, "date")
            S.Orders.RemoveAll(Function(x) x.Token = token AndAlso Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Token = token, .Json = json})
            result.Add(New JsonObject From {{"id", json("id").DeepClone()}, {"token", token}})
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
            orders.Add(New JsonObject From {{"id", o.Json("id").DeepClone()}, {"token", o.Token}, {"status", Str(o.Json, "status")}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"tokens", New JsonArray(S.Tokens.Select(Function(t) CType(JsonValue.Create(t), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
