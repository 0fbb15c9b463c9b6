' Stands in for Rappi's restaurant integration API in its two environments:
' production (token from https://rests-integrations.auth0.com, API at
' https://services.rappi.com.br) and development (rests-integrations-dev.auth0.com,
' microservices.dev.rappi.com), each with its own credentials, tokens and orders. The calls
' Integracao makes: POST oauth/token (form client_id, client_secret, audience,
' grant_type=client_credentials); under api/v2/restaurants-integrations-public-api, with
' "x-authorization: Bearer TOKEN": GET orders (header storeId), PUT orders/{id}/take/, GET
' orders/{id}/events, PUT orders/{id}/reject, POST orders/{id}/ready-for-pickup.
'
' orders lists the store's orders still waiting (SENT) until taken or rejected. Each order keeps its
' events (SENT, TAKEN, REJECTED, READY_FOR_PICKUP and those put in); a cancelled or rejected order
' takes no other call. Stand-in paths, on either host of an environment:
'   POST /_stub/credentials {"client_id","client_secret","audience","store_id"}  registers a client
'        and its store in this host's environment.
'   POST /_stub/orders[?store=S]  an order, or a list, as orders returns it (the program's
'        Rappi.Pedido); order_detail.order_id and created_at are made when missing. Without
'        ?store= it goes to the environment's first store. -> [{"order_id","store"}]
'   POST /_stub/orders/{id}/events {"event":"CANCEL_BY_USER"}  an event on the platform's side; a
'        CANCEL... event cancels the order.
'   GET  /_stub/state  {"clients","orders":[{"order_id","store","state","events":[...]}]}
Imports System.Text.Json.Nodes

