' A Boolean status paired with an array of orders, which is Nothing until assigned.
Namespace UaiRango
Public Class Pedidos
    Public Property status As Boolean
    Public dados As Pedido()
End Class
End Namespace
