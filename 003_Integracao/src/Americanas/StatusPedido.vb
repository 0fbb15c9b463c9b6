' Holds an order's id, amount, status and preparation time, every value kept as a string.
Imports System.Web
Imports Newtonsoft.Json

Namespace Americanas
Public Class StatusPedido
    Public Property id As String
    Public Property amount As String
    Public Property status As String
    Public Property preparation_time As String

End Class
End Namespace
