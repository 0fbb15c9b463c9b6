' Describes an order: a Pedido holds timestamps as strings, fees and totals as Double, and links
' to one customer, one delivery address and an array of payments, each defined as its own class.
Namespace IFoodAPI
Public Class Pedido
#Region "PedidoString"
    Public Property createdAt As String
    Public customer As customer
    Public Property deliveryDateTime As String

    Public Property deliveryFee As Double
    Public Property id As String
    Public deliveryAddress As deliveryAddress
    Public Property shortReference As String
    Public Property subTotal As Double
    Public Property totalPrice As Double
    Public Property obsClient As String
    ''' <summary>
    ''' Payments array stays Nothing until assigned; each entry pairs a payment name with its Double
    ''' value.
    ''' </summary>
    Public payments() As payments

#End Region

End Class
Public Class payments
    Public Property name As String
    Public Property value As Double
End Class
Public Class customer
        Public Property email As String
        Public Property name As String
        Public Property phone As String

End Class
    Public Class deliveryAddress
        Public Property city As String
        Public Property complement As String
        Public Property neighborhood As String
        Public Property postalCode As String
        Public Property reference As String
        Public Property state As String
        Public Property streetName As String
        ''' <summary>
        ''' streetNumber is text, so numbers with letters or suffixes fit.
        ''' </summary>
        Public Property streetNumber As String

    End Class
End Namespace
