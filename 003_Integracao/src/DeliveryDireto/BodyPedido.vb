' Plain data holders for an order header: bodyPedido carries totals as strings, customer contact,
' address and arrays of phones and payments, with logradouro, logradouroNum and cidade removing
' single quotes whenever they are set or read. The small body, CodPedido, telefones and pagamentos
' classes hold order codes, phone pairs and payment entries.
Namespace DeliveryDireto
Public Class bodyPedido
    Public Property codPedido As String
    Public Property idPedidoCurto As String
    Public Property dataEntrega As String
    Public Property togo As Boolean
    Public Property vlrPratos As String
    Public Property vlrTaxa As String
    Public Property vlrDesconto As String
    Public Property vlrTotal As String
    Public Property vlrTroco As String
    Public Property obsPedido As String
    Public Property condicaoPgto As String
    Public Property formaPgto As String
    Public Property nome As String
    Public Property email As String
    Public Property dddTelefone As String
    Public Property numTelefone As String
    ''' <summary>
    ''' Public array field, Nothing until assigned.
    ''' </summary>
    Public telefones As telefones()
    ''' <summary>
    ''' Initialised to an empty string so the getter can call Replace before any value has been set.
    ''' </summary>
    Private _logradouro As String = ""
    Public Property logradouro() As String
        Get
            Return _logradouro.Replace("'", "")
        End Get
        Set(value As String)
            ' The If coalesces a Nothing result to "", which keeps the backing field non-Nothing;
            ' for example "O'Brien" is stored as "OBrien".
            _logradouro = If(Replace(value, "'", ""), "")
        End Set
    End Property
    Private _logradouroNum As String = ""
    Public Property logradouroNum() As String
        Get
            Return _logradouroNum.Replace("'", "")
        End Get
        Set(value As String)
            _logradouroNum = If(Replace(value, "'", ""), "")
        End Set
    End Property
    Private _cidade As String = ""
    Public Property cidade() As String
        Get
            Return _cidade.Replace("'", "")
        End Get
        Set(value As String)
            _cidade = If(Replace(value, "'", ""), "")
        End Set
    End Property
    Public Property estado As String
    Public Property bairro As String
    Public Property complemento As String
    Public Property cep As String
    Public Property clienteNovo As Boolean
    Public Property codCampanha As String
    Public Property dddCelular As String
    Public Property numCelular As String
    Public Property referencia As String
    Public Property telComplemento As String
    Public Property extras As String
    Public Property nomeAtendente As String
    Public Property cpfNota As String
    Public Property cartaoAutorizacao As String
    Public Property status As String
    ''' <summary>
    ''' Public array field, Nothing until assigned.
    ''' </summary>
    Public pagamentos As pagamentos()
End Class
Public Class body
    ''' <summary>
    ''' Holds several order codes as an array, unlike CodPedido below, which holds a single code.
    ''' </summary>
    Public codPedido As String()
End Class
Public Class CodPedido
    Public Property codPedido As String
End Class
Public Class telefones
    Public Property ddd As String
    Public Property numero As String
End Class
Public Class pagamentos
    Public Property codFormaPagto As String
    Public Property descricaoFormaPagto As String
    ''' <summary>
    ''' The amount is kept as a string, like the totals on bodyPedido.
    ''' </summary>
    Public Property valor As String
End Class

End Namespace
