' Stands in for Foody Delivery's courier logistics API, https://app.foodydelivery.com/rest/1.2
' with the calls Integracao makes, the store's token as the whole
' Authorization header: POST orders (a delivery to carry, JSON as the program's FoodyDelivery.Pedido;
' answers it with its uid), PUT orders/{uid} (the delivery changed; only while open or ready) and
' GET orders/{uid}. Errors come as {"errorCode"}: E19 bad token, E17 a required field missing, E20
' no such uid, E22 no longer open/ready.
'
' The courier's side moves an order on: open, ready, dispatched, ongoing, delivered, cancelled.
' Stand-in paths on this host:
'   POST /_stub/credentials {"token"}  registers (or replaces) a store's token.
'   POST /_stub/orders/{uid}/status {"status":"dispatched","courier":{"courierName",...}}  the
'        courier takes the order (courier optional).
'   GET  /_stub/state  {"stores","orders":[{"uid","id","status","sent":[each body received]}]}
Imports System.Text.Json.Nodes

Public Class FoodyDelivery
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"app.foodydelivery.com"}

    Private Class Order
        Public Token As String
        Public Json As JsonObject
        Public Sent As New JsonArray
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
        Map("POST", "/rest/1.2/orders", AddressOf Create)
        Map("PUT", "/rest/1.2/orders/{uid}", AddressOf Update)
        Map("GET", "/rest/1.2/orders/{uid}", AddressOf Read)

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders/{uid}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Fail(status As Integer, code As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"errorCode", code}})
    End Function

    Private Function TokenOf(r As Req) As String
        Dim t = r.Headers.GetValueOrDefault("Authorization")
        Return If(t IsNot Nothing AndAlso S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Function Find(r As Req, token As String) As Order
        Return S.Orders.FirstOrDefault(Function(x) x.Token = token AndAlso Str(x.Json, "uid") = r.Params("uid"))
    End Function

    ' The body's fields over the order's; Nothing when a required field is missing.
    Private Shared Function Merge(target As JsonObject, body As JsonObject) As JsonObject
        If body Is Nothing OrElse Str(body, "id") Is Nothing OrElse Str(body("deliveryPoint"), "address") Is Nothing OrElse Str(body("customer"), "customerName") Is Nothing Then Return Nothing
        For Each kv In body.ToList()
            If kv.Key <> "uid" AndAlso kv.Key <> "status" Then target(kv.Key) = kv.Value?.DeepClone()
        Next
        target("updateDate") = IsoNow()
        Return target
    End Function

    Private Function Create(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Fail(401, "E19")
        Dim body = TryCast(r.Json(), JsonObject)
        Dim json = Merge(New JsonObject From {{"uid", Guid.NewGuid().ToString("N")}, {"status", "open"}, {"creationDate", IsoNow()}}, body)
        If json Is Nothing Then Return Fail(400, "E17")
        Dim o As New Order With {.Token = token, .Json = json}
        o.Sent.Add(body.DeepClone())
        S.Orders.Add(o)
        Return Resp.Json(200, json.DeepClone())
    End Function

    Private Function Update(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Fail(401, "E19")
        Dim o = Find(r, token)
        If o Is Nothing Then Return Fail(401, "E20")
        If Str(o.Json, "status") <> "open" AndAlso Str(o.Json, "status") <> "ready" Then Return Fail(400, "E22")
        Dim body = TryCast(r.Json(), JsonObject)
        If Merge(CType(o.Json.DeepClone(), JsonObject), body) Is Nothing Then Return Fail(400, "E17")
        Merge(o.Json, body)
        o.Sent.Add(body.DeepClone())
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function Read(r As Req) As Resp
        Dim token = TokenOf(r)
        If token Is Nothing Then Return Fail(401, "E19")
        Dim o = Find(r, token)
        If o Is Nothing Then Return Fail(401, "E20")
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    ' ---- stand-in paths

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "uid") = r.Params("uid"))
        Dim b = r.Json()
        If o Is Nothing OrElse Str(b, "status") Is Nothing Then Return Resp.Err(400, "unknown uid, or body not {""status""}")
        o.Json("status") = Str(b, "status")
        If b("courier") IsNot Nothing Then o.Json("courier") = b("courier").DeepClone()
        If Str(b, "status") = "dispatched" Then o.Json("despatchDate") = IsoNow()
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"uid", Str(o.Json, "uid")}, {"id", Str(o.Json, "id")}, {"status", Str(o.Json, "status")}, {"sent", o.Sent.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", S.Tokens.Count}, {"orders", orders}})
    End Function
End Class
