' Holds claim values as plain strings, exp and iat included, plus a user field whose companies
' list starts as Nothing.
Namespace DeliveryMuch
Public Class user_claims
    Public user As user
    Public Property iss As String
    Public Property [sub] As String
    Public Property aud As String
    Public Property iat As String
    Public Property exp As String
    Public Property azp As String
    Public Property scope As String
    Public Property gty As String
End Class

Public Class user
    Public Property companies As List(Of String)
End Class
End Namespace
