' Category record; level, position and availability are kept as strings, not numbers.
Namespace MeuCardapio
Public Class categoria
    Public Property id As String

    Public Property nome As String

    Public Property codigoPdv As String

    Public Property nivel As String

    Public Property posicao As String

    Public Property disponivel As String
End Class
End Namespace
