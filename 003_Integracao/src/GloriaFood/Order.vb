' Data classes that describe a food order and a batch of orders, with no logic of their own.
' ListaOrder wraps a list of Order values together with a count. Each Order carries restaurant,
' client, payment, tax and item details, and nests client_address_parts, billing, AggregatedTaxes
' and Items objects. Every member is an auto-implemented property with no initializer, so nothing
' is computed or checked here and values are only what a caller assigns.
Namespace GloriaFood
Public Class ListaOrder

    ''' <summary>
    ''' count is stored separately, and nothing here keeps it equal to Orders.Count, so code reading
    ''' one should not assume the other matches.
    ''' </summary>
    Public Property count As Integer
    ''' <summary>
    ''' Stays Nothing until assigned, so an empty batch may appear as Nothing rather than as an
    ''' empty list.
    ''' </summary>
    Public Property Orders As List(Of Order)

End Class

Public Class Order
    Public Property id As String
    Public Property api_version As String
    Public Property type As String
    Public Property status As String
    Public Property missed_reason As String
    ''' <summary>
    ''' persons is held as text, not a number, so it must be parsed before any arithmetic.
    ''' </summary>
    Public Property persons As String
    Public Property source As String
    Public Property payment As String
    Public Property gateway_type As String
    Public Property gateway_transaction_id As String
    Public Property accepted_at As String
    Public Property fulfill_at As String
    Public Property updated_at As String
    ''' <summary>
    ''' Booleans default to False, so an unset flag reads the same as an explicit False.
    ''' </summary>
    Public Property for_later As Boolean
    Public Property instructions As String
    Public Property restaurant_id As Integer
    Public Property company_account_id As Integer
    Public Property restaurant_name As String
    Public Property restaurant_phone As String
    Public Property restaurant_country As String
    Public Property restaurant_state As String
    Public Property restaurant_city As String
    Public Property restaurant_zipcode As String
    Public Property restaurant_street As String
    Public Property restaurant_latitude As String
    Public Property restaurant_longitude As String
    Public Property restaurant_timezone As String
    Public Property restaurant_key As String
    Public Property restaurant_token As String
    Public Property currency As String
    Public Property client_id As String
    Public Property client_first_name As String
    Public Property client_last_name As String
    Public Property client_email As String
    Public Property client_phone As String
    Public Property client_address As String
    Public Property client_address_parts As client_address_parts
    Public Property client_marketing_consent As Boolean
    Public Property fulfillment_option As String
    Public Property table_number As String
    Public Property client_language As String
    Public Property integration_payment_provider As String
    ''' <summary>
    ''' Money amounts use Decimal and default to 0 when unset, so a missing amount cannot be told
    ''' apart from zero.
    ''' </summary>
    Public Property integration_payment_amount As Decimal
    Public Property used_payment_methods As List(Of String)
    Public Property card_type As String
    Public Property billing_details As billing
    Public Property pin_skipped As Boolean
    ''' <summary>
    ''' Coordinates are strings here and for the restaurant, so converting them to numbers is up to
    ''' the code reading the object.
    ''' </summary>
    Public Property latitude As String
    Public Property longitude As String
    Public Property total_price As Decimal
    Public Property sub_total_price As Decimal
    Public Property tax_type As String
    Public Property tax_value As Decimal
    Public Property tax_name As String
    ''' <summary>
    ''' tax_list holds a per-tax breakdown while tax_value is a single Decimal; nothing here ties
    ''' one to the other.
    ''' </summary>
    Public Property tax_list As List(Of AggregatedTaxes)
    Public Property coupons As List(Of String)
    Public Property items As List(Of Items)
    Public Property reference As String
End Class

Public Class client_address_parts
    Public Property street As String
    Public Property bloc As String
    Public Property floor As String
    Public Property apartment As String
    Public Property intercom As String
    Public Property more_address As String
    Public Property zipcode As String
    Public Property city As String
    ''' <summary>
    ''' full_address is stored beside the individual parts and is not built from them, so the two
    ''' can differ.
    ''' </summary>
    Public Property full_address As String

End Class

Public Class billing
    Public Property person_name As String
    Public Property person_doc_number As String
    Public Property company_name As String
    Public Property company_doc_number As String
    Public Property fiscal_address As String
    Public Property type As String
    Public Property type_prefix As String
End Class

Public Class AggregatedTaxes
    Public Property type As String
    Public Property value As Decimal
    Public Property rate As Decimal
End Class
End Namespace
