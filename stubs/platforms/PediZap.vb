' Stands in for PediZap's order API, whose address is a store setting:
' Config.URL2RS for the first account and URL2RS1 for the second; point them at
' http://pedizap.stand-in and http://pedizap2.stand-in (stubs/setup.sh maps the names to this
' machine). The calls Integracao makes, the account's token as the whole Authorization header:
' GET api/pedido?status=2|3, GET api/pedido/{id}, and PUT api/pedido/{id} with the new status as a
' form (status=N) or as the bare body (N): 4 accepted, 3 not accepted or cancelled, 5 dispatched,
' 6 finished. Lists and detail come as {"totalRegistros","Pedidos":{"pedido":[...]}}.
'
' Each host is one store's account. An order is listed under its status; a cancelled one (3) is
' listed until a 6 acknowledges it (it stays cancelled) and takes no other status. Stand-in paths:
'   POST /_stub/credentials {"token"}  the token of the account of the host it is sent to; other
'        tokens, or another host's, get 401.
'   POST /_stub/orders  an order, or a list, as api/pedido/{id} returns it (the program's
'        PediZap.pedido), for the account of this host; id (from 7001), status "2" and created are
'        made when missing. -> [{"id","host"}]
'   POST /_stub/orders/{id}/status {"status":"3"}  a change on the platform's side.
'   GET  /_stub/state  {"accounts":{host:token},"orders":[{"id","host","status","acknowledged","statusCalls"}]}
Imports System.Text.Json.Nodes

Public Class PediZap
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"pedizap.stand-in", "pedizap2.stand-in"}

    Private Class Order
        Public Host As String
        Public Json As JsonObject
        Public Acknowledged As Boolean
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Accounts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Orders As New List(Of Order)
        Public NextId As Integer = 7001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/api/pedido", AddressOf List)
        Map("GET", "/api/pedido/{id}", AddressOf Detail)
        Map("PUT", "/api/pedido/{id}", AddressOf Status)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Authorized(r As Req) As Boolean
        Dim token As String = Nothing
        Return r.Headers.TryGetValue("Authorization", token) AndAlso S.Accounts.GetValueOrDefault(r.Host) = token
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"erro", "Token inválido"}})
    End Function

    Private Shared Function Page(orders As IEnumerable(Of Order)) As Resp
        Dim list As New JsonArray(orders.Select(Function(o) o.Json.DeepClone()).ToArray())
        Return Resp.Json(200, New JsonObject From {{"totalRegistros", list.Count}, {"Pedidos", New JsonObject From {{"pedido", list}}}})
    End Function

    Private Function Find(r As Req) As Order
        Return S.Orders.FirstOrDefault(Function(x) x.Host.Equals(r.Host, StringComparison.OrdinalIgnoreCase) AndAlso Str(x.Json, "id") = r.Params("id"))
    End Function

    Private Function List(r As Req) As Resp
        If Not Authorized(r) Then Return Unauthorized()
        Dim st = r.Query.GetValueOrDefault("status")
        Return Page(S.Orders.Where(Function(x) x.Host.Equals(r.Host, StringComparison.OrdinalIgnoreCase) AndAlso Str(x.Json, "status") = st AndAlso Not x.Acknowledged))
    End Function

    Private Function Detail(r As Req) As Resp
        If Not Authorized(r) Then Return Unauthorized()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"erro", "Pedido não encontrado"}})
        Return Page({o})
    End Function

    Private Function Status(r As Req) As Resp
        If Not Authorized(r) Then Return Unauthorized()
        Dim o = Find(r)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"erro", "Pedido não encontrado"}})
        Dim wanted = If(r.Body.Contains("="), r.Form().GetValueOrDefault("status", ""), r.Body.Trim())
        o.StatusCalls.Add(wanted)
        If Not {"3", "4", "5", "6"}.Contains(wanted) Then Return Resp.Json(400, New JsonObject From {{"erro", "status inválido"}})
        If Str(o.Json, "status") = "3" Then
            If wanted <> "6" Then Return Resp.Json(409, New JsonObject From {{"erro", "Pedido cancelado"}})
            o.Acknowledged = True
        Else
            o.Json("status") = wanted
        End If
        Return Resp.Json(200, New JsonObject From {{"id", Str(o.Json, "id")}, {"status", Str(o.Json, "status")}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim token = Str(r.Json(), "token")
        If token Is Nothing Then Return Resp.Err(400, "body must be {""token""}")
        S.Accounts(r.Host) = token
        Return Resp.Json(200, New JsonObject From {{"host", r.Host}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        If Not S.Accounts.ContainsKey(r.Host) Then Return Resp.Err(400, "register this host's account first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = S.NextId.ToString()
            S.NextId += 1
            If Str(json, "status") Is Nothing Then json("status") = "2"
            If Str(json, "created") Is Nothing Then json("created") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Orders.RemoveAll(Function(x) x.Host.Equals(r.Host, StringComparison.OrdinalIgnoreCase) AndAlso Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Host = r.Host, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"host", r.Host}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = Find(r)
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown id on this host, or body not {""status""}")
        o.Json("status") = st
        o.Acknowledged = False
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim accounts As New JsonObject
        For Each a In S.Accounts
            accounts(a.Key) = a.Value
        Next
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"host", o.Host}, {"status", Str(o.Json, "status")},
                       {"acknowledged", o.Acknowledged}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"accounts", accounts}, {"orders", orders}})
    End Function
End Class
