' Plain data containers with no logic of their own, grouped by namespace: GoTotem holds the shapes
' of sale lines and card payments, and JimiRobo holds order replies, products and tables. Of these
' classes, only Mesa is filled in the shown code, by Funcoes, with one Mesa per flagged table row.
Namespace GoTotem
Public Class subItens
    Public Property quantidade As Double
    Public Property sku As String
    Public Property valorTotal As Double
    Public Property valorUnitario As Double
End Class
Public Class pagamento
    Public Property codigoBandeira As String
    Public Property nomeBandeira As String
    Public Property nsu As String
    Public Property bandeiraNFCe As String
    Public Property codCredenciadoraSAT As String
    Public Property codigoAutorizacao As String
    Public Property cnpjCredenciadoraNFCe As String

    Public Property tipo As String
    Public Property valor As Double
End Class
End Namespace


Namespace JimiRobo
''' <summary>
''' msg starts empty, but pedidos and ret stay Nothing until assigned, so readers should check them
''' before looping.
''' </summary>
Public Class RetornoPedido
    Public Property msg As String = ""
    Public Property ok As Boolean
    Public Property pedidos As List(Of Pedido)
    Public Property ret As List(Of Item)
End Class

Public Class Pedido
    Public Property codProdutoErp As String
    Public Property quantidade As Double
    Public Property valorTotal As Double
    Public Property comanda As String
    Public Property data As String
    Public Property hora As String
End Class
''' <summary>
''' The defaults make a new Mesa an unsent table with no UData row; Funcoes then sets IdUData and a
''' trimmed four-character NumeroMesa.
''' </summary>
Public Class Mesa
    Public Property NumeroMesa As String = ""
    Public Property EnviadoParaFechamento As Boolean = False
    Public Property IdUData As Long = 0

End Class
Public Class Item
    Public Property codigoProdutoErp As String = ""
    Public Property descricao As String
    Public Property preco As Double
    Public buffetLivre As buffetLivre
    Public Property transformaEmLivre As Boolean
    Public Property tipoProduto As String
    Public Property codigoBarras As String

    Public Property buffetBalanca2 As buffetLivre

    Public Property ativo As Boolean
End Class

Public Class buffetLivre

    Public Property codigoProdutoErp As String
    Public Property descricao As String
    Public Property preco As Double
End Class
End Namespace
