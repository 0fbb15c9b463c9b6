' One payment entry: method, amount and change details, all held as strings.
Namespace MeuCardapio
Public Class pagamentos
    Public Property id As String

    Public Property formaDePagamento As String

    Public Property trocoPara As String

    Public Property levarTroco As String

    Public Property valor As String
End Class
End Namespace
