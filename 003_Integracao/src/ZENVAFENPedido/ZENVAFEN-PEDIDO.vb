' Declares two data holders for order integration: an add-on item whose text fields start as empty
' strings, and a result pairing a status with a message.
Imports System.CodeDom
Imports System.Runtime.CompilerServices
Imports Integracao.Rotinas
Imports Integracao.Rotinas.DB
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft.Json
Imports RestSharp

Namespace ZENVAFENPedido
Public Class adicional
    Public Property Codigo As String = ""
    Public Property CodPdv As String = ""
    Public Property Descricao As String = ""
    Public Property Quantidade As String = ""
    Public Property ValorUnit As String = ""
    Public Property AdicionarAdicionalComoProduto As Boolean = False
End Class

Public Class Resultado
    ''' <summary>
    ''' Unlike the add-on fields, these have no initializer, so they stay Nothing until assigned.
    ''' </summary>
    Public Property resultado As String
    Public Property mensagem As String
End Class
End Namespace
