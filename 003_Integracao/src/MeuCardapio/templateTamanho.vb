' Size template: description and counts of pieces and flavors, all strings.
Namespace MeuCardapio
Public Class templateTamanho
    Public Property id As String

    Public Property descricao As String

    Public Property qtdePedacos As String

    Public Property qtdeSabores As String
End Class
End Namespace
