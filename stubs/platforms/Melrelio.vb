' Stands in for Melrelio's API, https://api.melrelio.app, with the calls
' Integracao makes: POST /v1/auth/login (form email, password, network), GET
' /v1/order/pending?date[$gte]=yyyy-MM-dd&date[$lte]=yyyy-MM-dd and POST /v1/order/{id}/next,
' both with "Authorization: Bearer" and X-NETWORK-ID.
'
' An order is pending while its last status is "Realizado" and its date falls in the range; next
' adds the following status (Realizado, Em Preparo, Saiu para Entrega, Entregue). Stand-in paths:
'   POST /_stub/credentials {"email","password","network"}  registers a user of a network; other
'        logins are refused.
'   POST /_stub/orders  an order, or a list, as order/pending returns it (the program's
'        Melrelio.Pedido); _id, sequential, network (the first registered), date, created_at and
'        status ([{"name":"Realizado"}]) are made when missing. -> [{"_id","sequential","network"}]
'   GET  /_stub/state  {"users","orders":[{"_id","network","status":[names],"nextCalls":N}]}
Imports System.Text.Json.Nodes

Public Class Melrelio
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"api.melrelio.app"}

    Private Shared ReadOnly Steps As String() = {"Realizado", "Em Preparo", "Saiu para Entrega", "Entregue"}

    Private Class Order
        Public Json As JsonObject
        Public NextCalls As Integer
        Public ReadOnly Property Network As String
            Get
                Return Str(Json, "network")
            End Get
        End Property
        Public ReadOnly Property LastStatus As String
            Get
                Dim st = TryCast(Json("status"), JsonArray)
                Return If(st Is Nothing OrElse st.Count = 0, Nothing, Str(st(st.Count - 1), "name"))
            End Get
        End Property
    End Class

    Private Class State
        Public Users As New Dictionary(Of String, (Password As String, Network As String))
        Public Tokens As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/v1/auth/login", AddressOf Login)
        Map("GET", "/v1/order/pending", AddressOf Pending)
        Map("POST", "/v1/order/{id}/next", AddressOf NextStatus)
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Message(status As Integer, text As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"message", text}})
    End Function

    Private Function Login(r As Req) As Resp
        Dim f = r.Form()
        Dim email = f.GetValueOrDefault("email", "")
        Dim u As (Password As String, Network As String) = Nothing
        If Not S.Users.TryGetValue(email, u) OrElse u.Password <> f.GetValueOrDefault("password") OrElse u.Network <> f.GetValueOrDefault("network") Then
            Return Message(401, "E-mail ou senha inválidos")
        End If
        Dim token = NewSecret()
        S.Tokens(token) = u.Network
        Return Resp.Json(200, New JsonObject From {{"token", token}, {"user", New JsonObject From {{"_id", email}, {"email", email}, {"network", u.Network}, {"is_active", True}}}})
    End Function

    ' The network a bearer token was issued for, when X-NETWORK-ID names it; otherwise Nothing.
    Private Function NetworkOf(r As Req) As String
        Dim t = r.Bearer()
        Dim n As String = Nothing
        If t Is Nothing OrElse Not S.Tokens.TryGetValue(t, n) OrElse n <> r.Headers.GetValueOrDefault("X-NETWORK-ID") Then Return Nothing
        Return n
    End Function

    Private Function Pending(r As Req) As Resp
        Dim network = NetworkOf(r)
        If network Is Nothing Then Return Message(401, "Não autorizado")
        Dim gte = r.Query.GetValueOrDefault("date[$gte]", "")
        Dim lte = r.Query.GetValueOrDefault("date[$lte]", "9999")
        Dim list As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Network = network AndAlso x.LastStatus = Steps(0))
            Dim d = Left(Str(o.Json, "date"), 10)
            If String.CompareOrdinal(d, gte) >= 0 AndAlso String.CompareOrdinal(d, lte) <= 0 Then list.Add(o.Json.DeepClone())
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function NextStatus(r As Req) As Resp
        Dim network = NetworkOf(r)
        If network Is Nothing Then Return Message(401, "Não autorizado")
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Network = network AndAlso Str(x.Json, "_id") = r.Params("id"))
        If o Is Nothing Then Return Message(404, "Pedido não encontrado")
        o.NextCalls += 1
        Dim i = Array.IndexOf(Steps, o.LastStatus)
        If i < 0 OrElse i = Steps.Length - 1 Then Return Message(409, "O pedido não tem próxima etapa")
        CType(o.Json("status"), JsonArray).Add(New JsonObject From {{"_id", NewSecret()}, {"name", Steps(i + 1)}, {"date", IsoNow()}})
        o.Json("updated_at") = IsoNow()
        Return Resp.Json(200, o.Json.DeepClone())
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "email") Is Nothing OrElse Str(b, "password") Is Nothing OrElse Str(b, "network") Is Nothing Then Return Resp.Err(400, "body must be {""email"",""password"",""network""}")
        S.Users(Str(b, "email")) = (Str(b, "password"), Str(b, "network"))
        Return Resp.Json(200, New JsonObject From {{"email", Str(b, "email")}, {"network", Str(b, "network")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "_id") Is Nothing Then json("_id") = NewSecret().Substring(0, 24)
            If Str(json, "sequential") Is Nothing Then json("sequential") = (1001 + S.Orders.Count).ToString()
            If Str(json, "network") Is Nothing Then json("network") = S.Users.Values.Select(Function(u) u.Network).FirstOrDefault()
            If Str(json, "created_at") Is Nothing Then json("created_at") = IsoNow()
            If Str(json, "date") Is Nothing Then json("date") = Str(json, "created_at")
            If json("status") Is Nothing Then json("status") = New JsonArray(New JsonObject From {{"_id", NewSecret()}, {"name", Steps(0)}, {"date", Str(json, "created_at")}})
            S.Orders.RemoveAll(Function(x) Str(x.Json, "_id") = Str(json, "_id"))
            S.Orders.Add(New Order With {.Json = json})
            result.Add(New JsonObject From {{"_id", Str(json, "_id")}, {"sequential", Str(json, "sequential")}, {"network", Str(json, "network")}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            Dim names = CType(o.Json("status"), JsonArray).Select(Function(x) CType(JsonValue.Create(Str(x, "name")), JsonNode)).ToArray()
            orders.Add(New JsonObject From {{"_id", Str(o.Json, "_id")}, {"network", o.Network}, {"status", New JsonArray(names)}, {"nextCalls", o.NextCalls}})
        Next
        Return Resp.Json(200, New JsonObject From {{"users", New JsonArray(S.Users.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
