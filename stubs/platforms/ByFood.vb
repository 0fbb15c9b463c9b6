' Stands in for ByFood's API, https://byfood.com.br/api, which serves both
' ByFood and PedeAgora accounts, with the calls Integracao makes: POST oauth/token.json (JSON body,
' grant_type password), and with that Bearer token GET orders.json, POST orders/{ref}/statuses/
' confirmation.json, GET orders/{ref}/statuses/cancellation and POST orders/{ref}/statuses/
' dispatch.json ({ref}: the order's reference or its id, as the program sends either).
'
' orders.json lists the account's orders until they are confirmed or cancelled. A cancelled order
' takes no other status. Stand-in paths on this host:
'   POST /_stub/credentials {"username","password"}  registers an account; others are refused.
'   POST /_stub/orders?account=username  an order, or a list, as orders.json gives it (the program's
'        ByFood.Pedido); id, reference and shortReference are made when missing. -> [{"id","reference"}]
'   GET  /_stub/state  {"orders":[{"id","reference","account","status","statuses":[...]}]}
Imports System.Text.Json.Nodes

Public Class ByFood
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"byfood.com.br"}

    Private Class Order
        Public Account As String
        Public Json As JsonObject
        Public Status As String = "PLACED"
        Public Statuses As New JsonArray
    End Class

    Private Accounts As New Dictionary(Of String, String)
    Private Tokens As New Dictionary(Of String, String)
    Private Orders As New List(Of Order)
    Private NextRef As Long = Date.UtcNow.Ticks \ 10000000 - 63900000000 + 300000000

    Protected Overrides Sub Reset()
        Accounts.Clear() : Tokens.Clear() : Orders.Clear()
    End Sub

    Public Sub New()
        Map("POST", "/api/oauth/token.json", AddressOf Token)
        Map("GET", "/api/orders.json", AddressOf List)
        Map("POST", "/api/orders/{ref}/statuses/confirmation.json", Function(r) Change(r, "CONFIRMED"))
        Map("GET", "/api/orders/{ref}/statuses/cancellation", Function(r) Change(r, "CANCELLED"))
        Map("POST", "/api/orders/{ref}/statuses/dispatch.json", Function(r) Change(r, "DISPATCHED"))
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Fail(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"success", False}, {"message", message}})
    End Function

    Private Function Token(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "grant_type") <> "password" Then Return Fail(400, "grant_type must be password")
        Dim user = Str(b, "username")
        If user Is Nothing OrElse Not Accounts.ContainsKey(user) OrElse Accounts(user) <> Str(b, "password") Then Return Fail(401, "Usuário ou senha inválidos")
        Dim access = NewSecret()
        Tokens(access) = user
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"token", access}})
    End Function

    Private Function AccountOf(r As Req) As String
        Dim a As String = Nothing
        If r.Bearer() Is Nothing OrElse Not Tokens.TryGetValue(r.Bearer(), a) Then Return Nothing
        Return a
    End Function

    Private Function List(r As Req) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Fail(401, "Token inválido")
        Return Resp.Json(200, New JsonArray(Orders.Where(Function(o) o.Account = account AndAlso o.Status = "PLACED").Select(Function(o) o.Json.DeepClone()).ToArray()))
    End Function

    Private Function Change(r As Req, status As String) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Fail(401, "Token inválido")
        Dim o = Orders.FirstOrDefault(Function(x) x.Account = account AndAlso (Str(x.Json, "reference") = r.Params("ref") OrElse Str(x.Json, "id") = r.Params("ref")))
        If o Is Nothing Then Return Fail(404, "Pedido não encontrado")
        o.Statuses.Add(status)
        If o.Status = "CANCELLED" Then Return Fail(409, "Pedido cancelado")
        o.Status = status
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"status", status}})
    End Function

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "username") Is Nothing OrElse Str(b, "password") Is Nothing Then Return Resp.Err(400, "body must be {""username"",""password""}")
        Accounts(Str(b, "username")) = Str(b, "password")
        Return Resp.Json(200, New JsonObject From {{"username", Str(b, "username")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim account = r.Query.GetValueOrDefault("account")
        If account Is Nothing OrElse Not Accounts.ContainsKey(account) Then Return Resp.Err(400, "?account= must name a registered account")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = Guid.NewGuid().ToString()
            If Str(json, "reference") Is Nothing Then json("reference") = NextRef.ToString() : NextRef += 1
            If Str(json, "shortReference") Is Nothing Then json("shortReference") = Str(json, "reference").Substring(Str(json, "reference").Length - 4)
            If Str(json, "createdAt") Is Nothing Then json("createdAt") = IsoNow()
            Orders.RemoveAll(Function(x) Str(x.Json, "id") = Str(json, "id"))
            Orders.Add(New Order With {.Account = account, .Json = json})
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"reference", Str(json, "reference")}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim list As New JsonArray
        For Each o In Orders
            list.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"reference", Str(o.Json, "reference")}, {"account", o.Account}, {"status", o.Status}, {"statuses", o.Statuses.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"orders", list}})
    End Function
End Class
