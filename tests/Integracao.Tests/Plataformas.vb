Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

' The platforms' stand-ins (stubs/platforms) as a tester reaches them, and the main window as FrmLogin
' leaves it past the licence check: Config's settings written and read by PegaPastasConfig, the
' platform's code alone in FonteDeIntegracao, the seed's operator. Timer1 stays off: the tests call
' the job as Timer1_Tick calls it.
Public Class Plataformas

    ' A call to a stand-in; Corpo is text sent as it is (JSON or not), a JToken sent on one line (so
    ' JToken.Parse lets a body be written with single quotes: 'a':'b'), or an object written as JSON.
    Public Shared Function Stub(Metodo As String, Url As String, Optional Corpo As Object = Nothing, Optional Tentativa As Integer = 1) As JToken
        Dim Pedido = CType(WebRequest.Create(Url), HttpWebRequest)
        Pedido.Method = Metodo : Pedido.KeepAlive = False
        Try
            If Corpo IsNot Nothing Then
                Dim Bytes = Encoding.UTF8.GetBytes(If(TypeOf Corpo Is String, CStr(Corpo), If(TypeOf Corpo Is JToken, DirectCast(Corpo, JToken).ToString(Formatting.None), JToken.FromObject(Corpo).ToString)))
                Pedido.ContentType = "application/json"
                Using Fluxo = Pedido.GetRequestStream
                    Fluxo.Write(Bytes, 0, Bytes.Length)
                End Using
            End If
            Using Resposta = Pedido.GetResponse, Leitor As New StreamReader(Resposta.GetResponseStream)
                Dim Texto = Leitor.ReadToEnd
                Return If(Texto.Length = 0, Nothing, JToken.Parse(Texto))
            End Using
        Catch Ex As WebException When Ex.Status = WebExceptionStatus.SendFailure AndAlso Tentativa < 3
            ' Mono now and then loses its TLS stream while it writes the headers ("Error writing
            ' headers"): the request never reached the stand-in, so it is sent again.
            Return Stub(Metodo, Url, Corpo, Tentativa + 1)
        End Try
    End Function

    ' The calls the program made on a stand-in (a base URL, or a host reached by https) whose path
    ' holds Caminho, as the stand-in records them, only those of Metodo when it is given.
    Public Shared Function Registros(Base As String, Optional Caminho As String = "", Optional Metodo As String = Nothing) As List(Of JToken)
        If Not Base.Contains("://") Then Base = "https://" & Base
        Return Stub("GET", Base & "/_stub/calls?path=" & Uri.EscapeDataString(Caminho)).Where(Function(C) Metodo Is Nothing OrElse CStr(C("method")) = Metodo).ToList
    End Function

    ' The same calls as text: "METHOD path" each, or with Inteiras "METHOD path?query status body".
    Public Shared Function Chamadas(Base As String, Optional Caminho As String = "", Optional Inteiras As Boolean = False) As List(Of String)
        Return Registros(Base, Caminho).Select(Function(C) If(Inteiras, $"{C("method")} {C("path")}{C("query")} {C("status")} {C("body")}", $"{C("method")} {C("path")}")).ToList
    End Function

    Public Shared Function Principal(Codigo As Char, ParamArray Config() As Object) As Form1
        Programa.Inicia()
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        ApiPlataforma.Configura(Config)
        Dim Posicao = "123456789ABCDEFGHIJKLMNOPQ".IndexOf(Codigo)
        FonteDeIntegracao = New String(" "c, Posicao) & Codigo & New String(" "c, 25 - Posicao)
        Operador = "1"
        NomeOperador = "Operador"
        VCodLoja = 2300
        Dim Janela As New Form1
        Janela.DataInicialImportacaoDePedidos = Now.ToShortDateString
        Janela.DataNeemo.Text = Now.ToShortDateString
        Janela.HoraNeemo.Text = "00:00:00"
        Janela.Show()
        Janela.Timer1.Enabled = False
        Janela.Timer1.Interval = 3600000
        Programa.Espera(200)
        Return Janela
    End Function

    ' A number no earlier run has used, for the platforms' order ids.
    Public Shared Function Novo() As String
        Threading.Thread.Sleep(2)
        Return (Now.Ticks \ 10000 Mod 1000000000).ToString
    End Function

    ' The grid row of a platform order (column 10 holds the platform's id), ticked for the operator's
    ' buttons with Marcar; with Situacao (column 2) it is the only row left ticked.
    Public Shared Function Linha(Principal As Form1, Id As String, Optional Marcar As Boolean = False, Optional Situacao As String = Nothing) As DataGridViewRow
        Dim Linhas = Principal.DataGridView1.Rows.Cast(Of DataGridViewRow)
        Dim Dela = Function(L As DataGridViewRow) Trim(CStr(L.Cells(10).Value)) = Id AndAlso (Situacao Is Nothing OrElse CStr(L.Cells(2).Value) = Situacao)
        If Situacao IsNot Nothing Then
            For Each L In Linhas : L.Cells(0).Value = Dela(L) : Next
        End If
        Dim Achada = Linhas.Last(Dela)
        If Marcar Then Achada.Cells(0).Value = True
        Return Achada
    End Function

End Class
