' Stands in for ZENVAFEN (CCM Pedido Online), api.ccmpedidoonline.com.br over https and http
' with the calls Integracao makes, all GET with the token in the query:
' wsccm_v2.php?funcao=activePing|passivePing&codFilial&primeiraVerificacao (store heartbeat),
' wsccm_v2.php?codFilial (the branch's order feed, XML), wsccm.php?import={nro} (order taken),
' wsccm.php?funcao=pushCliente (message to the customer), funcao=recusarPedido&pedido&msg and
' funcao=updateStatus&pedido&valor (5 dispatched, 6 finished).
'
' The feed lists the branch's orders until an import call takes them: <pedidos><pedido>...
' </pedido></pedidos>, each order's XML as put in, with StatusPedido as it stands ("Aguardando",
' "Pedido Recusado" after recusarPedido or a refusal on the platform's side); with none, <pedidos/>
' and a line feed, the form the program strips. Stand-in paths:
'   POST /_stub/credentials {"token","codFilial"}  registers a store's token; others are refused.
'   POST /_stub/orders  one <pedido> (or several, in <pedidos>) as the feed gives it; nroPedido
'        and CodigoFilial must be there, StatusPedido is made "Aguardando" when missing.
'        -> [{"nroPedido","codFilial"}]
'   POST /_stub/orders/{nro}/status {"status":"Pedido Recusado"}  a change on the platform's side.
'   GET  /_stub/state  {"stores","pings","orders":[{"nroPedido","status","imported","pushes":[]}]}
Imports System.Text.Json.Nodes
Imports System.Xml.Linq

