' Keeps expires_in as a string beside a DataExpiracao DateTime that nothing here derives;
' Jsontoken adds scope to DeliveryDiretoNovo.TokenCredencial.
Namespace DeliveryMuch
Public Class token
    Public Property access_token As String
    Public Property refresh_token As String
    Public Property scope As String
    Public Property expires_in As String
    Public Property token_type As String
    Public Property DataExpiracao As DateTime
End Class

Public Class Jsontoken
    Inherits DeliveryDiretoNovo.TokenCredencial
    Public Property scope As String
End Class
End Namespace
