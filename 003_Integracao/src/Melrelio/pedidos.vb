' Holds orders as plain data with no logic of its own. Pedidos wraps an array of Pedido, and each
' Pedido nests payment, store, user, address, a status array and a products array, whose entries
' carry their own modifiers arrays.
Namespace Melrelio
Public Class Pedidos
    ''' <summary>
    ''' An array declared without a size is Nothing until assigned, so check it before looping.
    ''' </summary>
    Public pedido() As Pedido
End Class
Public Class Pedido
    Public Property _id As String

    ''' <summary>
    ''' Nested objects and arrays are public fields, not properties, so tools that list only
    ''' properties will not see them.
    ''' </summary>
    Public payment As payment
    Public rating As rating
    Public externalVendors As externalVendors
    Public Property delivery As Boolean
    Public Property canceled As String
    Public Property scheduled As Boolean
    Public Property created_at As String
    Public Property updated_at As String
    Public Property network As String
    Public Property sequential As String
    Public store As store
    Public user As user
    Public address As address
    ''' <summary>
    ''' Money values are strings, so sums need parsing first.
    ''' </summary>
    Public Property discount As String
    Public Property subtotal As String
    Public Property deliveryTax As String
    ''' <summary>
    ''' The brackets let the keyword Date serve as a property name.
    ''' </summary>
    Public Property [Date] As String
    Public Property Notes As String
    Public Property document As String
    Public Property ip As String
    Public Property change As String
    Public Property source As String
    Public status() As status
    Public Property total As String
    Public Property scheduledDate As String
    Public products() As products
End Class
Public Class products
    Public Property id As String
    Public Property name As String
    Public Property quantity As String
    Public Property notes As String
    Public Property total As String
    Public Property externalVendorCode As String
    ''' <summary>
    ''' Unlike its neighbours this is an Integer, so unset means 0.
    ''' </summary>
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
    Public modifiers() As modifiers
End Class
Public Class modifiers
    Public Property id As String
    Public Property name As String
    Public Property quantity As String
    Public Property notes As String
    Public Property total As String
    Public Property externalVendorCode As String
    Public Property vinculo As String
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
    Public Property QtdeDaPizza As Double
End Class
Public Class payment
    Public Property refunded As Boolean
    Public Property online As String
    Public Property pix As Boolean
    Public Property name As String
    Public Property cod As String
    Public Property externalVendorCode As String
End Class
End Namespace
