' Data shapes for one order: the order itself, its buyer, its delivery address and its line items.
' Every scalar value is a String except IdVinculo, an Integer, so amounts, quantities and
' coordinates must be parsed by whoever reads them. No constructors exist, so the list, array and
' nested object members stay Nothing until something assigns them.
Namespace UaiRango
Public Class Pedido
    ''' <summary>
    ''' The first thirteen members repeat PedidoCabecalho's members with the same names and types;
    ''' there is no inheritance, so a header object and a Pedido share no values.
    ''' </summary>
    Public Property id_estabelecimento As String
    Public Property cod_pedido As String
    Public Property data As String
    Public cupom As cupom
    Public Property tipo_entrega As String
    Public Property categoria_pagamento As String
    Public Property forma_pagamento As String
    Public Property troco As String
    Public Property valor_total As String
    Public Property observacao As String
    Public Property taxa_entrega As String
    Public Property nome_taxa_entrega As String
    Public status As Status
    ''' <summary>
    ''' Starts as Nothing, not as an empty list, so check it before iterating.
    ''' </summary>
    Public produtos As List(Of produtos)
    Public usuario As usuario
    Public endereco As endereco
    ''' <summary>
    ''' Customer and address data also appear here as flat strings, alongside the nested usuario and
    ''' endereco objects; nothing keeps the two copies in step.
    ''' </summary>
    Public Property cliente As String
    Public Property cod_cliente As String
    Public Property tel_cliente As String
    Public Property logradouro As String
    Public Property numero As String
    Public Property complemento As String
    Public Property bairro As String
    Public Property cidade As String
    Public Property cep As String
    Public Property uf As String
    Public Property ponto_referencia As String
    Public Property latitude As String
    Public Property longitude As String
    Public Property desconto As String
    Public Property valor As String
    Public Property tipo_venda As String
    Public Property forma_venda As String
    Public Property situacao As String
    Public Property obs_cancelado As String
    Public Property atendido As String
    Public Property atendido_por As String
    Public Property atendido_como As String
    Public Property rangos As String
End Class

Public Class endereco
    Public Property id As String
    Public Property uf As String
    Public Property cidade As String
    Public Property bairro As String
    Public Property rua As String
    Public Property num As String
    Public Property complemento As String
    Public Property ponto_referencia As String
End Class

Public Class usuario
    Public Property id As String
    Public Property nome As String
    Public Property tel1 As String
End Class

Public Class produtos
    Public Property id_categoria As String
    Public Property categoria As String
    Public Property id_opcao As String
    Public Property opcao As String
    Public Property id_produto As String
    Public Property codigo As String
    Public Property produto As String
    ''' <summary>
    ''' A second product id, code and name next to the first; the class holds both and does not
    ''' relate them.
    ''' </summary>
    Public Property id_produto_2 As String
    Public Property codigo_2 As String
    Public Property produto_2 As String
    Public Property obs As String
    Public Property valor As String
    Public Property quantidade As String
    Public adicionais As adicionais()
    Public Property nome As String
    Public Property descricao As String
    Public Property observacao As String
    ''' <summary>
    ''' The only Integer member, so it reads 0 when never set.
    ''' </summary>
    Public Property IdVinculo As Integer
End Class

End Namespace
