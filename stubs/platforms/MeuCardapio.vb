' Stands in for Meu Cardápio's API, whose address is the store's
' setting Config.UrlMeuCardapio: point it at http://meucardapio.stand-in (stubs/setup.sh maps the
' name to this machine). The calls Integracao makes: POST api/registre/ (nome, identificador), POST
' api/token/ (client_id, client_secret, grant_type=client_credentials), GET
' api/v1/liste/ultimos/{codigo}?t=N, GET api/v1/pedido/{codigo} and PUT api/v1/pedidos/status
' (codigo, status: emPreparacao, pronto, saiuParaEntrega, entregue, cancelado); form bodies.
'
' Orders are numbered (codigo) per platform; liste/ultimos/{codigo} lists the client's orders from
' that codigo on (the last one seen comes again, so a change to it is seen), oldest first, at most t.
' A cancelled order takes no other status. Stand-in paths:
'   POST /_stub/credentials {"client_id","client_secret"}  registers a client (api/registre/ makes
'        one too); other credentials get no token.
'   POST /_stub/orders[?client_id=C]  an order, or a list, as api/v1/pedido/{codigo} returns its
'        "data" (the program's MeuCardapio.Pedido); codigo (from 5001), status "novo" and horario
'        are made when missing. Without ?client_id= the order goes to the first client. -> [{"codigo","client_id"}]
'   POST /_stub/orders/{codigo}/status {"status":"cancelado"}  a change on the platform's side.
'   GET  /_stub/state  {"clients","orders":[{"codigo","client_id","status","statusCalls":[...]}]}
Imports System.Text.Json.Nodes

