' Data classes for an item's add-ons, nested as adicionais to campo and lista, lista to
' listaCampo, listaCampo to campo, and campo to adicional. Fixed-name members (campo0 to campo2,
' lista0, opcao_A to opcao_F) give a set number of slots, not collections, so entries beyond them
' have no place here. Every value except IdVinculo is a string.
Namespace MeuCardapio
Public Class adicionais
    Public campo0 As campo
    Public campo1 As campo
    Public campo2 As campo
    Public lista0 As lista
End Class

Public Class lista
    Public Property totalSelecionado As String
    Public Property ValorTotal As String

    ''' <summary>
    ''' Six fixed option slots; any slot not assigned stays Nothing.
    ''' </summary>
    Public opcao_A As listaCampo
    Public opcao_B As listaCampo
    Public opcao_C As listaCampo
    Public opcao_D As listaCampo
    Public opcao_E As listaCampo
    Public opcao_F As listaCampo

    Public Property tipoDeCobranca As String
End Class

Public Class listaCampo

    Public opcao As campo
    Public Property selecionada As String
    Public Property qtde As String
    Public Property valorTotal As String
End Class

Public Class campo

    Public Property nome As String

    Public Property valor As String

    Public Property disponivel As String

    Public Property descricao As String

    Public Property id As String

    ''' <summary>
    ''' The only Integer in these classes, so an unset value reads as 0 rather than Nothing.
    ''' </summary>
    Public Property IdVinculo As Integer

    Public Property IndiceAgru As String

    Public Property codigoPdv As String

    Public adicional As adicional
End Class

Public Class adicional


    Public Property nome As String

    Public Property obrigatorio As String

    Public Property entidade As String

    Public Property compartilhado As String

    Public Property id As String

    Public Property ordem As String
End Class
End Namespace
