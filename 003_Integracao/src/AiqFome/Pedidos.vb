' Describes order and store data as behaviour-free classes. PedidoDetail wraps one
' DataPedidoDetail, which nests line items, a customer with an address, a payment method with its
' service fee, the store and a timeline. Items and its three sub-entry types all carry IdVinculo
' and IndiceAgru, typed Integer in the sub-entries but String in Items. stores wraps an array of
' DataStore summaries, and storeId holds a single store identifier. Timestamps and most amounts
' are strings, so callers must parse them.
Namespace AiqFome
Public Class PedidoDetail
    Public data As DataPedidoDetail

End Class
''' <summary>
''' Scalar values are properties while nested objects are public fields, so reflection that looks
''' only at properties would not reach the nested parts.
''' </summary>
Public Class DataPedidoDetail
    Public Property id As String
    Public Property delivery_time As String
    Public Property created_at As String
    Public Property is_ready As Boolean
    Public Property is_read As Boolean
    Public Property is_cancelled As Boolean
    Public Property order_observations As String
    Public Property is_pickup As Boolean
    Public Property pickup_at As String
    Public Property coupon_hash As String
    ''''''''''''''''''Objetos
    Public items As Items()
    Public user As user
    Public payment_method As payment_method
    Public store As store
    Public timeline As timeline
End Class

Public Class Items
    Public Property id As String
    Public Property name As String
    Public Property sku As String
    Public Property category_name As String
    Public Property size As String
    ''' <summary>
    ''' Prices and quantity are strings here, so arithmetic needs explicit parsing with a chosen
    ''' culture, since a comma or point decimal separator changes the parsed value.
    ''' </summary>
    Public Property unit_value As String
    Public Property promotional_value As String
    Public Property quantity As String
    Public Property discount_tax As String
    Public Property description As String
    Public Property observations As String
    ''' <summary>
    ''' IdVinculo is a String here but an Integer in the sub-entry classes, so comparing an item
    ''' with its sub-entries needs a conversion.
    ''' </summary>
    Public Property IdVinculo As String
    Public Property IndiceAgru As String


    Public order_mandatory_items As order_mandatory_items()
    Public order_additional_items As order_additional_items()
    Public order_item_subitems As order_item_subitems()
End Class
Public Class order_item_subitems
    Public Property id As String
    Public Property name As String
    Public Property nome As String
    Public Property description As String
    Public Property sku As String
    Public Property vinculo As String
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
End Class
Public Class order_additional_items
    Public Property name As String
    Public Property value As String
    Public Property sku As String
    Public Property vinculo As String
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
End Class
Public Class order_mandatory_items
    Public Property group As String
    Public Property name As String
    Public Property value As String
    Public Property sku As String
    Public Property vinculo As String
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
End Class
Public Class user
    Public Property name As String
    Public Property surname As String
    Public Property email As String
    Public Property phone_number As String
    Public Property mobile_phone As String
    Public address As address
End Class
Public Class address
    Public Property street_name As String
    Public Property number As String
    Public Property complement As String
    Public Property reference As String
    Public Property phone As String
    Public Property mobile_phone As String
    Public Property neighborhood_name As String
    Public Property city_name As String
    Public Property state_uf As String
End Class
Public Class payment_method
    Public Property name As String
    Public Property subtotal As String
    Public Property delivery_tax As String
    Public Property total As String
    Public Property [change] As String
    Public Property coupon_value As String
    Public Property pre_paid As Boolean
    ''' <summary>
    ''' Unlike the string amounts above, the fee split is held as Double values in store, aiq and
    ''' total.
    ''' </summary>
    Public service_fee As service_fee
End Class
Public Class service_fee
    Public Property store As Double
    Public Property aiq As Double
    Public Property total As Double
End Class

Public Class store
    Public Property name As String
    Public Property phones As String
    Public Property preparation_time As String
End Class
Public Class timeline
    Public Property created_at As String
    Public Property read_at As String
    Public Property cancelled_at As String
    Public Property ready_at As String
    ''' <summary>
    ''' The timezone is kept as its own string beside the timestamps, and these classes do no
    ''' conversion of the times.
    ''' </summary>
    Public Property timezone As String
End Class
Public Class storeId
    Public Property store_id As String
End Class
Public Class stores
    ''' <summary>
    ''' Like the item array, this stays Nothing until assigned, so check it before iterating over
    ''' the stores.
    ''' </summary>
    Public data As DataStore()

End Class
Public Class DataStore
    Public Property id As String
    Public Property name As String
    Public Property status As String
    Public Property city_name As String
    Public Property uf As String
End Class
End Namespace
