' Models an order line, its priced add-ons and a grouping of empty option classes. Nearly every
' item field is a string, so quantities, prices and sizes must be parsed before any arithmetic.
' Only the integer, boolean and list members are typed.
Namespace PediZap
Public Class ItemPedido
    Public Property id As String
    Public Property order_id As String
    Public Property product_id As String
    Public Property product_code As String
    Public Property product_photo As String
    Public Property mktplace_code As String
    Public Property kit As String
    Public Property parent_id As String
    Public Property wishlist_itemid As String
    Public Property quantity As String
    Public Property price As String
    Public Property desconto As String
    Public Property weight As String
    Public Property altura As String
    Public Property comprimento As String
    Public Property largura As String
    Public Property prazo_entrega As String
    Public Property baixado_estoque As String
    Public Property description As String
    Public Property product_name As String
    Public Property complemento As String
    Public Property obs As String
    ''' <summary>
    ''' The integer defaults to 0, while unset string fields stay Nothing. Both IdVinculo and
    ''' IndiceAgru also appear on extras, so the two can carry matching values.
    ''' </summary>
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
    ''' <summary>
    ''' A new instance starts unmarked, so only code that sets this flag changes it.
    ''' </summary>
    Public Property Excluir As Boolean = False
    ''' <summary>
    ''' The list is not created here; it is Nothing until assigned, so check it before iterating.
    ''' </summary>
    Public Property extras As List(Of extras)
End Class

Public Class extras
    Public Property quantity As String
    Public price As String
    Public Property product_name As String
    Public Property product_code As String
    Public Property vinculo As String
    Public Property IdVinculo As Integer
    Public Property IndiceAgru As String
End Class

Public Class items
    Public Borda() As Borda
    Public TipodeMassa() As TipodeMassa
    Public Sabor() As Sabor
End Class

Public Class Borda
End Class

Public Class TipodeMassa
End Class

Public Class Sabor
End Class
End Namespace
