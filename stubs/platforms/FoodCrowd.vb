' Stands in for FoodCrowd's fulfillment API (the program's Valvonex files),
' https://apimktprod.foodcrowd.com.br/fulfillment, with the calls Integracao makes,
' each with the header api_key: GET order/list, PUT order/confirm/{orderId} and PUT
' order/cancel/{orderId} (body {"cancellationCode","reasonDescriptor"}).
'
' order/list answers the orders that hold a change the integrator has not taken, the JSON array
' followed by ,"statusCode":200 as the program reads it: a new order until it is confirmed or
' cancelled, and again after a change of status on the platform's side. A cancelled order takes no
' confirm. Stand-in paths on this host:
'   POST /_stub/credentials {"apiKey"}  registers a key; other keys are refused.
'   POST /_stub/orders  an order, or a list, as order/list gives it (the program's Valvonex.Pedido);
'        orderId (numeric) and status ("001") are made when missing. -> [{"orderId"}]
'   POST /_stub/orders/{orderId}/status {"status":"005"}  a change on the platform's side.
'   GET  /_stub/state  {"apiKeys","orders":[{"orderId","status","pending","confirmed","cancel"}]}
Imports System.Text.Json.Nodes

Public Class FoodCrowd
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"apimktprod.foodcrowd.com.br"}

    Private Class Order
        Public Json As JsonObject
        Public Pending As Boolean = True
        Public Confirmed As Boolean
        Public Cancel As JsonNode
    End Class

    Private Keys As New HashSet(Of String)
    Private Orders As New List(Of Order)
    Private NextId As Long = Date.UtcNow.Ticks \ 10000000 - 63900000000 + 600000000

    Protected Overrides Sub Reset()
        Keys = New HashSet(Of String)
        Orders = New List(Of Order)
    End Sub

    Public Sub New()
        Map("GET", "/fulfillment/order/list", AddressOf List)
        Map("PUT", "/fulfillment/order/confirm/{orderId}", Function(r) Change(r, True))
        Map("PUT", "/fulfillment/order/cancel/{orderId}", Function(r) Change(r, False))
        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "apiKey", Keys))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{orderId}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Authorized(r As Req) As Boolean
        Return Keys.Contains(If(r.Headers.GetValueOrDefault("api_key"), ""))
    End Function

    Private Shared Function Answer(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"statusCode", status}, {"message", message}})
    End Function

    Private Function List(r As Req) As Resp
        If Not Authorized(r) Then Return Answer(401, "Unauthorized")
        Dim items As New JsonArray(Orders.Where(Function(o) o.Pending).Select(Function(o) o.Json.DeepClone()).ToArray())
        Return New Resp With {.Status = 200, .Body = items.ToJsonString(JsonOut) & ",""statusCode"":200"}
    End Function

    Private Function Change(r As Req, confirm As Boolean) As Resp
        If Not Authorized(r) Then Return Answer(401, "Unauthorized")
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "orderId") = r.Params("orderId"))
        If o Is Nothing Then Return Answer(404, "Pedido não encontrado")
        If confirm Then
            If o.Cancel IsNot Nothing Then Return Answer(409, "Pedido cancelado")
            o.Confirmed = True
        Else
            o.Cancel = If(r.Json(), New JsonObject)
        End If
        o.Pending = False
        Return Answer(200, If(confirm, "Pedido confirmado", "Pedido cancelado"))
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "orderId") Is Nothing Then json("orderId") = (NextId).ToString() : NextId += 1
            If Str(json, "status") Is Nothing Then json("status") = "001"
            Orders.RemoveAll(Function(x) Str(x.Json, "orderId") = Str(json, "orderId"))
            Orders.Add(New Order With {.Json = json})
            result.Add(New JsonObject From {{"orderId", Str(json, "orderId")}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "orderId") = r.Params("orderId"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown orderId, or body not {""status""}")
        o.Json("status") = st
        o.Pending = True
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim list As New JsonArray
        For Each o In Orders
            list.Add(New JsonObject From {{"orderId", Str(o.Json, "orderId")}, {"status", Str(o.Json, "status")}, {"pending", o.Pending},
                     {"confirmed", o.Confirmed}, {"cancel", o.Cancel?.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"apiKeys", New JsonArray(Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", list}})
    End Function
End Class
