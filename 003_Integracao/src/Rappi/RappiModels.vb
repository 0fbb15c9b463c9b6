' Plain data classes for orders, stores and events from the Rappi service, with no logic of their
' own. A Pedido groups an order_detail, a customer and a store. The order_detail holds the totals
' (with charges and other_totals), billing data, a delivery discount and an array of items, and
' each item carries its own array of subitems. Every amount, quantity and time is a String, so
' callers must convert before doing arithmetic. The lowercase class and member names are used as
' JSON keys, so renaming one changes the key it is matched to.
Imports Newtonsoft.Json

Namespace Rappi

#Region "PEDIDO"
Public Class token
    Property access_token As String
    Property scope As String
    Property expires_in As String
    ''' <summary>
    ''' Declared without an As clause, so this property is typed Object, like delivery_method in
    ''' order_detail.
    ''' </summary>
    Property token_type
End Class
Public Class Pedidos

    ''' <summary>
    ''' Array field with no initializer, so it stays Nothing until filled; check it before looping.
    ''' </summary>
    Public Pedido() As Pedido
End Class
Public Class Pedido
    Public order_detail As order_detail
    Public customer As customer
    Public store As store
End Class
Public Class order_detail
    Property order_id As String
    Public billing_information As billing_information

    Public totals As totals

    Public items() As items

    Property cooking_time As String
    Property min_cooking_time As String
    Property max_cooking_time As String

    Property created_at As String
    Property delivery_method
    Property payment_method As String

    Public delivery_discount As delivery_discount

End Class
Public Class store
    Property internal_id As String
    Property external_id As String
    Property name As String
End Class
Public Class delivery_discount
    Property total_percentage_discount As String
    Property total_value_discount As String
End Class
Public Class items
    ''' <summary>
    ''' Every String here defaults to "" and IdVinculo to 0, so a member never set reads as empty
    ''' instead of Nothing. The subitems array has no default and can still be Nothing.
    ''' </summary>
    Property sku As String = ""
    Property id As String = ""
    Property name As String = ""
    Property type As String = ""
    Property comments As String = ""
    Property unit_price_with_discount As String = ""
    Property unit_price_without_discount As String = ""
    Property percentage_discount As String = ""
    Property quantity As String = ""
    Property Vinculo As String = ""
    Property IndiceAgru As String = ""
    Property IdVinculo As Integer = 0
    ''' <summary>
    ''' Same shape as the outer items, minus comments and IndiceAgru, nested one level per item.
    ''' </summary>
    Public subitems() As subitems

End Class
Public Class subitems
    Property sku As String = ""
    Property id As String = ""
    Property name As String = ""
    Property type As String = ""
    Property unit_price_without_discount As String = ""
    Property unit_price_with_discount As String = ""
    Property percentage_discount As String = ""
    Property quantity As String = ""
    Property Vinculo As String = ""
    Property IdVinculo As Integer = 0
End Class
''' <summary>
''' Amounts are strings, for example "12.50", and must be parsed before any sum or comparison.
''' </summary>
Public Class totals
    Property total_products_with_discount As String
    Property total_products_without_discount As String
    Property total_other_discounts As String
    Property total_order As String
    Property total_to_pay As String
    Public charges As charges
    Public other_totals As other_totals

End Class
Public Class charges

    Property shipping As String
    Property service_fee As String
End Class
Public Class other_totals
    Property tip As String
    Property total_rappi_pay As String
    Property total_rappi_credits As String
End Class
Public Class billing_information
    Property address As String
    Property billing_type As String
    Property document_number As String
    Property document_type As String
    Property email As String
    Property name As String
    Property phone As String
End Class
Public Class customer
    Property document_number As String
    Property first_name As String
    Property last_name As String
    Property phone_number As String
End Class

#End Region
#Region "LOJA"
Public Class lojas
    Public stores() As stores
End Class
Public Class stores
    Property integrationId As String
    Property rappiId As String
    Property name As String

End Class
#End Region
#Region "EVENTS"
''' <summary>
''' Has no members yet, so an instance carries no data.
''' </summary>
Public Class listaEvents
End Class
Public Class events
    ''' <summary>
    ''' The brackets escape the Visual Basic keyword Event so it can be used as a property name.
    ''' </summary>
    Property [event] As String
    Property event_time As String
    Public additional_information As additional_information
End Class
Public Class additional_information
    Property eta_to_store As String
End Class
#End Region
End Namespace
