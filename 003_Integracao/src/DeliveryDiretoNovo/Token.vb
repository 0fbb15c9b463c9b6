' Holds a token response: type, expiry, access token, and a recorded timestamp.
Namespace DeliveryDiretoNovo
Public Class Token

    Public Property token_type As String
    Public Property expires_in As String
    Public Property access_token As String
    Public Property DataHora_Token As DateTime
End Class
End Namespace
