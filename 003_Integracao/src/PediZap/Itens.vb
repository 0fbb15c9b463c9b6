' Pairs an array of order lines with a total count that nothing here checks against the array's
' length.
Namespace PediZap
Public Class itens
    Public Property totalRegistros As Integer
    Public item() As ItemPedido
End Class
End Namespace
