Namespace DeliveryMuch
Public Class PedidoLogistica

    'This is only used for serialization.
    'The VB.NET intellisense might
    ' provide an option that props up
    ' a bunch of auto refactor code, but
    ' that is for business rules only and
    ' not for data interchange (as we're
    ' doing here with JSON).

    Public Property id As String
    Public Property title As String
    ''' <summary>
    ''' customer and address are public fields. Newtonsoft.Json serializes them alongside the
    ''' properties, using these exact names as keys.
    ''' </summary>
    Public customer As customer
    Public address As Address
    Public Property delivery_area_id As Integer
    Public Property preparation_time As Integer
    Public Property estimated_time As Integer
    Public Property subtotal As Double
    Public Property payment_method As String

End Class

Public Class customer
    Inherits Consumer
End Class
End Namespace
