' Plain data classes with no behaviour. They describe a delivery order with its address, customer
' and courier, plus the shapes of a returned order, a dispatch notification and an error code.
' Pedido holds fees and totals as Decimal, while PedidoResposta keeps every value, dates included,
' as String. Nested objects are public fields rather than properties, so code that inspects only
' properties will not see them.
Namespace FoodyDelivery
Public Class Pedido
    Public Property id As String
    ''' <summary>
    ''' The brackets let the VB keyword Date be used as a member name.
    ''' </summary>
    Public Property [Date] As String
    Public Property status As String
    Public deliveryPoint As deliveryPoint
    Public customer As customer
    Public courier As courier
    Public Property deliveryFee As Decimal
    Public Property paymentMethod As String
    Public Property notes As String
    Public Property orderTotal As Decimal
    Public Property orderDetails As String

    Public IdEntrega As String

End Class

Public Class deliveryPoint
    Public Property address As String
    Public Property street As String
    Public Property houseNumber As String
    Public Property complement As String
    Public Property city As String
    Public Property region As String
    Public Property country As String
    Public coordinates As coordinates
End Class

Public Class coordinates
    Public Property lat As String
    Public Property lng As String
End Class

Public Class customer
    Public Property customerName As String
    Public Property customerEmail As String
    Public Property customerPhone As String
End Class

''' <summary>
''' Declares no members, so its instances carry no data.
''' </summary>
Public Class collectionPoint
End Class

Public Class courier
    ''' <summary>
    ''' Defaults to empty strings, so unset courier details read as "" instead of Nothing.
    ''' </summary>
    Public Property courierPhone As String = ""
    Public Property courierName As String = ""
    Public Property courierType As String = ""
End Class

Public Class PedidoResposta

    Public Property uid As String
    Public Property id As String
    Public Property status As String
    Public Property deliveryFee As String
    Public Property paymentMethod As String
    Public Property notes As String
    Public Property courierFee As String
    Public Property orderTotal As String
    Public Property orderDetails As String
    Public Property despatchMode As String
    Public deliveryPoint As deliveryPoint
    Public collectionPoint As collectionPoint
    Public customer As customer
    Public courier As courier
    Public Property [date] As String
    Public Property readyDate As String
    Public Property despatchDate As String
    Public Property collectedDate As String
    Public Property deliveryDate As String
    Public Property creationDate As String
    Public Property updateDate As String

End Class

''' <summary>
''' Holds only the order uid, its new status and when it changed.
''' </summary>
Public Class NotificacaoExpedicaoAppLogisticaFoodyDelivery
    Public Property uid As String
    Public Property updateDate As String
    Public Property status As String

End Class

''' <summary>
''' Wraps a single error code, kept as text.
''' </summary>
Public Class Erro
    Public Property errorCode As String
End Class
End Namespace
