' Plain data for one order item, with price and quantity kept as strings and a perguntas array
' that nests respostas.
Namespace PedZap
Public Class pedidos_itens
    Public Property ite_id As String
    Public Property ite_codigo As String
    Public Property ite_sku As String
    Public Property ite_titulo As String
    Public Property ite_modo_preco As String
    Public Property ite_preco As String
    Public Property ite_quantidade As String
    Public Property car_ite_id As String
    Public Property indiceAgru As String
    Public Property IdVinculo As Integer = 0
    Public Property Vinculo As String = ""
    Public Property Obs As String = ""
    ''' <summary>
    ''' A public field, not a property, so it is Nothing until assigned.
    ''' </summary>
    Public perguntas() As perguntas

End Class
End Namespace
