' Holds a product's fields, including price, promotion flag and promotion price, all as strings,
' plus a list of inputs records.
Imports System.Web
Imports Newtonsoft.Json

Namespace Americanas
Public Class products

#Region "Propiedades"
    Public Property id As String

    Public Property name As String

    Public Property description As String

    Public Property quantity As String

    Public Property weight As String

    Public Property sku As String

    Public Property ean As String

    Public Property is_promotion As String

    Public Property promotion_price As String

    Public Property price As String

    Public Property note As String

    Public Property created_at As String

    ''' <summary>
    ''' This is a public field rather than a property, so it stays Nothing until something assigns
    ''' it.
    ''' </summary>
    Public inputs As List(Of inputs)
#End Region

End Class
End Namespace
