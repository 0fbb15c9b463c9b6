' Plain data holders for order line items: bodyItensPedido wraps a list of ItemPedido records, and
' each ItemPedido keeps quantity and prices as strings alongside codes, description and a set of
' flags and indexes that this code only stores.
Namespace DeliveryDireto
Public Class bodyItensPedido
    ''' <summary>
    ''' This is a public field, not a property, and it stays Nothing until a list is assigned.
    ''' </summary>
    Public item As List(Of ItemPedido)
End Class
Public Class ItemPedido
    Public Property codPedido As String
    ''' <summary>
    ''' sequencia is the only numeric field typed Int32 here besides IdVinculo and Indice; quantity
    ''' and prices remain strings.
    ''' </summary>
    Public Property sequencia As Int32
    Public Property quantidade As String
    Public Property vlrUnitLiq As String
    Public Property vlrUnitLiqAux As String
    Public Property codProdutoPdv As String
    Public Property codTipoProdutoPdv As String
    Public Property codProdutoBasePdv As String
    Public Property descricao As String
    Public Property codUnidade As String
    Public Property obsItem As String
    Public Property extras As String
    Public Property Processado As Boolean
    Public Property IndiceAgru As String
    Public Property IdVinculo As Int32
    ''' <summary>
    ''' Starts as an empty string, so a new instance never has Vinculo as Nothing unless it is set
    ''' that way.
    ''' </summary>
    Public Property Vinculo As String = ""
    Public Property VendaFracaoMeio As Boolean
    Public Property VendaFracaoTerco As Boolean
    Public Property VendaFracaoQuarto As Boolean
    Public Property VendaFracaoQuinto As Boolean
    Public Property VendaFracao75PorCento As Boolean
    ''' <summary>
    ''' Starts at 0 on every new instance.
    ''' </summary>
    Public Property Indice As Integer = 0
    Public Property tipoCalculo As String
End Class
End NameSpace
