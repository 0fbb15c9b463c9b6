' Holds one delivery order as plain data: Pedido keeps its id, timestamps as strings and a Double
' delivery fee, and links one customer and one deliveryAddress.
Namespace UberEats

    Public Class Pedido
        Public Property createdAt As String
        ''' <summary>
        ''' customer and deliveryAddress are public fields, not properties, so reflection that reads
        ''' only properties will skip them.
        ''' </summary>
        Public customer As customer
        Public Property deliveryDateTime As String
        Public Property deliveryFee As Double
        Public Property id As String
        Public deliveryAddress As deliveryAddress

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
        Public Property streetNumber As String
    End Class


End Namespace
