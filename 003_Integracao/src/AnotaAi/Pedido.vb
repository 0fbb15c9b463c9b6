' Wraps one order: a success flag, its infoPedido details and a MotivoNaoIntegracao text.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports RestSharp

Namespace AnotaAi
Public Class Pedido
  Public Property success As Boolean
  Public info As infoPedido
  Public Property MotivoNaoIntegracao As String
End Class

End Namespace
