' Describes one add-on field: name, type, minimum and maximum quantities and charging type, all
' strings, with opcoesDisponiveis for its choices.
Namespace MeuCardapio
Public Class campoAdicional
    Public Property nome As String

    Public Property obrigatorio As String

    Public Property tipo As String

    ''' <summary>
    ''' A field with no initializer, so it is Nothing until assigned.
    ''' </summary>
    Public opcoesDisponiveis As List(Of String)

    Public Property entidade As String
    Public Property compartilhado As String
    Public Property qtdMinima As String
    Public Property qtdMaxima As String
    Public Property tipoDeCobranca As String
    Public Property classe As String
    Public Property id As String
    Public Property ordem As String
    Public Property codigoIfood As String

End Class
End Namespace
