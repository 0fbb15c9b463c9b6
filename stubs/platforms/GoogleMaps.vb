' Stands in for Google Maps' Place Details, https://maps.googleapis.com/maps/api/place/details/json
' (PegaEnderecoGoogleAPI looks up an Uber Eats delivery address by its place id), with
' the one call Integracao makes: GET ?place_id=ID&key=KEY. It answers as Google does, always with
' status 200: {"result":{...},"status":"OK"}, or "NOT_FOUND", or "REQUEST_DENIED" for a key not
' registered. Stand-in paths on this host:
'   POST /_stub/credentials {"key"}  registers an API key (the program sends YOUR_GOOGLE_API_KEY).
'   POST /_stub/places {"place_id","address_components":[{"long_name","short_name","types":[]}],...}
'        a place, kept as the result of its details.
Imports System.Text.Json.Nodes

Public Class GoogleMaps
    Inherits Platform

    Public Overrides ReadOnly Property Hosts As String() = {"maps.googleapis.com"}

    Private Keys As New HashSet(Of String)
    Private Places As New Dictionary(Of String, JsonObject)

    Protected Overrides Sub Reset()
        Keys.Clear() : Places.Clear()
    End Sub

    Public Sub New()
        Map("GET", "/maps/api/place/details/json", AddressOf Details)
        Map("POST", "/_stub/credentials", Function(r) RegistraChave(r, "key", Keys))
        Map("POST", "/_stub/places", AddressOf StubPlaces)
    End Sub

    Private Function Details(r As Req) As Resp
        If Not Keys.Contains(If(r.Query.GetValueOrDefault("key"), "")) Then
            Return Resp.Json(200, New JsonObject From {{"error_message", "The provided API key is invalid."}, {"html_attributions", New JsonArray}, {"status", "REQUEST_DENIED"}})
        End If
        Dim place As JsonObject = Nothing
        If Not Places.TryGetValue(If(r.Query.GetValueOrDefault("place_id"), ""), place) Then
            Return Resp.Json(200, New JsonObject From {{"html_attributions", New JsonArray}, {"status", "NOT_FOUND"}})
        End If
        Return Resp.Json(200, New JsonObject From {{"html_attributions", New JsonArray}, {"result", place.DeepClone()}, {"status", "OK"}})
    End Function

    Private Function StubPlaces(r As Req) As Resp
        Dim place = TryCast(r.Json(), JsonObject)
        If place Is Nothing OrElse Str(place, "place_id") Is Nothing Then Return Resp.Err(400, "body must be a place with ""place_id""")
        Places(Str(place, "place_id")) = place
        Return Resp.Json(200, place)
    End Function
End Class
