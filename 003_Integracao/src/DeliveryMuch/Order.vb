' Describes a paged list of orders as data-only classes with no methods. Orders carries the paging
' counters and a list of Order, and each Order links to its consumer, fees, payment, delivery form
' and product array. Address is used by both Company and DeliveryForm, and Payment holds a
' PaymentForm that can point to a Card. Nested objects are public fields, while scalar values are
' properties.
Namespace DeliveryMuch
''' <summary>
''' The paging counters are plain integers with nothing tying total, limit, page, pages and offset
''' together, and docs stays Nothing until something assigns it.
''' </summary>
Public Class Orders
    Public Property total As Integer
    Public Property limit As Integer
    Public Property page As Integer
    Public Property pages As Integer
    Public Property offset As Integer
    Public docs As List(Of Order)
End Class

''' <summary>
''' Created and updated times are kept as strings, so no date parsing happens here; products is an
''' array, while Orders.docs is a List.
''' </summary>
Public Class Order
    Public Property id As String
    Public Property code As String
    Public Property created_at As String
    Public Property updated_at As String
    Public company As CompanySummary
    Public consumer As Consumer
    Public fees As fees
    Public payment As Payment
    Public delivery_form As DeliveryForm
    Public products As Product()
    Public Property status As String
    Public Property stage As String
    Public Property integrated As Boolean
    Public Property viewed As Boolean
    Public Property cancellation_reason As String
    Public Property cancellation_description As String
    Public Property cancellation_description_consumer As String
End Class

''' <summary>
''' CompanySummary and Category declare no members, so they hold no data.
''' </summary>
Public Class CompanySummary
End Class

Public Class Consumer
    Public Property id As String
    Public Property name As String
    Public Property phone As String
End Class

Public Class fees
    Public Property service_fee As Double
End Class

''' <summary>
''' Score, minimum_order_price and the times are strings rather than numbers, categories holds a
''' single Category rather than a collection, and Order points to CompanySummary rather than this
''' class.
''' </summary>
Public Class Company
    Public Property id As String
    Public Property name As String
    Public Property slug As String
    Public Property phone As String
    Public Property description As String
    Public Property cnpj As String
    Public Property image As String
    Public Property score As String
    Public Property is_online As Boolean
    Public Property minimum_order_price As String
    Public Property delivery_time As String
    Public Property pickup_time As String
    Public address As Address
    Public categories As Category
End Class

Public Class Address
    Public Property street As String
    Public Property number As String
    Public Property complement As String
    Public Property reference As String
    Public Property district As String
    Public Property city As String
    Public Property state As String
    Public Property state_acronym As String
    Public Property postal_code As String
    Public Property lat As Double
    Public Property lng As Double
End Class

Public Class Category
End Class

Public Class Coupon
    Public Property code As String
    Public Property discount As Double
End Class

Public Class DeliveryForm
    Public Property method As String
    Public Property estimated_time As Integer
    Public address As Address
End Class

''' <summary>
''' Payment and PaymentForm each keep their own change value, and total is stored as given rather
''' than computed from subtotal and delivery.
''' </summary>
Public Class Payment
    Public coupon As Coupon
    Public payment_form As PaymentForm
    Public Property delivery As Double
    Public Property subtotal As Double
    Public Property total As Double
    Public Property change As Double
End Class

Public Class PaymentForm
    Public Property method As String
    Public Property change As Double
    Public card As Card
End Class

Public Class Card
    Public Property name As String
End Class

''' <summary>
''' No other class in this file refers to SizeOption or Size.
''' </summary>
Public Class SizeOption
    Public Property label As String
    Public size As Size
End Class

Public Class Size
    Public Property price As Double
End Class
End Namespace
