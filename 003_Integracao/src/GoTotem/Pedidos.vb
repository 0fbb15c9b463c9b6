' Plain data holders for GoTotem orders: a counter order with its payments and an optional
' customer, a table order identified by table and tab numbers, a payment statement that adds a
' service charge, and the line item all three share. Amounts are Double, and items nest lists of
' sub-items.
Namespace GoTotem
Public Class PedidoBalcao
    Public Property consumo As String
    Public Property itens As List(Of item)
    Public Property observacao As String
    Public Property pagamentos As List(Of pagamento)
    Public Property numero As String
    Public Property numeroPedido As String
    Public Property subtotal As Double
    Public Property desconto As Double
    Public Property valorTotal As Double
    Public Property cupom As String
    ''' <summary>
    ''' Declared as a public field rather than a property, unlike every other member of these
    ''' classes.
    ''' </summary>
    Public cliente As Cliente
End Class

Public Class PedidoMesa
    Public Property numeroMesa As String
    Public Property numeroComanda As String
    Public Property itens As List(Of item)
    Public Property observacao As String
    Public Property numeroPedido As String
    Public Property subtotal As Double
    Public Property desconto As Double
    Public Property valorTotal As Double
End Class

Public Class extratoPagamento

    Public Property nome As String
    Public Property itens As List(Of item)
    Public Property subtotal As Double
    Public Property servico As Double
    Public Property desconto As Double
    Public Property valorTotal As Double

End Class

Public Class Cliente
    Public Property cpfCnpj As String
    Public Property nome As String
    Public Property telefone As String
End Class

''' <summary>
''' Line item used by counter orders, table orders and payment statements; valorTotal is stored as
''' received, not computed from quantidade and valorUnitario.
''' </summary>
Public Class item

    Public Property observacao As String
    Public Property quantidade As Double
    Public Property sku As String
    Public Property valorUnitario As Double
    Public Property valorTotal As Double
    Public Property subItens As List(Of subItens)

End Class

End Namespace
