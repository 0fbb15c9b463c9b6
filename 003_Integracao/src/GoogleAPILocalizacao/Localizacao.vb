' Plain data classes with no logic: Localizacao holds one result made of address_components, each
' with two name strings and a types array, and Endereco is a flat address record.
Namespace GoogleAPILocalizacao
Public Class Localizacao
    Public result As result

End Class
Public Class result
    Public address_components() As address_components
End Class
Public Class address_components
    Public Property long_name As String
    Public Property short_name As String
    ''' <summary>
    ''' types is a field, not a property, so one component can carry several type strings.
    ''' </summary>
    Public types() As String
End Class
Public Class Endereco
    Public Property Rua As String
    Public Property Numero As String
    Public Property Bairro As String
    Public Property Cidade As String
    Public Property UF As String
    Public Property CEP As String
    Public Property Pais As String
End Class
End Namespace