Public Class Zenvafen
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"api.ccmpedidoonline.com.br"}

    Private Class Order
        Public Xml As XElement
        Public Imported As Boolean
        Public Pushes As New JsonArray
        Public ReadOnly Property Nro As String
            Get
                Return CStr(Xml.Element("nroPedido"))
            End Get
        End Property
    End Class

    Private Class State
        Public Stores As New Dictionary(Of String, String)
        Public Pings As New JsonArray
        Public Orders As New List(Of Order)
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/wsccm_v2.php", AddressOf Feed)
        Map("GET", "/wsccm.php", AddressOf Ws)
        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/orders/{nro}/status", AddressOf StubStatus)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Text(body As String) As Resp
        Return New Resp With {.Status = 200, .Body = body, .ContentType = "text/html; charset=utf-8"}
    End Function

    Private Shared Function Resultado(ok As Boolean, mensagem As String) As Resp
        Return Resp.Json(200, New JsonObject From {{"resultado", If(ok, "OK", "ERRO")}, {"mensagem", mensagem}})
    End Function

    Private Function Feed(r As Req) As Resp
        Dim token = r.Query.GetValueOrDefault("token")
        If token Is Nothing OrElse Not S.Stores.ContainsKey(token) Then Return Resultado(False, "Token inválido")
        Dim filial = r.Query.GetValueOrDefault("codFilial")
        Dim funcao = r.Query.GetValueOrDefault("funcao")
        If funcao = "activePing" OrElse funcao = "passivePing" Then
            S.Pings.Add($"{funcao} {filial} {r.Query.GetValueOrDefault("primeiraVerificacao")}")
            Return Resultado(True, "LOJA ABERTA")
        End If
        If funcao IsNot Nothing Then Return Resultado(False, "Função inválida")
        Dim list = S.Orders.Where(Function(o) Not o.Imported AndAlso CStr(o.Xml.Element("CodigoFilial")) = filial).ToList()
        If list.Count = 0 Then Return Text("<pedidos/>" & vbLf)
        Return Text("<pedidos>" & vbLf & String.Join(vbLf, list.Select(Function(o) o.Xml.ToString(SaveOptions.DisableFormatting))) & vbLf & "</pedidos>")
    End Function

    Private Function Ws(r As Req) As Resp
        Dim token = r.Query.GetValueOrDefault("token")
        If token Is Nothing OrElse Not S.Stores.ContainsKey(token) Then Return Resultado(False, "Token inválido")
        Dim nro = If(r.Query.GetValueOrDefault("import"), r.Query.GetValueOrDefault("pedido"))
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Nro = nro AndAlso CStr(x.Xml.Element("CodigoFilial")) = S.Stores(token))
        Select Case r.Query.GetValueOrDefault("funcao")
            Case Nothing
                If o Is Nothing Then Return Resultado(False, "Pedido não encontrado")
                o.Imported = True
                Return Text("{OK}")
            Case "pushCliente"
                Dim titulo = r.Query.GetValueOrDefault("titulo")
                Dim alvo = S.Orders.FirstOrDefault(Function(x) titulo IsNot Nothing AndAlso titulo.Contains(" - " & x.Nro))
                alvo?.Pushes.Add(r.Query.GetValueOrDefault("msgPush"))
                Return Text("{OK}")
            Case "recusarPedido"
                If o Is Nothing Then Return Resultado(False, "Pedido não encontrado")
                o.Xml.SetElementValue("StatusPedido", "Pedido Recusado")
                o.Xml.SetElementValue("travaMotivo", r.Query.GetValueOrDefault("msg"))
                Return Resultado(True, "Pedido recusado")
            Case "updateStatus"
                Dim valor = r.Query.GetValueOrDefault("valor")
                If o Is Nothing OrElse Not o.Imported Then Return Resultado(False, "Pedido não encontrado")
                If valor <> "5" AndAlso valor <> "6" Then Return Resultado(False, "Valor inválido")
                o.Xml.SetElementValue("StatusAcompanhamento", valor)
                o.Xml.SetElementValue("StatusPedido", If(valor = "5", "Saiu para Entrega", "Entregue"))
                Return Text("{OK}")
        End Select
        Return Resultado(False, "Função inválida")
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim body = r.Json()
        If Str(body, "token") Is Nothing OrElse Str(body, "codFilial") Is Nothing Then Return Resp.Err(400, "body must be {""token"",""codFilial""}")
        S.Stores(Str(body, "token")) = Str(body, "codFilial")
        Return Resp.Json(200, body)
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim root As XElement
        Try
            root = XElement.Parse(r.Body)
        Catch ex As Xml.XmlException
            Return Resp.Err(400, "body must be a <pedido> or <pedidos> element: " & ex.Message)
        End Try
        Dim items = If(root.Name = "pedidos", root.Elements("pedido").ToList(), New List(Of XElement) From {root})
        If items.Any(Function(x) x.Element("nroPedido") Is Nothing OrElse x.Element("CodigoFilial") Is Nothing) Then Return Resp.Err(400, "each <pedido> needs nroPedido and CodigoFilial")
        Dim result As New JsonArray
        For Each x In items
            If x.Element("StatusPedido") Is Nothing Then x.Add(New XElement("StatusPedido", "Aguardando"))
            Dim o As New Order With {.Xml = New XElement(x)}
            S.Orders.RemoveAll(Function(y) y.Nro = o.Nro)
            S.Orders.Add(o)
            result.Add(New JsonObject From {{"nroPedido", o.Nro}, {"codFilial", CStr(x.Element("CodigoFilial"))}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubStatus(r As Req) As Resp
        Dim o = S.Orders.FirstOrDefault(Function(x) x.Nro = r.Params("nro"))
        Dim st = Str(r.Json(), "status")
        If o Is Nothing OrElse st Is Nothing Then Return Resp.Err(400, "unknown nroPedido, or body not {""status""}")
        o.Xml.SetElementValue("StatusPedido", st)
        o.Imported = False
        Return Resp.Json(200, New JsonObject From {{"nroPedido", o.Nro}, {"status", st}})
    End Function

    Private Function StubState(r As Req) As Resp
        Dim orders As New JsonArray
        For Each o In S.Orders
            orders.Add(New JsonObject From {{"nroPedido", o.Nro}, {"status", CStr(o.Xml.Element("StatusPedido"))}, {"imported", o.Imported}, {"pushes", o.Pushes.DeepClone()}})
        Next
        Dim stores As New JsonObject
        For Each kv In S.Stores
            stores(kv.Key) = kv.Value
        Next
        Return Resp.Json(200, New JsonObject From {{"stores", stores}, {"pings", S.Pings.DeepClone()}, {"orders", orders}})
    End Function
End Class
