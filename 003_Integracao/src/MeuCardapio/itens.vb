' One order line: quantity, value and total as strings, plus its product, add-ons and flavor list.
Namespace MeuCardapio
Public Class itens

    Public Property id As String

    Public Property nome As String

    Public Property qtde As String

    Public Property valor As String

    Public Property total As String

    Public Property codigoPDV As String

    ''' <summary>
    ''' Integer, so it is 0 when not set.
    ''' </summary>
    Public Property IdVinculo As Integer

    Public Property IndiceAgru As String

    Public produto As produto

    Public Property unidade As String

    Public adicionais As adicionais

    Public Property Sabores As List(Of Sabor)

    Public Property observacao As String

End Class
End Namespace
