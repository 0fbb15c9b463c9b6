' Stands in for UaiRango's API, https://www.uairango.com/api2, with
' the calls Integracao makes: GET status, POST login ({"token"}), and with the login's Bearer token
' POST auth/estabelecimento/vincular/{tokenEstabelecimento}, GET auth/estabelecimentos, GET
' auth/pedidos/{idEstabelecimento}, GET auth/pedido/{cod}, POST auth/pedido/confirma/{cod},
' /cancela/{cod} and /notifica/{cod}.
'
' An account (its token) owns establishments, each with its own token; linking one makes its orders
' reachable, and linking it again answers 400 "Token já cadastrada.". auth/pedidos lists the
' establishment's orders with their status (pendente, confirmado, cancelado, saiu para entrega).
' Stand-in paths on this host:
'   POST /_stub/credentials {"token","establishments":[{"id_estabelecimento","nome","token"}]}
'        registers an account; other tokens are refused at login.
'   POST /_stub/orders?estabelecimento=ID  an order, or a list, as auth/pedido/{cod} returns it (the
'        program's UaiRango.Pedido); cod_pedido (numeric) is made when missing, status "pendente".
'        -> [{"cod_pedido","id_estabelecimento"}]
'   POST /_stub/orders/{cod}/status {"status":"cancelado"}  a change on the platform's side.
'   GET  /_stub/state  {"linked":[ids],"orders":[{"cod_pedido","id_estabelecimento","status","calls":[]}]}
Imports System.Text.Json.Nodes

