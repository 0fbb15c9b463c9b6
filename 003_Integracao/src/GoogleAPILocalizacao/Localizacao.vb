Namespace GoogleAPILocalizacao
''' <summary>
''' Holds one result only, not a list.
''' </summary>
Public Class Localizacao
    Public result As result

End Class
Public Class result
    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Public address_components() As address_components
End Class
End Namespace
