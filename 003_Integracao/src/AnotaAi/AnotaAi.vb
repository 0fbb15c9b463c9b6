' Plain data classes with no behaviour, nested under the root class infoPedido, which links to the
' merchant, payments, customer, items, pdv, delivery-address and discounts objects. Items hold a
' list of subItems, and the delivery address holds its coordinates. Every value is a String except
' pdv.status and payments.prepaid, which are Boolean, so numbers such as totals, prices and
' coordinates are kept as text. Some links are public fields rather than properties.
Namespace AnotaAi
Public Class deliveryAddress
    Public Property formattedAddress As String
    Public Property country As String
    Public Property state As String
    Public Property city As String
    ''' <summary>
    ''' A public field rather than a property, with latitude and longitude kept as text, so callers
    ''' must parse them before doing any arithmetic.
    ''' </summary>
    Public coordinates As coordinates
    Public Property neighborhood As String
    Public Property streetName As String
    Public Property streetNumber As String
    Public Property postalCode As String
    Public Property reference As String
    Public Property complement As String
End Class
Public Class coordinates
    Public Property latitude As String
    Public Property longitude As String
End Class


Public Class infoPedido
    Public Property menu_version As String
    Public Property check As String
    Public Property time_max As String
    Public Property id As String
    Public Property salesChannel As String
    Public Property shortReference As String
    Public Property createdAt As String
    Public Property type As String
    Public merchant As merchant
    Public payments() As payments
    Public customer As customer
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until it is assigned; the same holds for payments
    ''' and discounts, so callers should check for Nothing before looping over them.
    ''' </summary>
    Public items As items()
    Public Property observation As String
    Public Property total As String
    Public Property qr_description As String
    Public pdv As pdv
    Public Property deliveryFee As String
    Public deliveryAddress As deliveryAddress
    Public discounts As discounts()
End Class

''' <summary>
''' This class declares no members, so an instance carries no data.
''' </summary>
Public Class merchant
End Class
Public Class customer
    Public Property id As String
    Public Property name As String
    Public Property phone As String
End Class

Public Class pdv
    Public Property status As Boolean
    Public Property mode As String
    Public Property table As String
    Public Property ticket As String
End Class
Public Class discounts
    Public Property amount As String
    Public Property tag As String
End Class

Public Class payments
    Public Property name As String
    Public Property code As String
    Public Property cardSelected As String
    Public Property externalId As String
    Public Property changeFor As String
    Public Property prepaid As Boolean
End Class


Public Class items
    ''' <summary>
    ''' id is the only member that starts as an empty string; every other String member starts as
    ''' Nothing.
    ''' </summary>
    Public Property id As String = ""
    Public Property name As String
    Public Property quantity As String
    Public Property observation As String
    Public Property price As String
    Public Property unitPrice As String
    Public Property new_unitPrice As String
    Public Property total As String
    Public Property totalPrice As String
    Public Property new_totalPrice As String
    Public Property externalId As String
    Public Property externalCode As String
    ''' <summary>
    ''' The list stays Nothing until it is assigned, so an item with no sub-items has Nothing here
    ''' rather than an empty list.
    ''' </summary>
    Public subItems As List(Of subItems)
    Public Property IdVinculo As String
    Public Property IndiceAgru As String

End Class
Public Class subItems
    Public Property id As String
    Public Property id_parent As String
    Public Property name As String
    Public Property quantity As String
    Public Property price As String
    Public Property unitPrice As String
    Public Property new_unitPrice As String
    Public Property total As String
    Public Property totalPrice As String
    Public Property new_totalPrice As String
    Public Property externalCode As String
    Public Property externalId As String
    ''' <summary>
    ''' IdVinculo and IndiceAgru are also declared on items with the same types, so items and their
    ''' sub-items share these two members.
    ''' </summary>
    Public Property IdVinculo As String
    Public Property vinculo As String
    Public Property IndiceAgru As String

End Class

End Namespace
