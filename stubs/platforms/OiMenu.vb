' Stands in for OiMenu's API (table and card ordering), https://developers.oimenu.com.br/api/v1 or
' the address in Config.OiMenuIPPorta, here http://oimenu.stand-in, with the calls
' Integracao makes: GET orders?token and PUT order/{id}/received?token; with "Authorization:
' Bearer token": GET events, PUT event/{id}/received, PUT table/{n}/close and card/{n}/close,
' PUT table/{n}/item/{id}/cancel, POST table/{n}/item {code,name,quantity,price}, PUT
' table/{n}/item/{id} {quantity,price}, PUT table/{n}/transfer {new_table} and PUT
' table/{n}/item/{id}/transfer {new_table,quantity}.
'
' Orders and events are handed out until received. An order's items go to its table's tab; the
' point of sale's calls change the tabs. Stand-in paths on these hosts:
'   POST /_stub/credentials {"token"}  registers a store's token; other tokens are refused.
'   POST /_stub/orders[?token=T]  an order, or a list, as orders gives it (the program's
'        OiMenu.data: id, table, card, items [{id, code, name, quantity, price, options, notes}]);
'        ids are made when missing. -> [{"id","table","card"}]
'   POST /_stub/events[?token=T] {"type":"THE-CHECK"|"CALL-WAITER","data":{"table","card",
'        "options":[]}}  a customer's event; id and date are made when missing. -> the event
'   GET  /_stub/state  {"tables":{"n":{"closed",items:[{id,code,name,quantity,price,status}]}},
'        "cards":{"n":{"closed"}},"orders":[{id,received}],"events":[{id,type,received}]}
Imports System.Text.Json.Nodes

