' Pairs an identifier with a quantity, both kept as unparsed text.
Namespace PediZap
Public Class product
    Public Property id As String
    Public Property qtde As String
End Class
End Namespace
