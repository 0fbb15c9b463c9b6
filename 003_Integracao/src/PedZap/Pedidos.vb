' Plain data shapes for orders, with no behavior of their own. Pedidos wraps an array of Pedido,
' and each Pedido carries every member of PedidoCompleto. PedidoCompleto nests an items array, a
' cliente and an entregador list, while ParametroBody holds only a status and an ent_id. Almost
' every value, including dates, amounts and distances, is a String, so any parsing or arithmetic
' happens outside these classes.
Namespace PedZap

    Public Class Pedidos
        ''' <summary>
        ''' A public array field, not a property, so it stays Nothing until assigned and callers
        ''' must check it before looping.
        ''' </summary>
        Public Pedido() As Pedido
    End Class


    Public Class PedidoCompleto
        Public Property ped_id As String
        Public Property ped_tipo As String
        Public Property ped_hash As String
        Public Property ped_referencia As String
        Public Property ped_origem As String
        Public Property ped_cep As String
        Public Property ped_endereco As String
        Public Property ped_numero As String
        Public Property ped_complemento As String
        Public Property ped_bairro As String
        Public Property ped_cidade As String
        Public Property ped_estado As String
        Public Property ped_pontoreferencia As String
        Public Property ped_tempo As String
        Public Property ped_formapagamento As String
        Public Property ped_trocopara As String
        Public Property ped_custoentrega As String
        Public Property ped_kilometragem As String
        Public Property ped_desconto As String
        Public Property ped_desconto_cupom As String
        Public Property ped_observacoes As String
        Public Property ped_breakpoint As String
        ''' <summary>
        ''' One of only two Boolean members, with ped_cupomfiscal, so it defaults to False where the
        ''' String members default to Nothing.
        ''' </summary>
        Public Property ped_agendamento As Boolean
        Public Property ped_status As String
        Public Property ped_datacadastral As String
        Public Property ped_datapreparo As String
        Public Property ped_dataentrega As String
        Public Property ped_errosprocesso As String
        Public Property ped_cupomfiscal As Boolean
        Public Property ped_cupomfiscal_nome_razao As String
        Public Property ped_cupomfiscal_cpf_cnpj As String
        Public Property ped_mercadopago_status As String
        Public Property ped_picpay_status As String
        Public Property ped_pagseguro_status As String
        Public Property ped_cielo_status As String
        Public Property cli_id As String

        Public Property ent_id As String

        Public Property qrcode_entregador As String

        ''' <summary>
        ''' A public array field that is Nothing when unset; its element type shares its name.
        ''' </summary>
        Public pedidos_itens() As pedidos_itens

        Public cliente As cliente
        Public Property entregador As List(Of String)
    End Class

    ''' <summary>
    ''' Adds nothing to PedidoCompleto, so both types hold the same data.
    ''' </summary>
    Public Class Pedido
        Inherits PedidoCompleto
    End Class

    ''' <summary>
    ''' Reuses the ped_status and ent_id names from PedidoCompleto but carries no other order
    ''' member.
    ''' </summary>
    Public Class ParametroBody
        Public Property ped_status As String
        Public Property ent_id As String
    End Class

    Public Class cliente
        Public Property cli_nome As String
        Public Property cli_telefone As String
        Public Property cli_datacadastral As String
    End Class

End Namespace
