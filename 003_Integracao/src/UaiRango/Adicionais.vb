' Plain data class of settable properties with no behaviour; every value is held as text.
Namespace UaiRango
Public Class adicionais
    Public Property id_tipo As String

    Public Property id_adicional As String

    Public Property codigo As String

    Public Property nome As String

    Public Property valor As String

    Public Property vinculo As String

    ''' <summary>
    ''' IdVinculo is the only integer property, while vinculo above it stays a string.
    ''' </summary>
    Public Property IdVinculo As Integer
End Class
End Namespace
