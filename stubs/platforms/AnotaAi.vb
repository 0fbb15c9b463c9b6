' Stands in for Anota Aí's partner API, https://api-parceiros.anota.ai/partnerauth, with the
' calls Integracao makes, the store's token as the whole Authorization
' header: GET ping/list, GET ping/get/{id}, POST order/accept/{id}, order/ready/{id},
' order/finalize/{id} and order/cancel/{id} (the reason as the body).
'
' ping/list lists the orders holding a change the integrator has not seen: a new order (check 0)
' until accepted or cancelled, an order cancelled on the platform (check 6) until finalize
' acknowledges it. accept makes check 1, ready 2, finalize 3, cancel 4; a cancelled order (4 or 6)
' takes no other call but that finalize. Stand-in paths on this host:
'   POST /_stub/credentials {"token"}  registers (or replaces) a store's token; others get 401.
'   POST /_stub/orders[?token=T]  an order, or a list, as ping/get returns it in "info" (the
'        program's AnotaAi.infoPedido); id, check "0" and createdAt are made when missing. Without
'        ?token= the order goes to the first store registered. -> [{"id","token"}]
'   POST /_stub/orders/{id}/status {"check":"6"}  a change on the platform's side.
'   GET  /_stub/state  {"stores","orders":[{"id","check","seen","calls":["accept",...]}]}
Imports System.Text.Json.Nodes

Public Class AnotaAi
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"api-parceiros.anota.ai"}

    Private Class Order
        Public Token As String
        Public Json As JsonObject
        Public Seen As Boolean
        Public Calls As New JsonArray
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
        Map("GET", "/partnerauth/ping/list", AddressOf PingList)
        Map("GET", "/partnerauth/ping/get/{id}", AddressOf PingGet)
        Map("POST", "/partnerauth/order/{action}/{id}", AddressOf Action)

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function TokenOf(r As Req) As String
        Dim t As String = Nothing
        If r.Headers.TryGetValue("Authorization", t) AndAlso S.Tokens.Contains(t) Then Return t
        Return Nothing
    End Function

    Private Shared Function Answer(status As Integer, ok As Boolean, info As JsonNode) As Resp
        Return Resp.Json(status, New JsonObject From {{"success", ok}, {"info", info}})
    End Function

    Private Function Find(r As Req, token As String) As Order
        Return S.Orders.FirstOrDefault(Function(x) x.Token = token AndAlso Str(x.Json, "id") = r.Params("id"))
    End Function

    Private Function PingList(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Answer(401, False, "Unauthorized")
        Dim docs As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Token = token AndAlso Not x.Seen)
            docs.Add(New JsonObject From {{"_id", Str(o.Json, "id")}, {"check", CInt(Str(o.Json, "check"))}})
        Next
        Return Answer(200, True, New JsonObject From {{"docs", docs}, {"count", docs.Count}, {"limit", 100}, {"currentpage", 1}})
    End Function

    Private Function PingGet(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Answer(401, False, "Unauthorized")
        Dim o = Find(r, token)
        If o Is Nothing Then Return Answer(404, False, "Pedido não encontrado")
        Return Answer(200, True, o.Json.DeepClone())
    End Function

    Private Function Action(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Answer(401, False, "Unauthorized")
        Dim o = Find(r, token)
        If o Is Nothing Then Return Answer(404, False, "Pedido não encontrado")
        Dim act = r.Params("action")
        Dim checks As New Dictionary(Of String, String) From {{"accept", "1"}, {"ready", "2"}, {"finalize", "3"}, {"cancel", "4"}}
        If Not checks.ContainsKey(act) Then Return Answer(404, False, "Rota inexistente")
        o.Calls.Add(act)
        Dim check = Str(o.Json, "check")
        If check = "6" AndAlso act = "finalize" Then
            o.Seen = True
        ElseIf check = "4" OrElse check = "6" Then
            Return Answer(409, False, "Pedido cancelado")
        Else
            o.Json("check") = checks(act)
            o.Seen = True
        End If
        Return Answer(200, True, New JsonObject From {{"_id", Str(o.Json, "id")}, {"check", CInt(Str(o.Json, "check"))}})
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim token = If(r.Query.GetValueOrDefault("token"), S.Tokens.FirstOrDefault())
        If token Is Nothing OrElse Not S.Tokens.Contains(token) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = Guid.NewGuid().ToString("N").Substring(0, 24)
            If Str(json, "check") Is Nothing Then json("check") = 0
            If Str(json, "createdAt") Is Nothing Then json("createdAt") = IsoNow()
            S.Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            S.Orders.Add(New Order With {.Token = token, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"token", token}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "id") = r.Params("id"))
        Dim check = Str(r.Json(), "check")
        If o Is Nothing OrElse check Is Nothing Then Return Resp.Err(400, "unknown id, or body not {""check""}")
        o.Json("check") = CInt(check)
        o.Seen = False
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"check", Str(o.Json, "check")}, {"seen", o.Seen}, {"calls", o.Calls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", S.Tokens.Count}, {"orders", orders}})
    End Function
End Class
