Namespace DeliveryDiretoNovo
''' <summary>
''' A page of orders: data holds the orders plus the pagination details.
''' </summary>
Public Class ListaDePedidos
    Public Property status As String
    Public data As Data
End Class
Public Class Data
    Public orders As List(Of order)
    Public pagination As pagination
End Class
End Namespace
