''' <summary>
''' String properties stay Nothing until assigned; numbers start at zero and flags at False, so a
''' new sub-item is neither pizza nor processed.
''' </summary>
Public Class SubItemPadrao
    Property Contador As Integer = 0
    Property CodigoPDV As String 'Codigo do produto no pdv
    Property Nome As String
    Property Descricao As String
    Property Obs As String
    Property PrecoUnitario As Double 'preço sem adicional
    Property Quantidade As Double
    Property QtdeDaPizza As Double
    Property ValorTotal As Double 'Valor com adicional
    Property IndiceAgru As String ' é usado para pular a linha do grid caso seja preciso
    Property IdVinculo As Integer
    Property Vinculo As String
    Property QtdeSabores As Integer
    Property NumeroSaboresPizza As Integer
    Property EhPizza As Boolean = False 'Se for pizza vai ter que achar o preço correto para enviar
    Property CobrarPrecoDaMaior As Boolean = False
    Property Processado As Boolean = False
    Property AdicionarValorDoSubItemNoItemQuandoZerarOSubItem As Boolean = False
    Property CodigoPdvDeObservacao As Boolean = False
End Class
