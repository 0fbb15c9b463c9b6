' Plain data classes describe an order: Order carries customer, address, payment and total values,
' plus nested collections of items, pizzas, combos, additionals and promotion groups. Pedido wraps
' one Order under a code, and pedidos wraps a list of them. Orders is Order under a second name
' with no added members. None of these types has behavior, so their text amounts are never parsed
' here.
Imports System.Collections.Generic
Namespace NeemoPedido
Public Class Order

    ''' <summary>
    ''' id defaults to 0 and payment_online to False. Every other scalar is a String defaulting to
    ''' "", so amounts such as tax, sub_total and total are held as text.
    ''' </summary>
    Property id As Integer = 0
    Property restaurante_id As String = ""
    Property name As String = ""
    Property email As String = ""
    Property phone As String = ""
    Property cpf As String = ""
    ''' <summary>
    ''' The name is bracketed because Date is a reserved keyword in Visual Basic.
    ''' </summary>
    Property [date] As String = ""
    Property updated_at As String = ""
    Property status As String = ""
    Property tax As String = ""
    Property voucher_code As String = ""
    Property voucher_discount As String = ""
    Property payment_method As String = ""
    Property notes As String = ""
    Property street As String = ""
    Property cep As String = ""
    Property number As String = ""
    Property city As String = ""
    Property neighborhood As String = ""
    Property complement As String = ""
    Property reference_point As String = ""
    Property forma_entrega As String = ""
    Property order_number As String = ""
    Property troco As String = ""
    Property client_id As String = ""
    Property client_observacao As String = ""
    Property payment_online As Boolean = False
    Property latitude As String = ""
    Property longitude As String = ""
    Property cpf_in_note As String = ""
    Property printed As String = ""
    Property total_discount As String = ""
    Property taxa_extra As String = ""
    Property taxa_extra_title As String = ""
    Property sub_total As String = ""
    Property total As String = ""
    Property scheduled_at As String = ""
    ''' <summary>
    ''' These nested members are public fields rather than properties and have no initializer. Each
    ''' stays Nothing until assigned, so check it before iterating.
    ''' </summary>
    Public Payment As Payments
    Public Vouchers As Vouchers()
    Public ItemOrder As List(Of ItemOrder)
    Public PizzaOrders As List(Of PizzaOrders)
    Public ComboOrders As List(Of ComboOrders)
    Public FidelityProgram As FidelityProgram
    Public OrderAdditionals As OrderAdditionals()
    Public PromotionGroupOrders As PromotionGroupOrders()
End Class
Public Class Orders
    Inherits Order
End Class
Public Class Pedido
    Property code As String = ""
    Public Order As Order
End Class
Public Class pedidos
    Property code As String = ""
    Public Orders As List(Of Order)
End Class
Public Class PromotionGroupOrders
    Property name As String = ""
    Property notes As String = ""
    Property quantity As String = ""
    Property ref As String = ""
    Property value As String = ""
    Public Products As Products()
End Class
End Namespace
Namespace NeemoPedido
''' <summary>
''' Unlike Order's, these String properties have no initializer, so they start as Nothing rather
''' than "".
''' </summary>
Public Class Products
    Property id As String
    Property type As String
    Property name As String
    Property calculation As String
    Property quantity As String
    Property ref As String
    Public Options As Options()
    Public ComplementCategories As ComplementCategories()
    Property subtotal As String
End Class
End Namespace
Namespace NeemoPedido
Public Class Options
    Property id As String
    Property title As String
    Property price_un As String
    Property quantity As String
    Property ref As String
    Property ref_sabor_tamanho As String
    Property ref_variacao As String
    ''' <summary>
    ''' ComplementCategories also appears on Products, so complements can hang off a product or off
    ''' one of its options.
    ''' </summary>
    Public ComplementCategories As ComplementCategories()
    Property subtotal As String
End Class

End Namespace