Public Class MeuCardapio
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"meucardapio.stand-in"}

    Private Class Order
        Public Client As String
        Public Json As JsonObject
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Clients As New Dictionary(Of String, String)
        Public Tokens As New Dictionary(Of String, String)
        Public Orders As New List(Of Order)
        Public NextCodigo As Integer = 5001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/api/registre", AddressOf Registre)
        Map("POST", "/api/token", AddressOf Token)
        Map("GET", "/api/v1/liste/ultimos/{codigo}", AddressOf Ultimos)
        Map("GET", "/api/v1/pedido/{codigo}", AddressOf Pedido)
        Map("PUT", "/api/v1/pedidos/status", AddressOf Status)

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{codigo}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Answer(ok As Boolean, data As JsonNode, Optional status As Integer = 200) As Resp
        Return Resp.Json(status, New JsonObject From {{"sucesso", ok}, {"data", data}})
    End Function

    Private Function Registre(r As Req) As Resp
        Dim f = r.Form()
        If f.GetValueOrDefault("nome", "").Trim = "" Or f.GetValueOrDefault("identificador", "").Trim = "" Then
            Return Answer(False, New JsonObject From {{"mensagem", "nome e identificador são obrigatórios"}}, 400)
        End If
        Dim id = "mc_" & f("identificador").Trim, secret = NewSecret()
        S.Clients(id) = secret
        Return Answer(True, New JsonObject From {{"clientId", id}, {"clientSecret", secret}, {"dataCriacao", IsoNow()}, {"mensagem", "Loja " & f("nome").Trim & " registrada"}})
    End Function

    Private Function Token(r As Req) As Resp
        Dim f = r.Form()
        Dim id = f.GetValueOrDefault("client_id")
        If f.GetValueOrDefault("grant_type") <> "client_credentials" OrElse id Is Nothing OrElse S.Clients.GetValueOrDefault(id) <> f.GetValueOrDefault("client_secret") Then
            Return Resp.Json(401, New JsonObject From {{"error", "invalid_client"}})
        End If
        Dim t = NewSecret()
        S.Tokens(t) = id
        Return Resp.Json(200, New JsonObject From {{"access_token", t}, {"token_type", "Bearer"}, {"expires_in", 36000}})
    End Function

    Private Function ClientOf(r As Req) As String
        Return S.Tokens.GetValueOrDefault(If(r.Bearer(), ""))
    End Function

    Private Shared Function Unauthorized() As Resp
        Return Resp.Json(401, New JsonObject From {{"sucesso", False}, {"mensagem", "token inválido"}})
    End Function

    Private Function Ultimos(r As Req) As Resp
        Dim client = ClientOf(r)
        If client Is Nothing Then Return Unauthorized()
        Dim from = CInt(r.Params("codigo")), take = CInt(If(r.Query.GetValueOrDefault("t"), "10"))
        Dim list As New JsonArray
        For Each o In S.Orders.Where(Function(x) x.Client = client AndAlso CInt(Str(x.Json, "codigo")) >= from).OrderBy(Function(x) CInt(Str(x.Json, "codigo"))).Take(take)
            list.Add(o.Json.DeepClone())
        Next
        Return Answer(True, New JsonObject From {{"Pedidos", list}, {"codigoUltimo", If(list.Count > 0, Str(list(list.Count - 1), "codigo"), Nothing)}})
    End Function

    Private Function Pedido(r As Req) As Resp
        Dim client = ClientOf(r)
        If client Is Nothing Then Return Unauthorized()
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Client = client AndAlso Str(x.Json, "codigo") = r.Params("codigo"))
        If o Is Nothing Then Return Answer(False, Nothing, 404)
        Return Answer(True, o.Json.DeepClone())
    End Function

    Private Function Status(r As Req) As Resp
        Dim client = ClientOf(r)
        If client Is Nothing Then Return Unauthorized()
        Dim f = r.Form()
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Client = client AndAlso Str(x.Json, "codigo") = f.GetValueOrDefault("codigo"))
        If o Is Nothing Then Return Answer(False, New JsonObject From {{"status", "pedido não encontrado"}}, 404)
        Dim wanted = f.GetValueOrDefault("status", "")
        o.StatusCalls.Add(wanted)
        If Not {"emPreparacao", "pronto", "saiuParaEntrega", "entregue", "cancelado"}.Contains(wanted) Then Return Answer(False, New JsonObject From {{"status", "status inválido"}})
        If Str(o.Json, "status") = "cancelado" Then Return Answer(False, New JsonObject From {{"status", "cancelado"}})
        o.Json("status") = wanted
        Return Answer(True, New JsonObject From {{"status", wanted}})
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim b = r.Json()
        If Str(b, "client_id") Is Nothing OrElse Str(b, "client_secret") Is Nothing Then Return Resp.Err(400, "body must be {""client_id"",""client_secret""}")
        S.Clients(Str(b, "client_id")) = Str(b, "client_secret")
        Return Resp.Json(200, New JsonObject From {{"client_id", Str(b, "client_id")}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim client = If(r.Query.GetValueOrDefault("client_id"), S.Clients.Keys.FirstOrDefault())
        If client Is Nothing OrElse Not S.Clients.ContainsKey(client) Then Return Resp.Err(400, "register the client first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "codigo") Is Nothing Then json("codigo") = S.NextCodigo.ToString()
            S.NextCodigo = Math.Max(S.NextCodigo, CInt(Str(json, "codigo"))) + 1
            If Str(json, "status") Is Nothing Then json("status") = "novo"
            If Str(json, "horario") Is Nothing Then json("horario") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Orders.RemoveAll(Function(x) Str(x.Json, "codigo") = Str(json, "codigo"))
            S.Orders.Add(New Order With {.Client = client, .Json = json})
            result.Add(New JsonObject From {{"codigo", Str(json, "codigo")}, {"client_id", client}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) Str(x.Json, "codigo") = r.Params("codigo"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown codigo, or body not {""status""}")
        o.Json("status") = st
        Return Resp.Json(200, o.Json)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"codigo", Str(o.Json, "codigo")}, {"client_id", o.Client}, {"status", Str(o.Json, "status")}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"clients", New JsonArray(S.Clients.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"orders", orders}})
    End Function
End Class
