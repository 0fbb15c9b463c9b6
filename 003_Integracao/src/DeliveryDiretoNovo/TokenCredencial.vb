' Holds the fields of an OAuth password-grant token request: grant type, client credentials,
' username and password.
Imports Newtonsoft.Json
Namespace DeliveryDiretoNovo
Public Class TokenCredencial

    Public Property grant_type As String
    Public Property client_id As String
    Public Property client_secret As String
    Public Property username As String
    Public Property password As String

End Class
End Namespace
