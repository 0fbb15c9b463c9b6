' Holds a Goomer bill for a table or tab; amounts arrive as strings, and products is a public
' field.
Namespace Goomer
Public Class Bill
    Public Property status As String
    Public Property tab As String
    Public Property table As String
    Public Property externalId As String
    Public Property total As String
    Public Property subtotal As String
    Public Property service As String
    Public Property discount As String
    Public products As List(Of Product)
End Class
End Namespace