Public Class Rappi
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"rests-integrations.auth0.com", "services.rappi.com.br", "rests-integrations-dev.auth0.com", "microservices.dev.rappi.com"}

    Private Const Api As String = "/api/v2/restaurants-integrations-public-api"

    Private Class Order
        Public Store As String
        Public Json As JsonObject
        Public State As String = "SENT"
        Public Events As New JsonArray
    End Class

    Private Class Env
        Public Clients As New Dictionary(Of String, (Secret As String, Audience As String, Store As String))
        Public Tokens As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
    End Class

    Private Envs As New Dictionary(Of String, Env)

    Protected Overrides Sub Reset()
        Envs = New Dictionary(Of String, Env)
    End Sub

    Public Sub New()
        Map("POST", "/oauth/token", AddressOf Token)
        Map("GET", Api & "/orders", AddressOf Orders)
        Map("PUT", Api & "/orders/{id}/take", Function(r) Change(r, "take"))
        Map("PUT", Api & "/orders/{id}/reject", Function(r) Change(r, "reject"))
        Map("POST", Api & "/orders/{id}/ready-for-pickup", Function(r) Change(r, "ready-for-pickup"))
        Map("GET", Api & "/orders/{id}/events", AddressOf Events)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{id}/events", AddressOf StubEvent)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    ' The environment of the host the request came to.
    Private Function EnvOf(r As Req) As Env
        Dim name = If(r.Host.Contains("dev"), "dev", "prod")
        If Not Envs.ContainsKey(name) Then Envs(name) = New Env
        Return Envs(name)
    End Function

    Private Shared Sub AddEvent(o As Order, name As String)
        o.Events.Add(New JsonObject From {{"event", name}, {"event_time", IsoNow()}})
    End Sub

    Private Function Token(r As Req) As Resp
        Dim e = EnvOf(r), f = r.Form()
        Dim c As (Secret As String, Audience As String, Store As String) = Nothing
        If f.GetValueOrDefault("grant_type") <> "client_credentials" OrElse Not e.Clients.TryGetValue(f.GetValueOrDefault("client_id", ""), c) OrElse
           c.Secret <> f.GetValueOrDefault("client_secret") OrElse c.Audience <> f.GetValueOrDefault("audience") Then
            Return Resp.Json(401, New JsonObject From {{"error", "access_denied"}, {"error_description", "Unauthorized"}})
        End If
        Dim t = NewSecret()
        e.Tokens(t) = f("client_id")
        Return Resp.Json(200, New JsonObject From {{"access_token", t}, {"scope", "orders"}, {"expires_in", 86400}, {"token_type", "Bearer"}})
    End Function

    ' The client of a valid "x-authorization: Bearer TOKEN", or Nothing.
    Private Function ClientOf(r As Req, e As Env) As String
        Dim a As String = Nothing
        If Not r.Headers.TryGetValue("x-authorization", a) OrElse Not a.StartsWith("Bearer ") Then Return Nothing
        Return e.Tokens.GetValueOrDefault(a.Substring(7).Trim())
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"message", "Invalid token"}})
    End Function

    Private Function Orders(r As Req) As Resp
        Dim e = EnvOf(r), client = ClientOf(r, e)
        If client Is Nothing Then Return Unauthorized()
        Dim store = r.Headers.GetValueOrDefault("storeId")
        If store <> e.Clients(client).Store Then Return Resp.Json(403, New JsonObject From {{"message", "Store not allowed"}})
        Return Resp.Json(200, New JsonArray(e.Orders.Where(Function(x) x.Store = store AndAlso x.State = "SENT").Select(Function(x) x.Json.DeepClone()).ToArray()))
    End Function

    Private Function Find(r As Req, e As Env, client As String) As Order
        Return e.Orders.FirstOrDefault(Function(x) x.Store = e.Clients(client).Store AndAlso Str(x.Json("order_detail"), "order_id") = r.Params("id"))
    End Function

    Private Function Change(r As Req, action As String) As Resp
        Dim e = EnvOf(r), client = ClientOf(r, e)
        If client Is Nothing Then Return Unauthorized()
        Dim o = Find(r, e, client)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Order not found"}})
        If o.State = "CANCELED" OrElse o.State = "REJECTED" OrElse (action = "take" AndAlso o.State <> "SENT") Then
            Return Resp.Json(409, New JsonObject From {{"message", "Order is " & o.State}})
        End If
        o.State = If(action = "take", "TAKEN", If(action = "reject", "REJECTED", "READY_FOR_PICKUP"))
        AddEvent(o, o.State)
        Return Resp.Empty(200)
    End Function

    Private Function Events(r As Req) As Resp
        Dim e = EnvOf(r), client = ClientOf(r, e)
        If client Is Nothing Then Return Unauthorized()
        Dim o = Find(r, e, client)
        If o Is Nothing Then Return Resp.Json(404, New JsonObject From {{"message", "Order not found"}})
        Return Resp.Json(200, o.Events.DeepClone())
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If {"client_id", "client_secret", "audience", "store_id"}.Any(Function(k) Str(b, k) Is Nothing) Then Return Resp.Err(400, "body must be {""client_id"",""client_secret"",""audience"",""store_id""}")
        EnvOf(r).Clients(Str(b, "client_id")) = (Str(b, "client_secret"), Str(b, "audience"), Str(b, "store_id"))
        Return Resp.Json(200, New JsonObject From {{"client_id", Str(b, "client_id")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim e = EnvOf(r)
        Dim store = If(r.Query.GetValueOrDefault("store"), e.Clients.Values.Select(Function(c) c.Store).FirstOrDefault())
        If store Is Nothing Then Return Resp.Err(400, "register a client and its store first (POST /_stub/credentials)")
        Dim body = r.Json()
        Dim items = Itens(body)
        If items.Any(Function(x) TypeOf x IsNot JsonObject OrElse TypeOf x("order_detail") IsNot JsonObject) Then Return Resp.Err(400, "body must be an order (with order_detail) or a list of them")
        Dim result As New JsonArray
        For Each item As JsonObject In items
            Dim json = CType(item.DeepClone(), JsonObject), detail = CType(json("order_detail"), JsonObject)
            If Str(detail, "order_id") Is Nothing Then detail("order_id") = (900000 + e.Orders.Count + 1).ToString()
            If Str(detail, "created_at") Is Nothing Then detail("created_at") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            e.Orders.RemoveAll(Function(x) Str(x.Json("order_detail"), "order_id") = Str(detail, "order_id"))
            Dim o As New Order With {.Store = store, .Json = json}
            AddEvent(o, "SENT")
            e.Orders.Add(o)
            result.Add(New JsonObject From {{"order_id", Str(detail, "order_id")}, {"store", store}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubEvent(r As Req) As Resp
        Dim o = EnvOf(r).Orders.FirstOrDefault(Function(x) Str(x.Json("order_detail"), "order_id") = r.Params("id"))
        Dim name = Str(r.Json(), "event")
        If o Is Nothing OrElse name Is Nothing Then Return Resp.Err(400, "unknown order_id, or body not {""event""}")
        AddEvent(o, name)
        If name.StartsWith("CANCEL") Then o.State = "CANCELED"
        Return Resp.Json(200, o.Events.DeepClone())
    End Function

    Private Function StubState(r As Req) As Resp
        Dim e = EnvOf(r)
        Dim orders As New JsonArray
        For Each o In e.Orders
            orders.Add(New JsonObject From {{"order_id", Str(o.Json("order_detail"), "order_id")}, {"store", o.Store}, {"state", o.State}, {"events", o.Events.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"clients", New JsonArray(e.Clients.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
