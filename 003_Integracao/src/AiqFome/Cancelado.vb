' Plain data holders for order cancellations: PedidosCancelado wraps an array of PedidoCancelado
' records, with no behaviour.
Namespace AiqFome
Public Class PedidosCancelado
    Public Data As PedidoCancelado()
End Class
Public Class PedidoCancelado
    Public Property order_id As String
    Public Property cancelled_at As String
    Public Property reason As String
    Public Property cancelled_by As String
    Public links As links
    Public meta As Meta

End Class
End Namespace
