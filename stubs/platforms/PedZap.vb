' Stands in for PedZap's API, https://www.deeliv.app/apiv1, with the
' calls Integracao makes, the store's token in the Auth-Token header: GET pedidos/{status}/{page},
' GET pedido_completo/{id}, POST pedidos_status/{id} (the answer to a new order: ACE accepted, REJ
' refused) and PUT pedidos_status/{id} (later changes: REJ, PRE, LOC, ENT), both with the JSON body
' {"ped_status","ent_id"}.
'
' pedidos/{status}/{page} lists 50 a page of the store's orders in that status; PEN (pending) also
' lists the orders the customer gave up (DES), as the store must still learn of them. Only a new
' (PEN) order takes the POST answer; a refused (REJ) or given-up (DES) order takes no other status.
' Stand-in paths on this host:
'   POST /_stub/credentials {"token"}  registers (or replaces) a store's token; others get 401.
'   POST /_stub/orders[?token=T]  an order, or a list, as pedido_completo returns it (the
'        program's PedZap.PedidoCompleto); ped_id, ped_status "PEN" and ped_datacadastral are made
'        when missing. Without ?token= it goes to the first store. -> [{"ped_id","token"}]
'   POST /_stub/orders/{id}/status {"ped_status":"DES"}  a change on the platform's side.
'   GET  /_stub/state  {"stores","orders":[{"ped_id","ped_status","statusCalls":[...]}]}
Imports System.Text.Json.Nodes

Public Class PedZap
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"www.deeliv.app"}

    Private Class Order
        Public Token As String
        Public Json As JsonObject
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Tokens As New List(Of String)
        Public Orders As New List(Of Order)
        Public NextId As Integer = 3001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/apiv1/pedidos/{status}/{page}", AddressOf List)
        Map("GET", "/apiv1/pedido_completo/{id}", AddressOf Detail)
        Map("POST", "/apiv1/pedidos_status/{id}", Function(r) Status(r, True))
        Map("PUT", "/apiv1/pedidos_status/{id}", Function(r) Status(r, False))

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function TokenOf(r As Req) As String
        Dim t = r.Headers.GetValueOrDefault("Auth-Token")
        Return If(t IsNot Nothing AndAlso S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"erro", "Auth-Token inválido"}})
    End Function

    Private Function List(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Unauthorized()
        Dim st = r.Params("status"), page As Integer
        If Not Integer.TryParse(r.Params("page"), page) Then Return Resp.Json(400, New JsonObject From {{"erro", "página inválida"}})
        Dim found = S.Orders.Where(Function(x) x.Token = token AndAlso (Str(x.Json, "ped_status") = st OrElse (st = "PEN" AndAlso Str(x.Json, "ped_status") = "DES")))
        Return Resp.Json(200, New JsonArray(found.Skip(page * 50).Take(50).Select(Function(x) x.Json.DeepClone()).ToArray()))
    End Function

    Private Function Find(r As Req, token As String) As Order
        Return S.Orders.FirstOrDefault(Function(x) x.Token = token AndAlso Str(x.Json, "ped_id") = r.Params("id"))
    End Function

    Private Function Detail(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Unauthorized()
        Dim o = Find(r, token)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"erro", "Pedido não encontrado"}})
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function Status(r As Req, answer As Boolean) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Unauthorized()
        Dim o = Find(r, token)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"erro", "Pedido não encontrado"}})
        Dim wanted = Str(r.Json(), "ped_status")
        o.StatusCalls.Add(r.Method & " " & wanted)
        Dim allowed = If(answer, {"ACE", "REJ"}, {"REJ", "PRE", "LOC", "ENT"})
        If Not allowed.Contains(wanted) Then Return Resp.Json(400, New JsonObject From {{"erro", "status inválido"}})
        Dim now = Str(o.Json, "ped_status")
        If now = "REJ" OrElse now = "DES" OrElse (answer <> (now = "PEN")) Then Return Resp.Json(409, New JsonObject From {{"erro", "Pedido em " & now}})
        o.Json("ped_status") = wanted
        Return Resp.Json(200, New JsonObject From {{"ped_id", Str(o.Json, "ped_id")}, {"ped_status", wanted}})
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim token = If(r.Query.GetValueOrDefault("token"), S.Tokens.FirstOrDefault())
        If token Is Nothing OrElse Not S.Tokens.Contains(token) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "ped_id") Is Nothing Then json("ped_id") = S.NextId.ToString()
            S.NextId += 1
            If Str(json, "ped_status") Is Nothing Then json("ped_status") = "PEN"
            If Str(json, "ped_datacadastral") Is Nothing Then json("ped_datacadastral") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Orders.RemoveAll(Function(x) Str(x.Json, "ped_id") = Str(json, "ped_id"))
            S.Orders.Add(New Order With {.Token = token, .Json = json})
            result.Add(New JsonObject From {{"ped_id", Str(json, "ped_id")}, {"token", token}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "ped_id") = r.Params("id"))
        Dim st = Str(r.Json(), "ped_status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown ped_id, or body not {""ped_status""}")
        o.Json("ped_status") = st
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"ped_id", Str(o.Json, "ped_id")}, {"ped_status", Str(o.Json, "ped_status")}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", S.Tokens.Count}, {"orders", orders}})
    End Function
End Class