Public Class UaiRango
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"www.uairango.com"}

    Private Class Estab
        Public Account, Id, Nome, Token As String
        Public Linked As Boolean
    End Class

    Private Class Order
        Public Estab As String
        Public Json As JsonObject
        Public Calls As New JsonArray
    End Class

    Private Accounts As New HashSet(Of String)
    Private Estabs As New List(Of Estab)
    Private Logins As New Dictionary(Of String, String)
    Private Orders As New List(Of Order)
    Private NextCod As Long = Date.UtcNow.Ticks \ 10000000 - 63900000000 + 900000000

    Protected Overrides Sub Reset()
        Accounts.Clear() : Estabs.Clear() : Logins.Clear() : Orders.Clear()
    End Sub

    Public Sub New()
        Map("GET", "/api2/status", Function(r) Resp.Json(200, New JsonObject From {{"active", True}}))
        Map("POST", "/api2/login", AddressOf Login)
        Map("POST", "/api2/auth/estabelecimento/vincular/{token}", AddressOf Link)
        Map("GET", "/api2/auth/estabelecimentos", AddressOf Establishments)
        Map("GET", "/api2/auth/pedidos/{id}", AddressOf List)
        Map("GET", "/api2/auth/pedido/{cod}", AddressOf Details)
        Map("POST", "/api2/auth/pedido/confirma/{cod}", Function(r) Change(r, "confirmado"))
        Map("POST", "/api2/auth/pedido/cancela/{cod}", Function(r) Change(r, "cancelado"))
        Map("POST", "/api2/auth/pedido/notifica/{cod}", Function(r) Change(r, "saiu para entrega"))
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{cod}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Fail(status As Integer, message As String) As Resp
        Return Resp.Json(status, New JsonObject From {{"success", False}, {"message", message}})
    End Function

    Private Function Login(r As Req) As Resp
        Dim token = Str(r.Json(), "token")
        If token Is Nothing OrElse Not Accounts.Contains(token) Then Return Fail(401, "Token inválido.")
        Dim access = NewSecret()
        Logins(access) = token
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"token", access}})
    End Function

    ' The account of a valid login token, or Nothing.
    Private Function AccountOf(r As Req) As String
        Dim a As String = Nothing
        If r.Bearer() Is Nothing OrElse Not Logins.TryGetValue(r.Bearer(), a) Then Return Nothing
        Return a
    End Function

    Private Function Link(r As Req) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Fail(401, "Não autorizado.")
        Dim e = Estabs.FirstOrDefault(Function(x) x.Account = account AndAlso x.Token = r.Params("token"))
        If e Is Nothing Then Return Fail(400, "Token inválida.")
        If e.Linked Then Return Fail(400, "Token já cadastrada.")
        e.Linked = True
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"message", "Estabelecimento vinculado."}, {"id_estabelecimento", e.Id}})
    End Function

    Private Function Establishments(r As Req) As Resp
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Fail(401, "Não autorizado.")
        Return Resp.Json(200, New JsonArray(Estabs.Where(Function(e) e.Account = account AndAlso e.Linked).Select(Function(e) CType(New JsonObject From {{"id_estabelecimento", e.Id}, {"nome", e.Nome}}, JsonNode)).ToArray()))
    End Function

    ' The linked establishments the login's account reaches.
    Private Function Reach(r As Req) As List(Of String)
        Dim account = AccountOf(r)
        If account Is Nothing Then Return Nothing
        Return Estabs.Where(Function(e) e.Account = account AndAlso e.Linked).Select(Function(e) e.Id).ToList()
    End Function

    Private Function List(r As Req) As Resp
        Dim ids = Reach(r)
        If ids Is Nothing Then Return Fail(401, "Não autorizado.")
        If Not ids.Contains(r.Params("id")) Then Return Fail(403, "Estabelecimento não vinculado.")
        Dim keys = {"id_estabelecimento", "cod_pedido", "data", "cupom", "tipo_entrega", "categoria_pagamento", "forma_pagamento", "troco", "valor_total", "observacao", "taxa_entrega", "nome_taxa_entrega", "status"}
        Dim found As New JsonArray
        For Each o In Orders.Where(Function(x) x.Estab = r.Params("id"))
            Dim head As New JsonObject
            For Each k In keys.Where(Function(x) o.Json.ContainsKey(x))
                head(k) = o.Json(k)?.DeepClone()
            Next
            found.Add(head)
        Next
        Return Resp.Json(200, found)
    End Function

    Private Function Find(r As Req) As Order
        Dim ids = Reach(r)
        Return Orders.FirstOrDefault(Function(o) Str(o.Json, "cod_pedido") = r.Params("cod") AndAlso ids.Contains(o.Estab))
    End Function

    Private Function Details(r As Req) As Resp
        If Reach(r) Is Nothing Then Return Fail(401, "Não autorizado.")
        Dim o = Find(r)
        If o Is Nothing Then Return Fail(404, "Pedido não encontrado.")
        Return Resp.Json(200, o.Json)
    End Function

    Private Function Change(r As Req, status As String) As Resp
        If Reach(r) Is Nothing Then Return Fail(401, "Não autorizado.")
        Dim o = Find(r)
        If o Is Nothing Then Return Fail(404, "Pedido não encontrado.")
        o.Calls.Add(r.Path.Split("/"c)(4))
        If Str(o.Json("status"), "status") = "cancelado" Then Return Fail(400, "Pedido cancelado.")
        o.Json("status") = New JsonObject From {{"status", status}}
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"message", "Status alterado."}})
    End Function

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "token") Is Nothing OrElse TypeOf b("establishments") IsNot JsonArray Then Return Resp.Err(400, "body must be {""token"",""establishments"":[...]}")
        Accounts.Add(Str(b, "token"))
        Estabs.RemoveAll(Function(e) e.Account = Str(b, "token"))
        For Each e In b("establishments").AsArray()
            Estabs.Add(New Estab With {.Account = Str(b, "token"), .Id = Str(e, "id_estabelecimento"), .Nome = Str(e, "nome"), .Token = Str(e, "token")})
        Next
        Return Resp.Json(200, New JsonObject From {{"token", Str(b, "token")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim estab = r.Query.GetValueOrDefault("estabelecimento")
        If estab Is Nothing OrElse Not Estabs.Any(Function(e) e.Id = estab) Then Return Resp.Err(400, "?estabelecimento= must name a registered establishment")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "cod_pedido") Is Nothing Then json("cod_pedido") = NextCod.ToString() : NextCod += 1
            json("id_estabelecimento") = estab
            json("status") = New JsonObject From {{"status", "pendente"}}
            Orders.RemoveAll(Function(x) Str(x.Json, "cod_pedido") = Str(json, "cod_pedido"))
            Orders.Add(New Order With {.Estab = estab, .Json = json})
            result.Add(New JsonObject From {{"cod_pedido", Str(json, "cod_pedido")}, {"id_estabelecimento", estab}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = Orders.FirstOrDefault(Function(x) Str(x.Json, "cod_pedido") = r.Params("cod"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown cod_pedido, or body not {""status""}")
        o.Json("status") = New JsonObject From {{"status", st}}
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim list As New JsonArray
        For Each o In Orders
            list.Add(New JsonObject From {{"cod_pedido", Str(o.Json, "cod_pedido")}, {"id_estabelecimento", o.Estab}, {"status", Str(o.Json("status"), "status")}, {"calls", o.Calls.DeepClone()}})
        Next
        Dim linked As New JsonArray(Estabs.Where(Function(e) e.Linked).Select(Function(e) CType(JsonValue.Create(e.Id), JsonNode)).ToArray())
        Return Resp.Json(200, New JsonObject From {{"linked", linked}, {"orders", list}})
    End Function
End Class
