' Plain data classes for an order: PEDIDOS wraps an array of PEDIDO, each PEDIDO holds customer,
' address and payment text plus a list of ITEM, and each ITEM holds a list of ACOMPANHAMENTO.
' There are no methods, so the classes enforce no rules and every value is whatever a caller
' assigns.
Namespace ELREBEX

#Region "Pedido AdsGO"

    Public Class PEDIDOS
        ''' <summary>
        ''' This array field is never initialised here, so it is Nothing until assigned and callers
        ''' must check it before looping.
        ''' </summary>
        Public Pedido As PEDIDO()
    End Class
    Public Class PEDIDO
        Public Property SEQ As String
        Public Property NUMEROPEDIDO As String
        Public Property DATAHORA As String

        Public Property NOME As String
        Public Property ENDERECO As String
        Public Property BAIRRO As String
        Public Property CEP As String
        Public Property CIDADE As String
        Public Property ESTADO As String
        Public Property LATITUDE As String
        Public Property LONGITUDE As String
        Public Property OBSERVACAO As String

        ''' <summary>
        ''' Money values from here on are stored as text, so these classes apply no number format or
        ''' rounding.
        ''' </summary>
        Public Property FORMAPAGAMENTO As String
        Public Property TOTALCONTA As String
        Public Property TROCOPARA As String
        Public Property VALORFRETE As String
        Public Property ACRESCIMO As String
        Public Property DESCONTO As String
        Public Property APPORIGEM As String
        Public Property TELEFONE As String
        ''' <summary>
        ''' This is a field, not a property, and it is never created here, so it starts as Nothing.
        ''' </summary>
        Public PRODUTOS As List(Of ITEM)

    End Class
    Public Class ITEM
        Public Property CATEGORIA As String
        Public Property CODIGOPDV As String
        Public Property CODIGOPDV1 As String
        Public Property CODIGOPDV2 As String
        Public Property CODIGOPDV3 As String
        Public Property CODIGOPDV4 As String
        Public Property DESCRICAOPRODUTO As String
        Public Property QUANTIDADE As String
        ''' <summary>
        ''' This is the only numeric member in these classes; QUANTIDADE beside it stays a string,
        ''' and nothing here keeps the two in step.
        ''' </summary>
        Public Property QUANTIDADEFRACAO As Double
        Public Property PRECOVENDA As String
        Public Property PRECOTOTAL As String
        Public Property PONTOS As String
        Public Property OBSERVACAO As String
        Public Property vinculo As String
        Public Property IdVinculo As String
        ''' <summary>
        ''' Like PRODUTOS, this field stays Nothing until a caller assigns a list.
        ''' </summary>
        Public ACOMPANHAMENTOS As List(Of ACOMPANHAMENTO)
    End Class

    Public Class ACOMPANHAMENTO
        Public Property DESCRICAO As String
        Public Property CODIGOPDV As String
        Public Property VALOR As String
        ''' <summary>
        ''' IdVinculo and vinculo also appear on ITEM; no code here matches or checks them.
        ''' </summary>
        Public Property IdVinculo As String
        Public Property vinculo As String
    End Class


#End Region

End Namespace
