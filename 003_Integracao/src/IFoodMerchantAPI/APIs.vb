' Plain data classes whose members mirror the camelCase fields of the merchant API's JSON bodies:
' device-code login, tokens, merchant status, events, errors, payments, totals and interruptions.
' They hold no behaviour; nesting is expressed by members typed as other classes here, such as an
' events entry carrying metadata or a payments entry holding a list of methods. Newtonsoft's
' default binding fills public fields as well as properties, so the mix of both below binds the
' same way.
Imports Newtonsoft

Namespace IFoodMerchantAPI


    Public Class UserCode
        Public Property userCode As String
        Public Property authorizationCodeVerifier As String
        Public Property verificationUrl As String
        Public Property verificationUrlComplete As String
        Public Property expiresIn As String
    End Class

    Public Class Token
        Public Property accessToken As String
        Public Property refreshToken As String
        Public Property type As String
        Public Property expiresIn As String
        ''' <summary>
        ''' Unlike the other members, this one has a Portuguese name and a Date type, while
        ''' expiresIn stays a String, so nothing here links the two values.
        ''' </summary>
        Public Property DataExpiracao As Date
    End Class

    Public Class IndicePadraoPizza
        Public Property Indice As Integer
        ''' <summary>
        ''' Starts False on every new instance.
        ''' </summary>
        Public Property NumeroSequencial As Boolean = False
    End Class

    Public Class StatusMerchant
        Public Property operation As String
        Public Property salesChannel As String
        Public Property available As Boolean
        Public Property state As String
        ''' <summary>
        ''' These three are public fields rather than properties; Newtonsoft binds them all the
        ''' same.
        ''' </summary>
        Public reopenable As reopenable
        Public validations As List(Of validations)
        Public message As message
    End Class
    ''' <summary>
    ''' With no members, a bound instance records only that the JSON object was present, because
    ''' Newtonsoft by default skips JSON fields it has no member for.
    ''' </summary>
    Public Class reopenable
    End Class
    Public Class validations
    End Class
    Public Class message
        Public Property title As String
        Public Property subtitle As String
        Public Property description As String
    End Class
    Public Class Events
        Public Property createdAt As String
        Public Property fullCode As String
        Public metadata As metadata
        Public Property code As String
        Public Property orderId As String
        Public Property merchantId As String
        Public Property id As String
        ''' <summary>
        ''' Defaults to False, and a JSON body lacking this field leaves it False.
        ''' </summary>
        Public Property Enviado As Boolean = False
        Public Property receivedAt As String
        Public Property reason As String
    End Class
    Public Class metadata
        Public Property reason_code As String
        Public Property details As String
        Public Property ORIGIN As String
        Public Property CLIENT_ID As String
        Public Property CANCEL_CODE As String
        Public Property CANCEL_reason As String
        Public Property disputeId As String
        Public Property parentDisputeId As String
        Public Property action As String
        Public Property timeoutAction As String
        Public Property handshakeType As String
        Public Property handshakeGroup As String
        Public Property message As String
        Public Property expiresAt As String
        Public Property Status As String
        Public Property alternatives As List(Of alternativesDispute)
        Public bv As medataCancel
        Public Property createdAt As String
    End Class


    Public Class erroMessage
        ''' <summary>
        ''' The brackets let the keyword Error serve as a name, and Newtonsoft's case-insensitive
        ''' matching lets this field take a JSON "error" key.
        ''' </summary>
        Public [Error] As [Error]
        Public Property message As String
    End Class

    Public Class [Error]
        Public Property code As String
        Public Property field As String
        Public Property details As List(Of String)
        Public Property message As String
    End Class

    Public Class benefits
        Public Property targetId As String
        Public sponsorshipValues As List(Of sponsorshipValues)
        Public Property value As String
        Public Property target As String

    End Class
    Public Class sponsorshipValues
        Public Property name As String
        Public Property value As String
    End Class

    Public Class wallet
        Public Property name As String
    End Class
    Public Class cash
        Public Property changeFor As String
    End Class
    Public Class card
        Public Property brand As String
    End Class
    Public Class methods
        Public wallet As wallet
        Public Property method As String
        Public Property prepaid As Boolean
        Public Property currency As String
        Public Property type As String
        Public Property value As String
        Public cash As cash
        Public card As card

    End Class

    Public Class payments
        Public methods As List(Of methods)
        Public Property pending As Double
        Public Property prepaid As Double
    End Class
    Public Class picking
        Public Property picker As String
        ''' <summary>
        ''' Typed Object, so Newtonsoft stores whatever JSON appears here as a JToken, such as a
        ''' JObject or JArray, instead of a typed class.
        ''' </summary>
        Public Property replacementOptions As Object
    End Class
    ''' <summary>
    ''' These amounts are Double, whereas the payment method and benefit values above are kept as
    ''' String.
    ''' </summary>
    Public Class total
        Public Property benefits As Double
        Public Property deliveryFee As Double
        Public Property orderAmount As Double
        Public Property subTotal As Double
        Public Property additionalFees As Double
    End Class
    Public Class Interrupcao
        Public Property id As String
        Public Property description As String
        Public Property start As String
        ''' <summary>
        ''' The brackets allow the keyword End as the property name, so it matches a JSON field
        ''' named "end".
        ''' </summary>
        Public Property [end] As String
    End Class
End Namespace
