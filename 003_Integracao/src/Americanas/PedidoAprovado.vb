' Pairs a message text with the StatusPedido of one order.
Namespace Americanas
Public Class PedidoAprovado
    Public Property message As String
    Public order As StatusPedido
End Class
End Namespace
