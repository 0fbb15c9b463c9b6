Namespace DeliveryMuch
''' <summary>
''' Member names are the JSON keys, so their spelling must stay exactly as declared.
''' </summary>
Public Class TempoEntregaRetirada

    'This is only used for serialization.
    'The VB.NET intellisense might
    ' provide an option that props up
    ' a bunch of auto refactor code, but
    ' that is for business rules only and
    ' not for data interchange (as we're
    ' doing here with JSON).

    Public Property delivery_time As Integer
    Public Property pickup_time As Integer


End Class
End Namespace
