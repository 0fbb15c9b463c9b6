' Stands in for the JimiRobo table-ordering robot's local service, whose address is
' the store's setting Config.IpPortaJimiRobo: point it at http://jimirobo.stand-in (stubs/setup.sh
' maps the name to this machine). The calls Integracao makes, each with ?token=: GET
' robo/v3/buscapedidos (the tabs' items ordered at the tables, each handed out once), PUT
' robo/v3/fechapedidos&Comanda=NNNN (a tab closed in the point of sale), GET and POST
' thirdpartycontroller/v3/produto (the robot's catalogue; POST one product) and DELETE
' thirdpartycontroller/v2/produto&codigoProdutoErp=. Answers are {"ok","msg",...}.
' Stand-in paths:
'   POST /_stub/credentials {"token"}  registers the robot's token; other tokens are refused.
'   POST /_stub/orders  an item ordered at a table, or a list, as buscapedidos returns it (the
'        program's JimiRobo.Pedido: codProdutoErp, quantidade, valorTotal, comanda); data and hora
'        are made when missing. -> the items kept
'   GET  /_stub/state  {"waiting","handedOut","closedTabs","catalogue"}
Imports System.Text.Json.Nodes

Public Class JimiRobo
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"jimirobo.stand-in"}

    Private Class State
        Public Tokens As New HashSet(Of String)
        Public Waiting As New JsonArray
        Public HandedOut As New JsonArray
        Public ClosedTabs As New JsonArray
        Public Catalogue As New List(Of JsonObject)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/robo/v3/buscapedidos", AddressOf BuscaPedidos)
        Map("PUT", "/robo/v3/fechapedidos", AddressOf FechaPedidos)
        Map("GET", "/thirdpartycontroller/v3/produto", AddressOf Produtos)
        Map("POST", "/thirdpartycontroller/v3/produto", AddressOf NovoProduto)
        Map("DELETE", "/thirdpartycontroller/v2/produto", AddressOf ExcluiProduto)

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Answer(status As Integer, ok As Boolean, msg As String, Optional name As String = Nothing, Optional value As JsonNode = Nothing) As Resp
        Dim o As New JsonObject From {{"ok", ok}, {"msg", msg}}
        If name IsNot Nothing Then o(name) = value
        Return Resp.Json(status, o)
    End Function

    Private Function Allowed(r As Req) As Boolean
        Return S.Tokens.Contains(r.Query.GetValueOrDefault("token", ""))
    End Function

    Private Function BuscaPedidos(r As Req) As Resp
        If Not Allowed(r) Then Return Answer(401, False, "token inválido")
        Dim list = S.Waiting
        S.Waiting = New JsonArray
        For Each p In list
            S.HandedOut.Add(p.DeepClone())
        Next
        Return Answer(200, True, "", "pedidos", list)
    End Function

    Private Function FechaPedidos(r As Req) As Resp
        If Not Allowed(r) Then Return Answer(401, False, "token inválido")
        Dim comanda = r.Query.GetValueOrDefault("Comanda", "")
        If comanda.Trim = "" Then Return Answer(400, False, "Comanda obrigatória")
        S.ClosedTabs.Add(comanda)
        Return Answer(200, True, "Comanda " & comanda & " fechada")
    End Function

    Private Function Produtos(r As Req) As Resp
        If Not Allowed(r) Then Return Answer(401, False, "token inválido")
        Return Answer(200, True, "", "ret", New JsonArray(S.Catalogue.Select(Function(p) p.DeepClone()).ToArray()))
    End Function

    Private Function NovoProduto(r As Req) As Resp
        If Not Allowed(r) Then Return Answer(401, False, "token inválido")
        Dim p = TryCast(r.Json(), JsonObject)
        If p Is Nothing OrElse If(Str(p, "codigoProdutoErp"), "").Trim = "" Then Return Answer(400, False, "codigoProdutoErp obrigatório")
        S.Catalogue.RemoveAll(Function(x) Str(x, "codigoProdutoErp") = Str(p, "codigoProdutoErp"))
        S.Catalogue.Add(CType(p.DeepClone(), JsonObject))
        Return Answer(200, True, "Produto gravado")
    End Function

    Private Function ExcluiProduto(r As Req) As Resp
        If Not Allowed(r) Then Return Answer(401, False, "token inválido")
        Dim codigo = r.Query.GetValueOrDefault("codigoProdutoErp", "")
        If S.Catalogue.RemoveAll(Function(x) Str(x, "codigoProdutoErp") = codigo) = 0 Then Return Answer(404, False, "Produto não encontrado")
        Return Answer(200, True, "Produto excluído")
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an item object or a list of them")
        Dim result As New JsonArray
        For Each p As JsonObject In lista
            If Str(p, "data") Is Nothing Then p("data") = Date.Now.ToString("yyyy-MM-dd")
            If Str(p, "hora") Is Nothing Then p("hora") = Date.Now.ToString("HH:mm:ss")
            S.Waiting.Add(p)
            result.Add(p.DeepClone())
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Return Resp.Json(200, New JsonObject From {{"waiting", S.Waiting.DeepClone()}, {"handedOut", S.HandedOut.DeepClone()},
            {"closedTabs", S.ClosedTabs.DeepClone()}, {"catalogue", New JsonArray(S.Catalogue.Select(Function(p) p.DeepClone()).ToArray())}})
    End Function
End Class
