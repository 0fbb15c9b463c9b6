' Defines the request and response bodies exchanged with Goomer. EnvioToken carries the
' integration credentials and RetornoToken receives an auth token plus a refresh token. Refresh
' sends that refresh token back when a new one is needed. AtualizaStatusPedido and EnvioMensagem
' are single-field bodies for a status change and a message. An order nests Address, Customer,
' Payment and Product, and each Product nests Extra. RelacaoPedidos holds a plain array of order
' identifier strings.
Imports Newtonsoft.Json
Namespace Goomer
Public Class Refresh
    Public Property refreshToken As String
End Class
Public Class EnvioToken
    Public Property integrationToken As String
    Public Property storeId As String
    Public Property clientSecret As String
    Public Property clientId As String
End Class
Public Class RetornoToken
    Public Property authToken As String
    Public Property refreshToken As String
End Class
Public Class AtualizaStatusPedido
    Public Property status As String
End Class
Public Class EnvioMensagem
    Public Property message As String
End Class
Public Class order
    Public Property id As String
    Public Property orderNumber As String
    Public Property externalId As String
    Public Property status As String
    Public Property deviceType As String
    Public Property table As String
    Public Property tab As String
    Public Property identifierName As String
    Public Property identifierCode As String
    Public Property operation As String
    ''' <summary>
    ''' Money values, fees and quantities are all typed as String, so they must be parsed before any
    ''' arithmetic. Callers should parse them with a fixed culture, so that the decimal separator
    ''' does not depend on the machine's locale.
    ''' </summary>
    Public Property subtotal As String
    Public Property discount As String
    Public Property total As String
    Public Property deliveryWay As String
    Public Property deliveryFee As String
    Public Property serviceFee As String
    Public Property orderDateTime As String
    Public Property deliveryDateTime As String
    ''' <summary>
    ''' Only this flag is Boolean. The matching scheduledDateTime stays a raw string, like the other
    ''' timestamps.
    ''' </summary>
    Public Property scheduled As Boolean
    Public Property scheduledDateTime As String
    ''' <summary>
    ''' These are public fields rather than properties. Newtonsoft.Json serializes and deserializes
    ''' public fields by default, so they still take part in the JSON mapping.
    ''' </summary>
    Public address As Address
    Public customer As Customer
    Public Property cpfFiscal As String
    Public payments As List(Of Payment)
    Public Property paymentChange As String
    Public products As List(Of Product)
End Class
Public Class Product
    Public Property name As String
    Public Property type As String
    Public Property price As String
    Public Property code As String
    Public Property quantity As String
    ''' <summary>
    ''' A product can carry several observation lines, and each line is kept as a separate string.
    ''' </summary>
    Public Property observations As List(Of String)
    Public extras As List(Of Extra)
End Class
Public Class Extra
    Public Property name As String
    Public Property price As String
    Public Property code As String
    Public Property quantity As String
End Class
Public Class Address
    Public Property zipCode As String
    Public Property street As String
    Public Property streetNumber As String
    Public Property complement As String
    Public Property neighborhood As String
    Public Property reference As String
    Public Property city As String
    Public Property state As String
End Class
Public Class Customer
    Public Property phone As String
    Public Property name As String
    Public Property cpf As String
End Class
Public Class Payment
    Public Property type As String
    Public Property method As String
    Public Property provider As String
    Public Property flag As String
    Public Property nsu As String
    Public Property value As String
End Class
Public Class RelacaoPedidos
    ''' <summary>
    ''' A public field holding an array of order id strings; it is Nothing if the JSON omits the
    ''' key.
    ''' </summary>
    Public orders As String()
End Class
End Namespace
