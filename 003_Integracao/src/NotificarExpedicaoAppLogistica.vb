''' <summary>
''' Plain data holder with no behaviour: a Long number, two text fields, an index, two flags that
''' default to False, and two strings that default to empty.
''' </summary>
Public Class NotificarExpedicaoAppLogistica

    Public Property Numero As Long
    Public Property AppLogistica As String
    Public Property PlataformaDoPedido As String
    Public Property Indice As Integer
    Public Property NotificarPlataformaDaExpedicao As Boolean = False
    Public Property AlterarParaExpedidoNoTaltatix As Boolean = False
    Public Property NomeEntregador As String = ""
    Public Property UId As String = ""

End Class
