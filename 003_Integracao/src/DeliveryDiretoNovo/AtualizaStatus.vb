' Data holder with a single status value, named in lowercase as a payload field.
Namespace DeliveryDiretoNovo
Public Class AtualizaStatus

    Public Property status As String

End Class
End Namespace
