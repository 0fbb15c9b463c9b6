' Stands in for GloriaFood's POS API, https://pos.globalfoodsoft.com, with the one
' call Integracao makes: POST pos/order/pop (header Authorization: the restaurant key, header
' Glf-Api-Version: 2), which hands out, once, every order waiting for that key: {"count","orders"}.
' Stand-in paths:
'   POST /_stub/credentials {"key"}  registers a restaurant key; other keys are refused.
'   POST /_stub/orders[?key=K]  an order, or a list, as pop returns it (the program's
'        GloriaFood.Order; status accepted, pending, rejected, canceled, ...); id and accepted_at
'        are made when missing. Without ?key= the order goes to the first key. -> [{"id","key"}]
'   GET  /_stub/state  {"keys","waiting":[{"id","key"}],"popped":[{"id","key"}]}
Imports System.Text.Json.Nodes

Public Class GloriaFood
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"pos.globalfoodsoft.com"}

    Private Class State
        Public Keys As New List(Of String)
        Public Waiting As New List(Of (Key As String, Json As JsonObject))
        Public Popped As New List(Of (Key As String, Json As JsonObject))
        Public NextId As Integer = 900001
    End Class

    Private S As New State

    Protected Overrides Sub Reset()
        S = New State
    End Sub

    Public Sub New()
        Map("POST", "/pos/order/pop", AddressOf Pop)
        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "key", S.Keys))
        Map("POST", "/_stub/orders", AddressOf StubOrders)
        Map("GET", "/_stub/state", AddressOf StubState)
    End Sub

    Private Function Pop(r As Req) As Resp
        Dim key = r.Headers.GetValueOrDefault("Authorization", "")
        If Not S.Keys.Contains(key) Then Return Resp.Json(401, New JsonObject From {{"error", "Invalid restaurant key"}})
        If r.Headers.GetValueOrDefault("Glf-Api-Version") <> "2" Then Return Resp.Json(400, New JsonObject From {{"error", "Unsupported API version"}})
        Dim orders As New JsonArray
        For Each o In S.Waiting.Where(Function(x) x.Key = key).ToList()
            orders.Add(o.Json.DeepClone())
            S.Waiting.Remove(o)
            S.Popped.Add(o)
        Next
        Return Resp.Json(200, New JsonObject From {{"count", orders.Count}, {"orders", orders}})
    End Function

    ' ---- stand-in paths

    Private Function StubOrders(r As Req) As Resp
        Dim key = If(r.Query.GetValueOrDefault("key"), S.Keys.FirstOrDefault())
        If key Is Nothing OrElse Not S.Keys.Contains(key) Then Return Resp.Err(400, "register the key first (POST /_stub/credentials)")
        Dim lista = Copias(r)
        If lista Is Nothing Then Return Resp.Err(400, "body must be an order object or a list of them")
        Dim result As New JsonArray
        For Each json As JsonObject In lista
            If Str(json, "id") Is Nothing Then json("id") = S.NextId
            S.NextId += 1
            If Str(json, "accepted_at") Is Nothing Then json("accepted_at") = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            S.Waiting.Add((key, json))
            result.Add(New JsonObject From {{"id", json("id").DeepClone()}, {"key", key}})
        Next
        Return Resp.Json(200, result)
    End Function

    Private Function StubState(r As Req) As Resp
        Dim waiting As New JsonArray, popped As New JsonArray
        For Each o In S.Waiting
            waiting.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"key", o.Key}})
        Next
        For Each o In S.Popped
            popped.Add(New JsonObject From {{"id", Str(o.Json, "id")}, {"key", o.Key}})
        Next
        Return Resp.Json(200, New JsonObject From {{"keys", New JsonArray(S.Keys.Select(Function(k) CType(JsonValue.Create(k), JsonNode)).ToArray())}, {"waiting", waiting}, {"popped", popped}})
    End Function
End Class
