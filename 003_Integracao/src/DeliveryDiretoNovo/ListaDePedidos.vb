Namespace DeliveryDiretoNovo
''' <summary>
''' A page of orders: data holds the orders plus the pagination details.
''' </summary>
Public Class ListaDePedidos
    Public Property status As String
    Public data As Data
End Class
Public Class Data
    ''' <summary>
    ''' No initializer, so it is Nothing until assigned; check before iterating.
    ''' </summary>
    Public orders As List(Of order)
    Public pagination As pagination
End Class
Public Class order
    Public Property id As String
    Public Property status As String
    Public Property type As String
    ''' <summary>
    ''' Text, not a Date, so sorting or comparing needs parsing first.
    ''' </summary>
    Public Property created As String
    Public Property notes As String
    Public Property registeredDocument As String
    ''' <summary>
    ''' Defaults to False when never set, which reads as not paid online.
    ''' </summary>
    Public Property isOnlinePayment As Boolean
    Public address As address
    Public customer As customer
    Public table As table
    Public total As total
    Public paymentMethod As paymentMethod
    Public items As List(Of item)
End Class
Public Class table
    ''' <summary>
    ''' A String, so table numbers compare as text, not numerically.
    ''' </summary>
    Public Property number As String
End Class
End Namespace
