Namespace DeliveryMuch
Public Class Product

    'This is only used for serialization.
    'The VB.NET intellisense might
    ' provide an option that props up
    ' a bunch of auto refactor code, but
    ' that is for business rules only and
    ' not for data interchange (as we're
    ' doing here with JSON).

    Public Property id As String
    Public Property id_erp As String
    Public Property name As String
    Public Property description As String
    Public Property quantity As Double
    Public Property total_price As Double
    Public Property image As String
    Public Property comment As String
    Public Property IdVinculo As Integer

    ''' <summary>
    ''' These are public fields, not properties, but Newtonsoft.Json still includes them. Renaming
    ''' any member here changes its JSON key.
    ''' </summary>
    Public size_options As SizeOption
    Public groups As Group()
End Class

Public Class Group
    Public subgroups As Subgroup()
End Class

Public Class Subgroup
    Public Property name As String
    Public items As Item()
End Class

Public Class Item
    Public Property id_erp As String
    Public Property name As String
    Public Property description As String
    Public Property quantity As Double
    Public Property price As Double
    Public Property IdVinculo As Integer
    Public Property vinculo As String
End Class

End Namespace
