' Models merchant-side messages: delivery tracking, dispute and settlement handshakes,
' cancellation details and the alternatives a dispute can offer. Timestamps, coordinates and money
' values are all Strings, with money wrapped in Valor beside its currency. Nested objects are
' public fields while scalars are properties, and no member is initialized, so nested parts and
' lists start as Nothing.
Namespace IFoodMerchantAPI
Public Class TrackOrder
    Public Property deliveryEtaEnd As String
    Public Property expectedDelivery As String
    Public Property latitude As String
    Public Property longitude As String
    Public Property pickupEtaStart As String
    Public Property trackDate As String
End Class

''' <summary>
''' A dispute event keyed by id and orderId; RetornoDaProposta holds a reply shaped as a proposal
''' type, a negotiation id, and amount or extra-time metadata.
''' </summary>
Public Class HandShakeDispute
    Public Property id As String
    Public Property orderId As String
    Public Property code As String
    Public Property fullcode As String
    Public Property merchantId As String
    Public Property createdAt As String
    Public metadata As metadata
    Public Property receivedAt As String

    Public RetornoDaProposta As RetornoProposta

End Class

''' <summary>
''' Cancellation scope: items and garnish items, each with quantity, amount and reason, plus
''' evidence media and accepted reason strings.
''' </summary>
Public Class medataCancel
    Public Property item As List(Of itemsCancel)
    Public Property garnishItems As List(Of garnishItems)
    Public Property evidences As List(Of Media)
    Public Property acceptCancellationReasons As List(Of String)
End Class
Public Class itemsCancel
    Public Property id As String
    Public Property uniqueId As String
    Public Property externalCode As String
    Public Property index As String
    Public Property quantity As Double
    Public amount As Valor
    Public Property reason As String
End Class

Public Class garnishItems
    Public Property id As String
    ''' <summary>
    ''' Links a garnish to its parent item through that item's uniqueId, whereas itemsCancel carries
    ''' its own uniqueId.
    ''' </summary>
    Public Property parentUniqueId As String
    Public Property externalCode As String
    Public Property quantity As Double
    Public Property index As String
    Public amount As Valor
    Public Property reason As String
End Class

Public Class Media
    Public Property url As String
    Public Property contentType As String
End Class

''' <summary>
''' One offer in a dispute; metadata bounds it by maxAmount and by lists of allowed extra minutes
''' and reasons.
''' </summary>
Public Class alternativesDispute
    Public Property id As String
    Public Property type As String
    Public metadata As metadataAlternativeDispute

End Class
Public Class RespostaAceitarProposta
    Public Property reason As String
    Public Property detailReason As String

End Class
Public Class RespostaRejeitarProposta
    Public Property reason As String

End Class
Public Class metadataAlternativeDispute

    Public maxAmount As Valor
    Public Property allowedsAdditionalTimeInMinutes As List(Of String)
    Public Property allowedsAdditionalTimeReasons As List(Of String)

End Class

''' <summary>
''' The amount is kept as text, so it must be parsed before any arithmetic.
''' </summary>
Public Class Valor

    Public Property value As String
    Public Property currency As String

End Class

Public Class RetornoProposta
    Public Property type As String
    Public Property IdDaNegociacao As String

    Public metadata As metadataRet

End Class
Public Class metadataRet
    Public amount As Valor
    Public Property additionalTimeInMinutes As String
    Public Property additionalTimeReason As String

End Class
Public Class HandshakeSettlement
    Public Property id As String
    Public Property code As String
    Public Property fullcode As String
    Public Property OrderId As String
    Public Property merchantId As String
    Public Property createdAt As String
    Public Property reason As String
    Public metadata As metadata
    Public Property receivedAt As String

    Public RetornoDaProposta As RetornoProposta
End Class
End Namespace
