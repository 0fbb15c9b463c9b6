Namespace MeuCardapio
    ''' <summary>
    ''' Carries a store's nome and identificador as plain strings, and nothing here checks that
    ''' either one is set.
    ''' </summary>
    Public Class RegistroLoja
        Public Property nome As String
        Public Property identificador As String

    End Class

    ''' <summary>
    ''' Reply wrapper for a store: sucesso is a Boolean flag and the payload sits in the public
    ''' field data, which stays Nothing until it is assigned.
    ''' </summary>
    Public Class RetornoRegistroLoja
        Public Property sucesso As Boolean
        Public data As dataLoja
    End Class

    ''' <summary>
    ''' Holds the credentials and creation details of a store. dataCriacao is a String, so any date
    ''' handling needs parsing by the caller.
    ''' </summary>
    Public Class dataLoja
        Public Property clientId As String
        Public Property clientSecret As String
        Public Property dataCriacao As String
        Public Property mensagem As String
    End Class

    ''' <summary>
    ''' Follows the same sucesso plus data shape as the other reply wrappers, and here data is a
    ''' dataPedidos holding many orders.
    ''' </summary>
    Public Class RetornaPedidos
        Public Property sucesso As Boolean
        Public data As dataPedidos
    End Class

    ''' <summary>
    ''' Same wrapper shape, with data holding only a single status string.
    ''' </summary>
    Public Class RetornaStatus
        Public Property sucesso As Boolean
        Public data As Status
    End Class

    Public Class Status
        Public Property status As String
    End Class

    ''' <summary>
    ''' Same wrapper shape, with data holding one Pedido instead of a collection.
    ''' </summary>
    Public Class RetornaPedido
        Public Property sucesso As Boolean
        Public data As Pedido
    End Class

    Public Class dataPedidos
        ''' <summary>
        ''' Pedidos is an array field rather than a List, so it is Nothing, not empty, until filled.
        ''' codigoUltimo sits beside it as a String.
        ''' </summary>
        Public Pedidos() As Pedido
        Public Property codigoUltimo As String
    End Class

    ''' <summary>
    ''' Money amounts and flags such as total, pago and cancelado are Strings, so sums or true/false
    ''' checks need parsing first. Only temCashback is a real Boolean.
    ''' </summary>
    Public Class Pedido
        Public cliente As cliente
        Public operador As operador
        Public itens As List(Of itens)
        Public pagamentos As List(Of pagamentos)
        Public Property codigo As String
        Public Property horario As String
        Public endereco As endereco
        ''' <summary>
        ''' statusOrdem and status are two separate String members, and nothing in this class keeps
        ''' them in step.
        ''' </summary>
        Public Property statusOrdem As String
        Public Property subvalor As String
        Public Property desconto As String
        Public Property taxaEntrega As String
        Public Property total As String
        Public Property pago As String
        Public Property cancelado As String
        Public Property podeEditar As String
        Public Property finalizado As String
        Public Property formaDeEntrega As String
        Public Property retirar As String
        Public Property aguardandoPagamentoOnline As String
        Public Property foiPagoOnline As String
        Public Property status As String
        Public Property mesa As mesa
        Public Property pontosGanhos As String
        Public Property temCashback As Boolean
    End Class


    ''' <summary>
    ''' cidade and estado are nested objects, not strings, so reading the city name means going
    ''' through cidade.nome, which fails if cidade is Nothing.
    ''' </summary>
    Public Class endereco
        Public Property id As String
        Public cidade As cidade
        Public Property logradouro As String
        Public Property complemento As String
        Public Property bairro As String
        Public Property numero As String
        Public Property descricao As String
        Public Property localizacao As String
        Public Property cep As String
        Public estado As estado
    End Class


    ''' <summary>
    ''' preco, valorInicial and incremento are Strings, so numeric use needs parsing. The list
    ''' members tamanhos, camposAdicionais and horarios start as Nothing.
    ''' </summary>
    Public Class produto
        Public Property id As String
        Public Property nome As String
        Public Property preco As String
        Public Property descricao As String
        Public Property mensagemPedido As String
        Public Property imagens As String
        Public Property linkImagem As String
        Public Property exibirNoSite As String
        Public Property disponibilidade As String
        Public Property exibirPrecoSite As String
        Public Property categoria As categoria
        Public Property tipoDeVenda As String
        Public Property unidadeMedida As String
        Public Property valorInicial As String
        Public Property incremento As String
        Public Property disponivelParaDelivery As String
        Public Property disponivelNaMesa As String
        Public Property sku As String
        Public Property camposAdicionais As List(Of campoAdicional)
        Public Property horarios As List(Of String)
        Public Property tipo As String
        Public Property ehBrinde As String
        Public Property temEstoque As String
        Public Property ordem As String
        Public Property codigoPdv As String
        Public Property tamanhos As List(Of Tamanho)

    End Class

    ''' <summary>
    ''' Links one produto with a chosen Tamanho plus its own valor, qtde and desconto, all kept as
    ''' strings.
    ''' </summary>
    Public Class Sabor
        Public Produto As produto
        Public Property valor As String
        Public Property qtde As String
        Public Property desconto As String
        Public produtoTamanho As Tamanho

    End Class

    Public Class cliente
        Public Property id As String
        Public Property nome As String
        Public Property cpf As String
        Public Property telefone As String
    End Class

    ''' <summary>
    ''' Declares no members, so a Pedido's operador field can only be present or Nothing and carries
    ''' no values.
    ''' </summary>
    Public Class operador
    End Class

    Public Class cidade
        Public Property nome As String
    End Class

    Public Class estado
        Public Property sigla As String
    End Class

    Public Class mesa
        Public Property nome As String
    End Class

    Public Class Token
        ''' <summary>
        ''' Keeps the underscore spelling access_token, unlike the other member names in this file.
        ''' </summary>
        Public Property access_token As String
    End Class


End Namespace
