' Data shapes for ZENVAFEN orders. A pedidos wrapper holds a list of pedido, and each pedido
' carries string header values plus its customer, address, items, gifts and add-ons. An item may
' be split into parte entries and has its own add-on list. Most string properties start as empty
' strings, while the object and list members are fields left at Nothing until filled.
Imports Newtonsoft.Json
Imports RestSharp
Imports System.Xml.Serialization

Namespace ZENVAFENPedido
Public Class pedidos
    Public Property pedido As List(Of pedido)

End Class

Public Class pedido
    ''' <summary>
    ''' Because each header value defaults to an empty string, an unset value is written as empty
    ''' text instead of being left out or written as null.
    ''' </summary>
    Public Property nroPedido As String = ""
    Public Property retira As String = ""
    Public Property ValorTotal As String = ""
    Public Property ValorTaxa As String = ""
    Public Property TrocoPara As String = ""
    Public Property CodPdvPagamento As String = ""
    Public Property DescricaoPagamento As String = ""
    Public Property ObsGeraisPedido As String = ""
    Public Property CodigoFilial As String = ""
    Public Property DataHoraPedido As String = ""
    Public Property StatusPedido As String = ""
    Public Property PedidoCPF As String = ""
    Public Property OrigemPedido As String = ""
    Public Property travaPedido As String = ""
    Public Property travaMotivo As String = ""
    Public Property StatusAcompanhamento As String = ""
    Public Property HorarioRetirada As String = ""
    Public Property NumeroMesa As String = ""
    Public Property CreditoUtilizado As String = ""
    Public Property ValorBruto As String = ""
    Public Property CupomDesconto As String = ""
    Public Property ValorCupom As String = ""
    Public Property Agendamento As String = ""
    Public Property DataAgendamento As String = ""
    Public Property HoraAgendamento As String = ""
    Public Property PedidoIntegrado As String = ""


    ''' <summary>
    ''' These are public fields rather than properties and have no initializer. A pedido built in
    ''' code needs them assigned before its lists are used.
    ''' </summary>
    Public cliente As clienteZENVAFEN
    Public endereco As enderecoZENVAFEN
    Public itens As List(Of item)
    Public brindes As List(Of brinde)
    ''' <summary>
    ''' At order level this list uses the adicionais class, while item.adicionais uses the adicional
    ''' type. The two members share a name but not an element type.
    ''' </summary>
    Public adicionais As List(Of adicionais)
End Class

Public Class adicionais
    Public Property descricao As String
    Public Property quantidade As String
    Public Property valor As String
    Public Property tipoPdv As String
    Public Property permiteFracionar As Boolean
End Class

Public Class clienteZENVAFEN
    Public Property codigo As String = ""
    Public Property nome As String = ""
    Public Property email As String = ""
    Public Property telefone As String = ""
End Class

Public Class enderecoZENVAFEN
    Public Property rua As String = ""
    Public Property numero As String = ""
    Public Property complemento As String = ""
    Public Property bairro As String = ""
    Public Property cidade As String = ""
    Public Property estado As String = ""
    Public Property cep As String = ""
    Public Property referencia As String = ""
End Class

Public Class brinde
    Public Property codPdvBrinde As String
    Public Property descricao As String
End Class

Public Class item
    Public Property Codigo As String = ""
    Public Property CodPdv As String = ""
    Public Property CodPdvGrupo As String = ""
    Public Property Descricao As String = ""
    Public Property Quantidade As String = ""
    Public Property ValorUnit As String = ""
    ''' <summary>
    ''' With XmlElement on a list, XmlSerializer writes each parte as a repeated element named parte
    ''' directly inside item, with no wrapping container element.
    ''' </summary>
    <XmlElement>
    Public parte As List(Of parte)
    Public Property ObsItem As String = ""
    Public adicionais As List(Of adicional)
    Public Property IdVinculo As Integer = 0

End Class

''' <summary>
''' It has the same shape as auto-properties but uses explicit backing fields. Each field is
''' initialized, so a new parte reads empty strings and 0.
''' </summary>
Public Class parte
    Private _CodPdvItem As String = ""
    Private _ObsParte As String = ""
    Private _CodPdvGrupo As String = ""
    Private _IdVinculo As Integer = 0
    <XmlElement>
    Public Property CodPdvItem As String
        Get
            Return _CodPdvItem
        End Get
        Set(value As String)
            _CodPdvItem = value
        End Set
    End Property
    Public Property ObsParte As String
        Get
            Return _ObsParte
        End Get
        Set(value As String)
            _ObsParte = value
        End Set
    End Property
    Public Property CodPdvGrupo As String
        Get
            Return _CodPdvGrupo
        End Get
        Set(value As String)
            _CodPdvGrupo = value
        End Set
    End Property
    Public Property IdVinculo As Integer
        Get
            Return _IdVinculo
        End Get
        Set(value As Integer)
            _IdVinculo = value
        End Set
    End Property
End Class
End Namespace
