' Data classes for a paged order list. A success flag wraps an info block holding the docs array
' with count, limit and currentpage, and each doc carries an id, a check string and a
' schedule_order window.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace AnotaAi
Public Class ListaPedido


  Public Property success As Boolean
  Public info As info


End Class

Public Class info
  Public docs As docs()
  Public Property count As Integer
  Public Property limit As Integer
  Public Property currentpage As Integer
End Class

Public Class docs
  Public Property _id As String
  Public Property check As String
  Public schedule_order As schedule_order
End Class

Public Class schedule_order
  ''' <summary>
  ''' The brackets let VB keywords serve as member names.
  ''' </summary>
  Public Property [date] As String
  Public Property start As String
  Public Property [end] As String
  Public Property timezone As String
End Class
End Namespace
