' Holds the data of an order line item and its chosen options. The lower-case and snake_case
' properties mirror the fields of the incoming order payload, and a second group of properties
' sits beside them in each class. Each Items holds its Options in a list, and both classes carry
' the same IdVinculo, Vinculo and CodigoProduto trio. Prices, quantities, discounts and tax values
' are Decimal.
Namespace GloriaFood
Public Class Items
    Public Property id As String
    Public Property name As String
    Public Property instructions As String
    Public Property type As String
    Public Property type_id As String
    Public Property parent_id As String
    Public Property total_item_price As Decimal
    Public Property tax_type As String
    Public Property tax_value As Decimal
    Public Property tax_rate As Decimal
    Public Property price As Decimal
    Public Property quantity As Decimal
    Public Property item_discount As Decimal
    Public Property cart_discount As Decimal
    Public Property cart_discount_rate As Decimal
    ''' <summary>
    ''' Has no initializer, so it stays Nothing until it is assigned. Callers must check it before
    ''' they iterate.
    ''' </summary>
    Public Property options As List(Of Options)
    Public Property coupon As String

    Public Property Excluir As Boolean
    Public Property IdVinculo As Integer
    ''' <summary>
    ''' These string properties start as an empty string rather than Nothing, so they can be
    ''' compared or concatenated without a null check. Excluir starts as False and IdVinculo as 0.
    ''' </summary>
    Public Property Vinculo As String = ""
    Public Property IndiceAgru As String = ""
    Public Property CodigoProduto As String = ""
    Public Property Vinculo1 As String = ""
    Public Property IndiceAgru1 As String = ""
    Public Property CodigoProduto1 As String = ""
End Class
Public Class Options
    Public Property id As String
    Public Property name As String
    Public Property group_name As String
    Public Property type As String
    Public Property type_id As String
    Public Property quantity As Decimal
    Public Property price As Decimal
    Public Property IdVinculo As Integer
    ''' <summary>
    ''' Starts empty like the matching properties on Items, so an option and its parent item can be
    ''' handled in the same way.
    ''' </summary>
    Public Property Vinculo As String = ""
    Public Property CodigoProduto As String = ""
End Class
End Namespace
