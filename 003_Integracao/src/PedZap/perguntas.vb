' Plain data for one question attached to an item, holding its own respostas array.
Namespace PedZap
Public Class perguntas
    Public Property per_id As String
    Public Property per_label As String
    Public Property per_titulo As String
    Public Property per_formato As String
    Public Property per_grupo As String
    Public Property per_mediaponderada As Boolean
    Public Property car_per_id As String
    ''' <summary>
    ''' A public field left Nothing until assigned.
    ''' </summary>
    Public respostas() As respostas
End Class
End Namespace