Public Class OiMenu
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"developers.oimenu.com.br", "oimenu.stand-in"}

    Private Class Tab
        Public Closed As Boolean
        Public Items As New JsonArray
    End Class

    Private Class State
        Public Tokens As New List(Of String)
        Public Orders As New List(Of (Token As String, Json As JsonObject))
        Public Events As New List(Of (Token As String, Json As JsonObject))
        Public Received As New HashSet(Of String)
        Public Tables As New Dictionary(Of String, Tab)
        Public Cards As New Dictionary(Of String, Tab)
        Public Seq As Integer
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("GET", "/api/v1/orders", AddressOf Orders)
        Map("PUT", "/api/v1/order/{id}/received", AddressOf OrderReceived)
        Map("GET", "/api/v1/events", AddressOf Events)
        Map("PUT", "/api/v1/event/{id}/received", AddressOf EventReceived)
        Map("PUT", "/api/v1/table/{n}/close", Function(r) Close(r, S.Tables))
        Map("PUT", "/api/v1/card/{n}/close", Function(r) Close(r, S.Cards))
        Map("PUT", "/api/v1/table/{n}/item/{id}/cancel", AddressOf CancelItem)
        Map("POST", "/api/v1/table/{n}/item", AddressOf AddItem)
        Map("PUT", "/api/v1/table/{n}/item/{id}", AddressOf ChangeItem)
        Map("PUT", "/api/v1/table/{n}/transfer", AddressOf TransferTable)
        Map("PUT", "/api/v1/table/{n}/item/{id}/transfer", AddressOf TransferItem)
        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "token", S.Tokens))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/events", AddressOf StubEvents)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Shared Function Reply(status As Integer, Optional message As String = Nothing, Optional data As JsonNode = Nothing) As Resp
        Dim o As New JsonObject From {{"success", status < 300}}
        If message IsNot Nothing Then o("message") = message
        o("data") = If(data, New JsonArray)
        Return Resp.Json(status, o)
    End Function

    Private Function ByQuery(r As Req) As String
        Dim t = r.Query.GetValueOrDefault("token")
        Return If(S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Function ByBearer(r As Req) As String
        Dim t = r.Bearer()
        Return If(t IsNot Nothing AndAlso S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Function TabOf(tabs As Dictionary(Of String, Tab), n As String) As Tab
        If Not tabs.ContainsKey(n) Then tabs(n) = New Tab
        Return tabs(n)
    End Function

    Private Function ItemOf(r As Req) As JsonObject
        If Not S.Tables.ContainsKey(r.Params("n")) Then Return Nothing
        Return S.Tables(r.Params("n")).Items.OfType(Of JsonObject).FirstOrDefault(Function(i) Str(i, "id") = r.Params("id") AndAlso Str(i, "status") <> "cancelled")
    End Function

    Private Function Pending(list As List(Of (Token As String, Json As JsonObject)), token As String) As Resp
        Dim data As New JsonArray
        For Each x In list.Where(Function(o) o.Token = token AndAlso Not S.Received.Contains(Str(o.Json, "id")))
            data.Add(x.Json.DeepClone())
        Next
        Return Resp.Json(200, New JsonObject From {{"success", True}, {"data", data}, {"count", data.Count.ToString()}})
    End Function

    Private Function Orders(r As Req) As Resp
        Dim token = ByQuery(r)
        Return If(token Is Nothing, Reply(401, "Token inválido"), Pending(S.Orders, token))
    End Function

    Private Function Events(r As Req) As Resp
        Dim token = ByBearer(r)
        Return If(token Is Nothing, Reply(401, "Token inválido"), Pending(S.Events, token))
    End Function

    Private Function Receive(token As String, list As List(Of (Token As String, Json As JsonObject)), id As String) As Resp
        If token Is Nothing Then Return Reply(401, "Token inválido")
        If Not list.Any(Function(o) o.Token = token AndAlso Str(o.Json, "id") = id) Then Return Reply(404, "Não encontrado")
        S.Received.Add(id)
        Return Reply(200)
    End Function

    Private Function OrderReceived(r As Req) As Resp
        Return Receive(ByQuery(r), S.Orders, r.Params("id"))
    End Function

    Private Function EventReceived(r As Req) As Resp
        Return Receive(ByBearer(r), S.Events, r.Params("id"))
    End Function

    Private Function Close(r As Req, tabs As Dictionary(Of String, Tab)) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim t = TabOf(tabs, r.Params("n"))
        t.Closed = True
        For Each i As JsonObject In t.Items
            If Str(i, "status") <> "cancelled" Then i("status") = "closed"
        Next
        Return Reply(200, "Fechada")
    End Function

    Private Function CancelItem(r As Req) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim i = ItemOf(r)
        If i Is Nothing Then Return Reply(404, "Item não encontrado")
        i("status") = "cancelled"
        Return Reply(200, "Item cancelado")
    End Function

    Private Function AddItem(r As Req) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim b = TryCast(r.Json(), JsonObject)
        If b Is Nothing OrElse Str(b, "code") Is Nothing Then Return Reply(400, "Item inválido")
        S.Seq += 1
        Dim i As New JsonObject From {{"id", "pos-" & S.Seq}, {"code", Str(b, "code")}, {"name", Str(b, "name")}, {"quantity", b("quantity")?.DeepClone()}, {"price", b("price")?.DeepClone()}, {"status", "open"}}
        Dim t = TabOf(S.Tables, r.Params("n"))
        t.Closed = False
        t.Items.Add(i)
        Return Reply(200, data:=i.DeepClone())
    End Function

    Private Function ChangeItem(r As Req) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim i = ItemOf(r)
        Dim b = TryCast(r.Json(), JsonObject)
        If i Is Nothing OrElse b Is Nothing Then Return Reply(404, "Item não encontrado")
        i("quantity") = b("quantity")?.DeepClone()
        i("price") = b("price")?.DeepClone()
        Return Reply(200, data:=i.DeepClone())
    End Function

    Private Function TransferTable(r As Req) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim dest = Str(r.Json(), "new_table")
        If dest Is Nothing OrElse Not S.Tables.ContainsKey(r.Params("n")) Then Return Reply(404, "Mesa não encontrada")
        Dim from = S.Tables(r.Params("n"))
        Dim t = TabOf(S.Tables, dest)
        For Each i In from.Items.ToList()
            from.Items.Remove(i)
            t.Items.Add(i)
        Next
        Return Reply(200, "Mesa transferida", New JsonObject From {{"table", dest}})
    End Function

    Private Function TransferItem(r As Req) As Resp
        If ByBearer(r) Is Nothing Then Return Reply(401, "Token inválido")
        Dim i = ItemOf(r)
        Dim b = r.Json()
        Dim dest = Str(b, "new_table")
        If i Is Nothing OrElse dest Is Nothing Then Return Reply(404, "Item não encontrado")
        Dim q = Double.Parse(If(Str(b, "quantity"), "0"), Globalization.CultureInfo.InvariantCulture)
        Dim have = Double.Parse(Str(i, "quantity"), Globalization.CultureInfo.InvariantCulture)
        Dim moved = CType(i.DeepClone(), JsonObject)
        If q > 0 AndAlso q < have Then
            i("quantity") = have - q
            moved("quantity") = q
            S.Seq += 1
            moved("id") = "pos-" & S.Seq
        Else
            S.Tables(r.Params("n")).Items.Remove(i)
        End If
        TabOf(S.Tables, dest).Items.Add(moved)
        Return Reply(200, "Item transferido", New JsonObject From {{"id", Str(moved, "id")}, {"table", dest}})
    End Function

    ' ---- stand-in paths

    Private Function StubToken(r As Req) As String
        Dim t = If(r.Query.GetValueOrDefault("token"), S.Tokens.FirstOrDefault())
        Return If(S.Tokens.Contains(t), t, Nothing)
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim token = StubToken(r)
        If token Is Nothing Then Return Resp.Err(400, "register the token first (POST /_stub/credentials)")
        Dim body = r.Json()
        Dim items = Itens(body)
        If items.Any(Function(x) TypeOf x IsNot JsonObject) Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each item As JsonObject In items
            Dim json = CType(item.DeepClone(), JsonObject)
            S.Seq += 1
            If Str(json, "id") Is Nothing Then json("id") = "ord-" & S.Seq
            Dim table = If(Str(json, "table"), "0")
            For Each i As JsonObject In If(TryCast(json("items"), JsonArray), New JsonArray)
                S.Seq += 1
                If Str(i, "id") Is Nothing Then i("id") = "it-" & S.Seq
                Dim copy = CType(i.DeepClone(), JsonObject)
                copy("status") = "open"
                If table <> "0" Then
                    Dim t = TabOf(S.Tables, table)
                    t.Closed = False
                    t.Items.Add(copy)
                End If
            Next
            If Str(json, "card") IsNot Nothing AndAlso Str(json, "card") <> "0" Then TabOf(S.Cards, Str(json, "card")).Closed = False
            S.Orders.Add((token, json))
            result.Add(New JsonObject From {{"id", Str(json, "id")}, {"table", Str(json, "table")}, {"card", Str(json, "card")}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubEvents(r As Req) As Resp
        Dim token = StubToken(r)
        Dim json = TryCast(r.Json(), JsonObject)
        If token Is Nothing OrElse json Is Nothing OrElse Str(json, "type") Is Nothing Then Return Resp.Err(400, "register the token first, and send {""type"",""data""}")
        S.Seq += 1
        If Str(json, "id") Is Nothing Then json("id") = "ev-" & S.Seq
        If Str(json, "date") Is Nothing Then json("date") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        S.Events.Add((token, json))
        Return Resp.Json(200, json.DeepClone())
    End Function

    Private Function StubState(r As Req) As Resp
        Dim Tabs = Function(d As Dictionary(Of String, Tab))
                       Dim o As New JsonObject
                       For Each kv In d
                           o(kv.Key) = New JsonObject From {{"closed", kv.Value.Closed}, {"items", kv.Value.Items.DeepClone()}}
                       Next
                       Return o
                   End Function
        Dim Listed = Function(l As List(Of (Token As String, Json As JsonObject)))
                         Return New JsonArray(l.Select(Function(x) CType(New JsonObject From {{"id", Str(x.Json, "id")}, {"type", Str(x.Json, "type")}, {"received", S.Received.Contains(Str(x.Json, "id"))}}, JsonNode)).ToArray())
                     End Function
        Return Resp.Json(200, New JsonObject From {{"tables", Tabs(S.Tables)}, {"cards", Tabs(S.Cards)}, {"orders", Listed(S.Orders)}, {"events", Listed(S.Events)}})
    End Function
End Class
