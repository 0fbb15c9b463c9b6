' Stands in for the iFood Merchant API, https://merchant-api.ifood.com.br, with the
' calls Integracao makes: authentication/v1.0 oauth/userCode and
' oauth/token (grantType authorization_code and refresh_token), merchant/v1.0 merchants, merchant
' details, status, interruptions (list, delete), order/v1.0 events:polling, events/acknowledgment,
' orders/{id}, confirm, dispatch, readyToPickup, requestCancellation, accept/denyCancellation, and
' disputes/{id} accept, reject, alternatives/{id}.
'
' Apps and merchants are what a tester registers; an order put in gives a PLC event; events are
' handed out by events:polling until acknowledged; the program's status calls change the order and
' give the events iFood gives (confirm CFM, dispatch DSP, readyToPickup RTP, requestCancellation CAR
' then CAN, acceptCancellation CCA then CAN, denyCancellation CCD, a dispute answer HSS, an accepted
' CANCELLATION dispute also CAN). Stand-in paths on this host:
'   POST /_stub/credentials {"clientId","clientSecret","merchants":[{"id","name",...} or "id"]}
'        registers (or replaces) an app and the merchants it may reach; other client ids are refused.
'   GET  /_stub/authorize?userCode=U, or POST /_stub/authorize {"userCode":U} or {"clientId":C}
'        the merchant's approval in the iFood portal: {"userCode","authorizationCodeVerifier",
'        "authorizationCode"}. With clientId alone it approves the app's latest pending user code,
'        or makes one, so the code and verifier can also be written to Config directly.
'   POST /_stub/orders[?merchantId=M]  an order, or a list, as GET orders/{id} returns it (the
'        program's IFoodMerchantAPI.Order): kept with "id" first (made when missing) and handed out
'        with a PLC event. An id already kept replaces the order's JSON, with no event.
'        -> [{"orderId","merchantId","eventId"}]
'   POST /_stub/events {"orderId","code","metadata":{}}  an event on the platform's side (CAN, CON,
'        CLT, CCR, HSD, ...); HSD gets a metadata.disputeId when it has none. -> the event
'   POST /_stub/interruptions {"merchantId","id","description","start","end"}  -> the interruption
'   GET  /_stub/state  {"apps","orders","events","disputes","interruptions"}
Imports System.Text.Json.Nodes

Public Class IFood
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"merchant-api.ifood.com.br"}

    Private Class App
        Public Secret As String
        Public Merchants As New List(Of JsonObject)
    End Class

    Private Class Grant
        Public ClientId, UserCode, Verifier, Code As String
        Public Expires As Date
        Public Used As Boolean
    End Class

    Private Class Order
        Public Json As JsonObject
        Public MerchantId As String
        Public Status As String = "PLACED"
        Public ConsumerCancellation As Boolean
    End Class

    Private Class Dispute
        Public Id, OrderId As String
        Public Status As String = "PENDING"
        Public Meta As JsonObject
    End Class

    Private Class State
        Public Apps As New Dictionary(Of String, App)
        Public Grants As New List(Of Grant)
        Public Tokens As New Dictionary(Of String, (ClientId As String, Expires As Date))
        Public RefreshTokens As New Dictionary(Of String, String)
        Public Orders As New Dictionary(Of String, Order)
        Public Events As New List(Of JsonObject)
        Public Acked As New HashSet(Of String)
        Public Disputes As New Dictionary(Of String, Dispute)
        Public Interruptions As New List(Of JsonObject)
    End Class

    Private S As New State

    Private Shared ReadOnly FullCodes As New Dictionary(Of String, String) From {
        {"PLC", "PLACED"}, {"CFM", "CONFIRMED"}, {"RTP", "READY_TO_PICKUP"}, {"DSP", "DISPATCHED"},
        {"CON", "CONCLUDED"}, {"CAN", "CANCELLED"}, {"CAR", "CANCELLATION_REQUESTED"},
        {"CARF", "CANCELLATION_REQUEST_FAILED"}, {"CCR", "CONSUMER_CANCELLATION_REQUESTED"},
        {"CCA", "CONSUMER_CANCELLATION_ACCEPTED"}, {"CCD", "CONSUMER_CANCELLATION_DENIED"},
        {"CLT", "COLLECTED"}, {"HSD", "HANDSHAKE_DISPUTE"}, {"HSS", "HANDSHAKE_SETTLEMENT"}}

    ' The order status an event leaves behind.
    Private Shared ReadOnly StatusAfter As New Dictionary(Of String, String) From {
        {"CFM", "CONFIRMED"}, {"RTP", "READY_TO_PICKUP"}, {"DSP", "DISPATCHED"}, {"CON", "CONCLUDED"}, {"CAN", "CANCELLED"}}

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/authentication/v1.0/oauth/userCode", AddressOf UserCode)
        Map("POST", "/authentication/v1.0/oauth/token", AddressOf Token)
        Map("GET", "/merchant/v1.0/merchants", AddressOf Merchants)
        Map("GET", "/merchant/v1.0/merchants/{id}", AddressOf MerchantDetails)
        Map("GET", "/merchant/v1.0/merchants/{id}/status", AddressOf MerchantStatus)
        Map("GET", "/merchant/v1.0/merchants/{id}/interruptions", AddressOf Interruptions)
        Map("DELETE", "/merchant/v1.0/merchants/{id}/interruptions/{interruptionId}", AddressOf DeleteInterruption)
        Map("GET", "/order/v1.0/events:polling", AddressOf Polling)
        Map("POST", "/order/v1.0/events/acknowledgment", AddressOf Acknowledgment)
        Map("GET", "/order/v1.0/orders/{id}", AddressOf OrderDetails)
        For Each action In {"confirm", "dispatch", "readyToPickup", "requestCancellation", "acceptCancellation", "denyCancellation"}
            Dim a = action
            Map("POST", "/order/v1.0/orders/{id}/" & a, Function(r) OrderAction(r, a))
        Next
        Map("POST", "/order/v1.0/disputes/{id}/accept", Function(r) DisputeAnswer(r, "ACCEPTED"))
        Map("POST", "/order/v1.0/disputes/{id}/reject", Function(r) DisputeAnswer(r, "REJECTED"))
        Map("POST", "/order/v1.0/disputes/{id}/alternatives/{alternativeId}", Function(r) DisputeAnswer(r, "ALTERNATIVE_REPLIED"))

        Map("POST", "/_stub/credentials", AddressOf StubCredentials)
        Map("GET", "/_stub/authorize", AddressOf StubAuthorize)
        Map("POST", "/_stub/authorize", AddressOf StubAuthorize)
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("POST", "/_stub/events", AddressOf StubEvents)
        Map("POST", "/_stub/interruptions", AddressOf StubInterruption)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    ' ---- authentication/v1.0

    Private Function UserCode(r As Req) As Resp
        Dim clientId = r.Form().GetValueOrDefault("clientId")
        If clientId Is Nothing OrElse Not S.Apps.ContainsKey(clientId) Then Return Resp.Err(401, "invalid clientId")
        Dim g = NewGrant(clientId)
        ' Both verification URLs point at this stub's own approval path on the API host, whereas
        ' iFood points the merchant to its partner portal to enter the user code.
        Return Resp.Json(200, New JsonObject From {
            {"userCode", g.UserCode}, {"authorizationCodeVerifier", g.Verifier},
            {"verificationUrl", "https://merchant-api.ifood.com.br/_stub/authorize"},
            {"verificationUrlComplete", "https://merchant-api.ifood.com.br/_stub/authorize?userCode=" & g.UserCode},
            {"expiresIn", 600}})
    End Function

    Private Function NewGrant(clientId As String) As Grant
        Dim code = NewSecret().ToUpperInvariant()
        Dim g As New Grant With {.ClientId = clientId, .UserCode = code.Substring(0, 4) & "-" & code.Substring(4, 4), .Verifier = NewSecret() & NewSecret(), .Expires = Date.UtcNow.AddSeconds(600)}
        S.Grants.Add(g)
        Return g
    End Function

    Private Function Token(r As Req) As Resp
        Dim f = r.Form()
        Dim clientId = f.GetValueOrDefault("clientId")
        Dim a As App = Nothing
        If clientId Is Nothing OrElse Not S.Apps.TryGetValue(clientId, a) OrElse a.Secret <> f.GetValueOrDefault("clientSecret") Then
            Return Resp.Err(401, "invalid client credentials")
        End If
        Dim refresh As String
        Select Case f.GetValueOrDefault("grantType")
            Case "authorization_code"
                Dim g = S.Grants.FirstOrDefault(Function(x) x.Code IsNot Nothing AndAlso x.Code = f.GetValueOrDefault("authorizationCode"))
                If g Is Nothing OrElse g.Used OrElse g.ClientId <> clientId OrElse g.Verifier <> f.GetValueOrDefault("authorizationCodeVerifier") Then
                    Return Resp.Err(401, "invalid authorizationCode or authorizationCodeVerifier")
                End If
                g.Used = True
                refresh = NewSecret()
                S.RefreshTokens(refresh) = clientId
            Case "refresh_token"
                refresh = f.GetValueOrDefault("refreshToken")
                If refresh Is Nothing OrElse S.RefreshTokens.GetValueOrDefault(refresh) <> clientId Then Return Resp.Err(401, "invalid refreshToken")
            Case Else
                Return Resp.Err(400, "unsupported grantType")
        End Select
        Dim access = NewSecret()
        S.Tokens(access) = (clientId, Date.UtcNow.AddSeconds(21600))
        Return Resp.Json(200, New JsonObject From {{"accessToken", access}, {"refreshToken", refresh}, {"type", "bearer"}, {"expiresIn", 21600}})
    End Function

    ' The app a valid bearer token was issued to, or Nothing.
    Private Function AppOf(r As Req) As App
        Dim t = r.Bearer()
        Dim entry As (ClientId As String, Expires As Date) = Nothing
        If t Is Nothing OrElse Not S.Tokens.TryGetValue(t, entry) OrElse entry.Expires < Date.UtcNow Then Return Nothing
        Return S.Apps.GetValueOrDefault(entry.ClientId)
    End Function

    Private Shared Function Reaches(a As App, merchantId As String) As Boolean
        Return a.Merchants.Any(Function(m) Str(m, "id") = merchantId)
    End Function

    ' ---- merchant/v1.0

    Private Function Merchants(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim list As New JsonArray
        For Each m In a.Merchants
            list.Add(New JsonObject From {{"id", Str(m, "id")}, {"name", Str(m, "name")}, {"corporateName", Str(m, "corporateName")}})
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function MerchantDetails(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim m = a.Merchants.FirstOrDefault(Function(x) Str(x, "id") = r.Params("id"))
        If m Is Nothing Then Return Resp.Err(403, "merchant not reachable with this token")
        Return Resp.Json(200, m)
    End Function

    Private Function ActiveInterruption(merchantId As String) As JsonObject
        Return S.Interruptions.FirstOrDefault(Function(i) Str(i, "merchantId") = merchantId AndAlso
            ParseDate(Str(i, "start")) <= Date.UtcNow AndAlso Date.UtcNow <= ParseDate(Str(i, "end")))
    End Function

    Private Function MerchantStatus(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        If Not Reaches(a, r.Params("id")) Then Return Resp.Err(403, "merchant not reachable with this token")
        Dim stop_ = ActiveInterruption(r.Params("id"))
        Dim message = If(stop_ Is Nothing,
            New JsonObject From {{"title", "Loja aberta"}, {"subtitle", "Recebendo pedidos"}, {"description", ""}},
            New JsonObject From {{"title", "Loja fechada"}, {"subtitle", "Interrupção"}, {"description", Str(stop_, "description")}})
        Return Resp.Json(200, New JsonArray From {New JsonObject From {
            {"operation", "DELIVERY"}, {"salesChannel", "IFOOD"}, {"available", stop_ Is Nothing},
            {"state", If(stop_ Is Nothing, "OK", "CLOSED")}, {"reopenable", New JsonObject}, {"validations", New JsonArray},
            {"message", message}}})
    End Function

    Private Function Interruptions(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        If Not Reaches(a, r.Params("id")) Then Return Resp.Err(403, "merchant not reachable with this token")
        Dim list As New JsonArray
        For Each i In S.Interruptions.Where(Function(x) Str(x, "merchantId") = r.Params("id"))
            list.Add(New JsonObject From {{"id", Str(i, "id")}, {"description", Str(i, "description")}, {"start", Str(i, "start")}, {"end", Str(i, "end")}})
        Next
        Return Resp.Json(200, list)
    End Function

    Private Function DeleteInterruption(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        If Not Reaches(a, r.Params("id")) Then Return Resp.Err(403, "merchant not reachable with this token")
        Dim i = S.Interruptions.FirstOrDefault(Function(x) Str(x, "merchantId") = r.Params("id") AndAlso Str(x, "id") = r.Params("interruptionId"))
        If i Is Nothing Then Return Resp.Err(404, "interruption not found")
        S.Interruptions.Remove(i)
        Return Resp.Empty(204)
    End Function

    ' ---- order/v1.0

    Private Function AddEvent(code As String, orderId As String, merchantId As String, Optional metadata As JsonObject = Nothing) As JsonObject
        Dim e As New JsonObject From {{"id", Guid.NewGuid().ToString()}, {"code", code}, {"fullCode", FullCodes.GetValueOrDefault(code, code)},
                                      {"orderId", orderId}, {"merchantId", merchantId}, {"createdAt", IsoNow()}}
        If metadata IsNot Nothing Then e("metadata") = metadata
        S.Events.Add(e)
        Dim o As Order = Nothing
        If S.Orders.TryGetValue(orderId, o) Then
            If StatusAfter.ContainsKey(code) Then o.Status = StatusAfter(code)
            If code = "CCR" Then o.ConsumerCancellation = True
            If code = "CCA" OrElse code = "CCD" Then o.ConsumerCancellation = False
        End If
        Return e
    End Function

    Private Function Polling(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        ' iFood reads the merchants from the x-polling-merchants header; without it, every merchant
        ' of the app is polled.
        Dim wanted = r.Headers.GetValueOrDefault("x-polling-merchants")
        Dim ids = If(String.IsNullOrEmpty(wanted), a.Merchants.Select(Function(m) Str(m, "id")).ToList(), wanted.Split(","c).Select(Function(x) x.Trim()).ToList())
        If ids.Any(Function(id) Not Reaches(a, id)) Then Return Resp.Err(403, "merchant not reachable with this token")
        Dim list As New JsonArray
        ' Only the merchant list narrows the events here; the types and groups query filters that
        ' iFood's polling accepts are ignored, so every unacknowledged event of those merchants
        ' comes back.
        For Each e In S.Events.Where(Function(x) ids.Contains(Str(x, "merchantId")) AndAlso Not S.Acked.Contains(Str(x, "id")))
            list.Add(e.DeepClone())
        Next
        Return If(list.Count = 0, Resp.Empty(204), Resp.Json(200, list))
    End Function

    Private Function Acknowledgment(r As Req) As Resp
        If AppOf(r) Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim list = TryCast(r.Json(), JsonArray)
        If list Is Nothing Then Return Resp.Err(400, "body must be a list of events")
        For Each item In list
            Dim id = If(TypeOf item Is JsonObject, Str(item, "id"), item?.ToString())
            If id IsNot Nothing Then S.Acked.Add(id)
        Next
        Return Resp.Empty(202)
    End Function

    ' The order when the token reaches its merchant, else Nothing.
    Private Function FindOrder(a As App, id As String) As Order
        Dim o As Order = Nothing
        If S.Orders.TryGetValue(id, o) AndAlso Reaches(a, o.MerchantId) Then Return o
        Return Nothing
    End Function

    Private Function OrderDetails(r As Req) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim o = FindOrder(a, r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "order not found")
        Return Resp.Json(200, o.Json)
    End Function

    Private Function OrderAction(r As Req, action As String) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim o = FindOrder(a, r.Params("id"))
        If o Is Nothing Then Return Resp.Err(404, "order not found")
        If o.Status = "CANCELLED" OrElse o.Status = "CONCLUDED" Then Return Resp.Err(409, $"order is {o.Status}")
        Dim id = r.Params("id")
        Select Case action
            Case "confirm"
                AddEvent("CFM", id, o.MerchantId)
            Case "dispatch"
                AddEvent("DSP", id, o.MerchantId)
            Case "readyToPickup"
                AddEvent("RTP", id, o.MerchantId)
            ' Cancellation always succeeds here, with CAN right after CAR; iFood may instead
            ' refuse the request and send CARF, which this stub never emits.
            Case "requestCancellation"
                Dim body = r.Json()
                If body Is Nothing OrElse Str(body, "reason") Is Nothing OrElse Str(body, "cancellationCode") Is Nothing Then
                    Return Resp.Err(400, "body must be {""reason"",""cancellationCode""}")
                End If
                AddEvent("CAR", id, o.MerchantId, New JsonObject From {{"details", Str(body, "reason")}, {"reason_code", Str(body, "cancellationCode")}})
                AddEvent("CAN", id, o.MerchantId, New JsonObject From {{"CANCEL_reason", Str(body, "reason")}, {"CANCEL_CODE", Str(body, "cancellationCode")}, {"ORIGIN", "MERCHANT"}})
            Case "acceptCancellation", "denyCancellation"
                If Not o.ConsumerCancellation Then Return Resp.Err(409, "no cancellation request from the consumer")
                If action = "acceptCancellation" Then
                    AddEvent("CCA", id, o.MerchantId)
                    AddEvent("CAN", id, o.MerchantId, New JsonObject From {{"ORIGIN", "CONSUMER"}})
                Else
                    AddEvent("CCD", id, o.MerchantId)
                End If
        End Select
        Return Resp.Empty(202)
    End Function

    Private Function DisputeAnswer(r As Req, status As String) As Resp
        Dim a = AppOf(r)
        If a Is Nothing Then Return Resp.Err(401, "invalid token")
        Dim d As Dispute = Nothing
        If Not S.Disputes.TryGetValue(r.Params("id"), d) OrElse FindOrder(a, d.OrderId) Is Nothing Then Return Resp.Err(404, "dispute not found")
        If d.Status = "PENDING" AndAlso ParseDate(Str(d.Meta, "expiresAt")) < Date.UtcNow Then d.Status = "EXPIRED"
        If d.Status <> "PENDING" Then Return Resp.Err(422, $"dispute is {d.Status}")
        If r.Json() Is Nothing Then Return Resp.Err(400, "body must be JSON")
        If status = "ALTERNATIVE_REPLIED" Then
            Dim alternatives = TryCast(d.Meta("alternatives"), JsonArray)
            If alternatives IsNot Nothing AndAlso Not alternatives.Any(Function(x) Str(x, "id") = r.Params("alternativeId")) Then
                Return Resp.Err(404, "alternative not found")
            End If
        End If
        d.Status = status
        Dim o = S.Orders(d.OrderId)
        AddEvent("HSS", d.OrderId, o.MerchantId, New JsonObject From {{"disputeId", d.Id}, {"status", status}})
        If status = "ACCEPTED" AndAlso Str(d.Meta, "action") = "CANCELLATION" Then
            AddEvent("CAN", d.OrderId, o.MerchantId, New JsonObject From {{"ORIGIN", "CONSUMER"}})
        End If
        Return Resp.Empty(202)
    End Function

    ' ---- stand-in paths

    Private Function StubCredentials(r As Req) As Resp
        Dim body = r.Json()
        Dim clientId = Str(body, "clientId")
        If clientId Is Nothing OrElse Str(body, "clientSecret") Is Nothing Then Return Resp.Err(400, "body must be {""clientId"",""clientSecret"",""merchants"":[...]}")
        Dim a As New App With {.Secret = Str(body, "clientSecret")}
        For Each m In If(TryCast(body("merchants"), JsonArray), New JsonArray)
            a.Merchants.Add(If(TypeOf m Is JsonObject, CType(m.DeepClone(), JsonObject), New JsonObject From {{"id", m.ToString()}, {"name", m.ToString()}}))
        Next
        S.Apps(clientId) = a
        Return Resp.Json(200, New JsonObject From {{"clientId", clientId}, {"merchants", New JsonArray(a.Merchants.Select(Function(m) CType(m.DeepClone(), JsonNode)).ToArray())}})
    End Function

    Private Function StubAuthorize(r As Req) As Resp
        Dim body = If(r.Method = "GET", Nothing, r.Json())
        Dim userCode = If(r.Query.GetValueOrDefault("userCode"), Str(body, "userCode"))
        Dim g As Grant
        If userCode IsNot Nothing Then
            g = S.Grants.FirstOrDefault(Function(x) x.UserCode = userCode)
            If g Is Nothing OrElse g.Expires < Date.UtcNow Then Return Resp.Err(404, "unknown or expired userCode")
        Else
            Dim clientId = Str(body, "clientId")
            If clientId Is Nothing OrElse Not S.Apps.ContainsKey(clientId) Then Return Resp.Err(404, "unknown clientId")
            g = S.Grants.LastOrDefault(Function(x) x.ClientId = clientId AndAlso x.Code Is Nothing AndAlso x.Expires >= Date.UtcNow)
            If g Is Nothing Then g = NewGrant(clientId)
        End If
        If g.Code Is Nothing Then g.Code = NewSecret().Substring(0, 12).ToUpperInvariant()
        Return Resp.Json(200, New JsonObject From {{"userCode", g.UserCode}, {"authorizationCodeVerifier", g.Verifier}, {"authorizationCode", g.Code}})
    End Function

    Private Function StubOrders(r As Req) As Resp
        Dim body = r.Json()
        Dim items = Itens(body)
        If items.Any(Function(x) TypeOf x IsNot JsonObject) Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each item As JsonObject In items
            Dim merchantId = If(Str(item("merchant"), "id"), r.Query.GetValueOrDefault("merchantId"))
            If merchantId Is Nothing Then Return Resp.Err(400, "order without merchant.id (or ?merchantId=)")
            ' "id" first: the program takes a file name from the characters after {"id":".
            Dim id = If(Str(item, "id"), Guid.NewGuid().ToString())
            Dim members = item.Where(Function(p) p.Key <> "id").ToList()
            item.Clear()
            Dim json As New JsonObject From {{"id", id}}
            For Each p In members
                json(p.Key) = p.Value
            Next
            If Str(json, "createdAt") Is Nothing Then json("createdAt") = IsoNow()
            Dim eventId As String = Nothing
            If S.Orders.ContainsKey(id) Then
                S.Orders(id).Json = json
            Else
                S.Orders(id) = New Order With {.Json = json, .MerchantId = merchantId}
                eventId = Str(AddEvent("PLC", id, merchantId), "id")
            End If
            result.Add(New JsonObject From {{"orderId", id}, {"merchantId", merchantId}, {"eventId", eventId}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubEvents(r As Req) As Resp
        Dim body = r.Json()
        Dim o As Order = Nothing
        If Str(body, "code") Is Nothing OrElse Not S.Orders.TryGetValue(If(Str(body, "orderId"), ""), o) Then
            Return Resp.Err(400, "body must be {""orderId"" of an order put in,""code"",""metadata"":{}}")
        End If
        Dim code = Str(body, "code").ToUpperInvariant()
        Dim meta = TryCast(body("metadata")?.DeepClone(), JsonObject)
        If code = "HSD" Then
            If meta Is Nothing Then meta = New JsonObject
            If Str(meta, "disputeId") Is Nothing Then meta("disputeId") = Guid.NewGuid().ToString()
            S.Disputes(Str(meta, "disputeId")) = New Dispute With {.Id = Str(meta, "disputeId"), .OrderId = Str(body, "orderId"), .Meta = meta}
        End If
        Dim e = AddEvent(code, Str(body, "orderId"), o.MerchantId, meta)
        If Str(body, "fullCode") IsNot Nothing Then e("fullCode") = Str(body, "fullCode")
        Return Resp.Json(200, e)
    End Function

    Private Function StubInterruption(r As Req) As Resp
        Dim body = TryCast(r.Json(), JsonObject)
        If body Is Nothing OrElse Str(body, "merchantId") Is Nothing Then Return Resp.Err(400, "body must be {""merchantId"",""id"",""description"",""start"",""end""}")
        If Str(body, "id") Is Nothing Then body("id") = Guid.NewGuid().ToString()
        S.Interruptions.Add(body)
        Return Resp.Json(200, body)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim apps As New JsonArray
        For Each kv In S.Apps
            apps.Add(New JsonObject From {{"clientId", kv.Key}, {"merchants", New JsonArray(kv.Value.Merchants.Select(Function(m) CType(m.DeepClone(), JsonNode)).ToArray())}})
        Next
        Dim orders As New JsonArray
        For Each o In S.Orders.Values
            orders.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"merchantId", o.MerchantId}, {"status", o.Status}, {"consumerCancellationRequested", o.ConsumerCancellation}})
        Next
        Dim events As New JsonArray
        For Each e In S.Events
            Dim c = CType(e.DeepClone(), JsonObject)
            c("acknowledged") = S.Acked.Contains(Str(e, "id"))
            events.Add(c)
        Next
        Dim disputes As New JsonArray
        For Each d In S.Disputes.Values
            disputes.Add(New JsonObject From {{"id", d.Id}, {"orderId", d.OrderId}, {"status", d.Status}})
        Next
        Dim stops As New JsonArray(S.Interruptions.Select(Function(i) CType(i.DeepClone(), JsonNode)).ToArray())
        Return Resp.Json(200, New JsonObject From {{"apps", apps}, {"orders", orders}, {"events", events}, {"disputes", disputes}, {"interruptions", stops}})
    End Function

    ' An ISO date; an absent or unreadable one counts as far in the future.
    Private Shared Function ParseDate(text As String) As Date
        Dim d As Date
        If Date.TryParse(text, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal, d) Then Return d
        Return Date.MaxValue
    End Function
End Class
