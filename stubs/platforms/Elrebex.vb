' Stands in for ELREBEX's order API, https://elrebex.com.br/api, with the
' calls Integracao makes, the store's key in the query (chave): GET consulta_atendimento.php
' (answers 1 while the store attends), POST consulta_pedidos_xml.php (the XML order feed: a JSON
' list of {"xml":"<PEDIDO>...</PEDIDO>"}, empty when there is no order) and POST
' status_pedido.php?status=PREPARO|CANCELADO|ENTREGA|FINALIZADO&numeropedido=N (no body).
'
' The feed hands out the store's orders that got no status yet; a cancelled order takes no other
' status. Stand-in paths on this host:
'   POST /_stub/credentials {"chave"}  registers (or replaces) a store's key; others are refused.
'   POST /_stub/orders[?chave=K]  one or more <PEDIDO> elements as the feed holds them (the
'        program's ELREBEX.PEDIDO, NUMEROPEDIDO required). Without ?chave= they go to the first
'        store registered. -> [{"numeropedido","chave"}]
'   GET  /_stub/state  {"stores","orders":[{"numeropedido","status","statusCalls":[...]}]}
Imports System.Text.Json.Nodes
Imports System.Xml.Linq

Public Class Elrebex
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"elrebex.com.br"}

    Private Class Order
        Public Chave, Numero, Xml As String
        Public Status As String = ""
        Public StatusCalls As New JsonArray
    End Class

    Private Class State
        Public Keys As New List(Of String)
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/api/consulta_atendimento.php", AddressOf Atendimento)
        Map("POST", "/api/consulta_pedidos_xml.php", AddressOf Feed)
        Map("POST", "/api/status_pedido.php", AddressOf Status)

        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "chave", S.Keys))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Text(status As Integer, body As String) As Resp
        Return New Resp With {.Status = status, .Body = body, .ContentType = "text/html; charset=utf-8"}
    End Function

    Private Function KeyOf(r As Req) As String
        Dim k = r.Query.GetValueOrDefault("chave")
        Return If(k IsNot Nothing AndAlso S.Keys.Contains(k), k, Nothing)
    End Function

    Private Function Atendimento(r As Req) As Resp
        Return If(KeyOf(r) Is Nothing, Text(401, "0"), Text(200, "1"))
    End Function

    Private Function Feed(r As Req) As Resp
        Dim k = KeyOf(r)
        If k Is Nothing Then Return Text(401, "[CHAVE INVALIDA]")
        Dim list As New JsonArray(S.Orders.Where(Function(x) x.Chave = k AndAlso x.Status = "").Select(Function(x) CType(New JsonObject From {{"xml", x.Xml}}, JsonNode)).ToArray())
        Return Text(200, If(list.Count = 0, "", list.ToJsonString(JsonOut)))
    End Function

    Private Function Status(r As Req) As Resp
        Dim k = KeyOf(r)
        If k Is Nothing Then Return Text(401, "[CHAVE INVALIDA]")
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Chave = k AndAlso x.Numero = r.Query.GetValueOrDefault("numeropedido"))
        If o Is Nothing Then Return Text(404, "[PEDIDO NAO ENCONTRADO]")
        Dim wanted = r.Query.GetValueOrDefault("status", "")
        o.StatusCalls.Add(wanted)
        If Not {"PREPARO", "CANCELADO", "ENTREGA", "FINALIZADO"}.Contains(wanted) Then Return Text(400, "[STATUS INVALIDO]")
        If o.Status = "CANCELADO" Then Return Text(409, "[PEDIDO CANCELADO]")
        o.Status = wanted
        Return Text(200, "[OK]")
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim k = If(r.Query.GetValueOrDefault("chave"), S.Keys.FirstOrDefault())
        If k Is Nothing OrElse Not S.Keys.Contains(k) Then Return Resp.Err(400, "register the store first (POST /_stub/credentials)")
        Dim pedidos As List(Of XElement)
        Try
            pedidos = XElement.Parse("<r>" & r.Body & "</r>").Elements("PEDIDO").ToList()
        Catch ex As Xml.XmlException
            Return Resp.Err(400, "body must be <PEDIDO> elements: " & ex.Message)
        End Try
        If pedidos.Count = 0 OrElse pedidos.Any(Function(p) p.Element("NUMEROPEDIDO") Is Nothing) Then Return Resp.Err(400, "each <PEDIDO> needs a NUMEROPEDIDO")
        Dim result As New JsonArray
        For Each p In pedidos
            Dim numero = p.Element("NUMEROPEDIDO").Value
            S.Orders.RemoveAll(Function(x) x.Numero = numero)
            S.Orders.Add(New Order With {.Chave = k, .Numero = numero, .Xml = p.ToString(SaveOptions.DisableFormatting)})
            result.Add(New JsonObject From {{"numeropedido", numero}, {"chave", k}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"numeropedido", o.Numero}, {"status", o.Status}, {"statusCalls", o.StatusCalls.DeepClone()}})
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", S.Keys.Count}, {"orders", orders}})
    End Function
End Class
