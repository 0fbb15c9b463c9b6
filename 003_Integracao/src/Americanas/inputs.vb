' Holds an id, quantity, sku, price, description and creation time, all as strings.
Imports System.Web
Imports Newtonsoft.Json

Namespace Americanas
Public Class inputs
    Public Property id As String
    ''' <summary>
    ''' Quantity and price are text, so callers must parse them before doing arithmetic.
    ''' </summary>
    Public Property quantity As String
    Public Property sku As String
    Public Property price As String
    Public Property description As String
    Public Property created_at As String
End Class
End Namespace
