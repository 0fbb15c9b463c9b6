' Describes the shape of an order record and of a token reply as plain data classes with no logic
' of their own. An order (Pedido) holds one customer, a service, price rules and an array of
' items. Each item holds products, each product holds parts, and each part's customization groups
' additionals, others and an edge, all ending in options. Amounts, quantities and dates are kept
' as strings, so any arithmetic or date handling must parse them first.
Namespace Wabiz
Public Class Pedido
    Public Property orderNumber As Integer
    ''' <summary>
    ''' Holds the order status as text; it is a String, not an instance of the status class declared
    ''' below.
    ''' </summary>
    Public Property status As String
    Public Property internalKey As String
    Public Property dateTime As String
    Public Property obs As String
    Public Property obsClient As String
    Public customer As customer
    Public items As items()
    Public service As service
    Public priceRules As priceRules
    Public Property total As String
    Public Property discounts As String


End Class

Public Class RetornoToken
    Public Property access_token As String

End Class

Public Class priceRules
    Public Property partitionPriceMode As String
    Public Property extrasPriceMode As String

End Class

Public Class service
    Public Property type As String
    ''' <summary>
    ''' The service, delivery and internalDelivery each hold their own payment, so payment data can
    ''' appear at more than one level of the same order.
    ''' </summary>
    Public delivery As delivery
    Public payment As payment
    Public internalDelivery As internalDelivery
    Public Property tableCode As String
    Public Property tablePassword As String
    Public Property datetime As String
    Public Property scheduleDatetime As String

End Class

Public Class delivery
    Public Property address As String
    Public Property city As String
    Public Property compl As String
    Public Property number As String
    Public payment As payment
    Public Property postalCode As String
    Public Property referencePoint As String
    Public Property region As String
    Public Property state As String
    Public Property tax As String

End Class

Public Class payment
    Public Property externalCode As String
    Public Property type As String
    Public Property value As String

End Class

Public Class internalDelivery
    Public Property info As String
    Public payment As payment

End Class

Public Class items
    ''' <summary>
    ''' Products sit one level down inside each items entry, so reading every product means walking
    ''' items() and then each entry's products().
    ''' </summary>
    Public products As products()

End Class

Public Class products
    Public Property pos As String
    Public Property qty As String
    Public Property price As String
    Public Property unity As String
    Public parts As parts()
    Public Property discount As String

End Class
Public Class parts

    Public Property name As String
    Public Property price As String
    Public Property externalCode As String
    Public Property IdVinculo As Integer
    ''' <summary>
    ''' Extras for this part: additionals and others are arrays of named groups, while edge is a
    ''' single group; each group lists its options.
    ''' </summary>
    Public customization As customization
    Public Property obs As String

End Class
Public Class customization

    Public additionals As additionals()
    Public others As others()
    Public edge As edge

End Class

Public Class additionals
    Public Property name As String
    Public Property IdVinculo As Integer
    Public options As options()

End Class

Public Class others

    Public Property name As String
    Public Property IdVinculo As Integer
    Public options As options()

End Class
Public Class options

    Public Property externalCode As String
    Public Property name As String
    ''' <summary>
    ''' Starts as False, so an option keeps False unless the incoming data sets it to True.
    ''' </summary>
    Public Property acceptPartition As Boolean = False
    Public Property price As String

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

Public Class customer

    Public Property name As String
    Public Property email As String
    Public Property phoneCode As String
    Public Property phoneNumber As String
    Public Property document As String
    Public Property phone As String

End Class
Public Class status

    Public Property success As Boolean
    Public message As Message

End Class
Public Class edge
    Public Property name As String
    Public options As options()

End Class

End Namespace
