' Plain data shapes for a CardapioWeb order: payments, line items with their chosen options, and a
' cancellation reason. The classes hold no logic. Their lowercase member names are kept as they
' stand, so Newtonsoft.Json matches them by default to JSON keys of the same name. An item nests a
' list of optionx entries, and MotivoCancelamento nests one data object.
Imports JWT
Imports Newtonsoft.Json
Imports RestSharp

Namespace CardapioWeb
Public Class payment
    Public Property total As String
    Public Property status As String
    Public Property card_brand As String
    Public Property change_for As String
    Public Property card_number As String
    Public Property observation As String
    ''' <summary>
    ''' payment_fee is the only numeric member here; total and the other amounts stay strings, so
    ''' any arithmetic needs a parse first.
    ''' </summary>
    Public Property payment_fee As Double
    Public Property payment_type As String
    Public Property payment_method As String
End Class

''' <summary>
''' This shares the name item with Integracao.ZENVAFENPedido.item, so code importing both namespaces must
''' qualify it.
''' </summary>
Public Class item
    Public Property item_id As String
    Public Property order_item_id As String
    Public Property external_code As String
    Public Property name As String
    Public Property quantity As String
    Public Property unit_price As String
    Public Property total_price As String
    Public Property kind As String
    Public Property status As String
    Public Property [observation] As String
    ''' <summary>
    ''' This is a field with no initializer, so it is Nothing until it is assigned or filled when
    ''' the object is deserialized.
    ''' </summary>
    Public options As List(Of optionx)
End Class
Public Class optionx
    Public Property option_id As String
    Public Property external_code As String
    Public Property name As String
    Public Property quantity As String
    Public Property unit_price As String
    Public Property option_group_id As String
    Public Property option_group_name As String
End Class

Public Class MotivoCancelamento
    ''' <summary>
    ''' It is created eagerly, so a new MotivoCancelamento serializes with a nested data object and
    ''' cancellation_reason can be set without a null check.
    ''' </summary>
    Public data As New data
End Class

Public Class data
    Public Property cancellation_reason As String
End Class

End Namespace
