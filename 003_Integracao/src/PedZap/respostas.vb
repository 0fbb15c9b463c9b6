' Plain data for one answer option; price, quantity and res_fatordivisao are held as strings, not
' numbers.
Namespace PedZap
Public Class respostas
    Public Property res_id As String
    Public Property res_sku As String
    Public Property res_titulo As String
    Public Property res_preco As String
    Public Property res_quantidade As String
    Public Property res_fatordivisao As String
    Public Property car_res_id As String

End Class
End Namespace
