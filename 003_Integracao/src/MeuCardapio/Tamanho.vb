' Holds one size entry: price, point-of-sale code and counts as strings, plus a nested
' templateTamanho.
Namespace MeuCardapio
Public Class Tamanho
    Public Property id As String

    Public Property preco As String

    Public template As templateTamanho

    Public Property codigoPdv As String

    Public Property descricao As String

    Public Property qtdePedacos As String

    Public Property qtdeSabores As String
End Class
End Namespace
