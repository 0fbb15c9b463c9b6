' Data holders for an establishment's id and name, and for an id paired with a message and success
' flag.
Namespace UaiRango
Public Class Estabelecimento
    Public Property id_estabelecimento As String
    Public Property nome As String
End Class

Public Class VinculaEstabelecimento
    Public Property id_estabelecimento As String
    Public Property message As String
    Public Property success As Boolean
End Class
End Namespace
