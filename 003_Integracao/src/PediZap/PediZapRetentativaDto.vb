' Data classes that hold a returned list of orders. RetornaPedido carries a record count and a
' Pedidos wrapper, which holds the list of pedido objects, so reaching one order takes two steps:
' Pedidos.pedido(i). Nothing here sets defaults, so each nested object or list stays Nothing until
' it is assigned, and callers must check each level before use. Every scalar order value is kept
' as text, so any arithmetic, date or flag logic has to parse it first.
Namespace PediZap
Public Class RetornaPedido

    ''' <summary>
    ''' This is a separate number from the list, so it can differ from Pedidos.pedido.Count.
    ''' </summary>
    Public Property totalRegistros As Integer
    ''' <summary>
    ''' Pedidos is a public field rather than a property, so code that reads only properties through
    ''' reflection will not see it.
    ''' </summary>
    Public Pedidos As Pedidos

End Class

Public Class Pedidos
    ''' <summary>
    ''' This is Nothing until assigned, even when totalRegistros is zero.
    ''' </summary>
    Public pedido As List(Of pedido)
End Class

''' <summary>
''' Each order is stored flat. Delivery and billing addresses, payment, fraud-check and invoice
''' details all sit as separate prefixed text members instead of nested objects.
''' </summary>
Public Class pedido
    Public Property id As String
    ''' <summary>
    ''' cadastro is a field, like itens below.
    ''' </summary>
    Public cadastro As Cadastro

    Public Property vendedor_id As String
    Public Property mktplace_id As String
    Public Property mktplace_reference As String
    ''' <summary>
    ''' Money values such as this one are strings and must be parsed before any sum or comparison.
    ''' </summary>
    Public Property entrega_valor As String
    Public Property entrega_metodo As String
    Public Property entrega_servico As String
    Public Property entrega_descricao As String
    Public Property entrega_rastreiocodigo As String
    Public Property entrega_rastreiolink As String
    Public Property promocao_id As String
    Public Property promocao_codigo As String
    Public Property promocao_desconto As String
    Public Property subtotal As String
    Public Property desconto As String
    Public Property acrescimo As String
    Public Property total As String
    Public Property status As String
    Public Property wishlist_id As String
    Public Property wishlist_msgde As String
    Public Property wishlist_msgtxt As String
    Public Property entrega_prazo_unidade As String
    Public Property entrega_prazo_qtde As String
    Public Property items_quantity As String
    ''' <summary>
    ''' items_quantity is separate text and is not derived from this collection.
    ''' </summary>
    Public itens As itens
    Public Property items_weight As String
    Public Property items_desconto As String
    Public Property acrescimo_id As String
    ''' <summary>
    ''' Dates are raw strings with no format enforced here.
    ''' </summary>
    Public Property data As String
    Public Property observacao As String
    Public Property end_entrega_descricao As String
    Public Property end_entrega_endereco As String
    Public Property end_entrega_numero As String
    Public Property end_entrega_complemento As String
    Public Property end_entrega_referencia As String
    Public Property end_entrega_bairro As String
    Public Property end_entrega_cidade As String
    Public Property end_entrega_cep As String
    Public Property end_entrega_uf As String
    Public Property end_entrega_pais As String
    Public Property end_cobranca_endereco As String
    Public Property end_cobranca_numero As String
    Public Property end_cobranca_complemento As String
    Public Property end_cobranca_referencia As String
    Public Property end_cobranca_bairro As String
    Public Property end_cobranca_cidade As String
    Public Property end_cobranca_cep As String
    Public Property end_cobranca_uf As String
    Public Property end_cobranca_pais As String
    Public Property pagto_status As String
    Public Property pagto_statusinfo As String
    Public Property pagto_metodo As String
    Public Property pagto_metodo_nome As String
    Public Property pagto_metododesc As String
    Public Property pagto_troco As String
    Public Property pagto_ref As String
    Public Property pagto_codigo As String
    Public Property pagto_data As String
    Public Property pagto_bandeira As String
    Public Property pagto_autorizacao As String
    Public Property pagto_valorautorizado As String
    Public Property pagto_comprovante As String
    Public Property pagto_parcelas As String
    Public Property pagto_capturado As String
    Public Property pagto_datacaptura As String
    ''' <summary>
    ''' Flags such as pago and processado are text too, so comparisons are string comparisons.
    ''' </summary>
    Public Property pago As String
    Public Property cliente_ip As String
    Public Property clearsale_consultado As String
    Public Property clearsale_status As String
    Public Property nfe_serie As String
    Public Property nfe_numero As String
    Public Property nfe_linkimpressao As String
    Public Property nfe_dataemissao As String
    Public Property nfe_situacao As String
    Public Property nfe_chaveacesso As String
    Public Property nfe_msgretorno As String
    Public Property processado As String
    Public Property created As String
    Public Property lastupdate As String

End Class
End Namespace
