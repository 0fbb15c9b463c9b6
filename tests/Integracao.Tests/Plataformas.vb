Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

' The platforms' stand-ins (stubs/platforms) as a tester reaches them, and the main window as FrmLogin
' leaves it past the licence check: Config's settings written and read by PegaPastasConfig, the
' platform's code alone in FonteDeIntegracao, the seed's operator. Timer1 stays off: the tests call
' the job as Timer1_Tick calls it.
Public Class Plataformas

    ' A call to a stand-in; Corpo is JSON text or an object written as JSON.
    Public Shared Function Stub(Metodo As String, Url As String, Optional Corpo As Object = Nothing) As JToken
        Dim Pedido = CType(WebRequest.Create(Url), HttpWebRequest)
        Pedido.Method = Metodo
        If Corpo IsNot Nothing Then
            Dim Bytes = Encoding.UTF8.GetBytes(If(TypeOf Corpo Is String, CStr(Corpo), JToken.FromObject(Corpo).ToString))
            Pedido.ContentType = "application/json"
            Using Fluxo = Pedido.GetRequestStream
                Fluxo.Write(Bytes, 0, Bytes.Length)
            End Using
        End If
        Using Resposta = Pedido.GetResponse, Leitor As New StreamReader(Resposta.GetResponseStream)
            Dim Texto = Leitor.ReadToEnd
            Return If(Texto.Length = 0, Nothing, JToken.Parse(Texto))
        End Using
    End Function

    ' The calls the program made on a stand-in whose path holds Caminho: "METHOD path" each.
    Public Shared Function Chamadas(Base As String, Optional Caminho As String = "") As List(Of String)
        Return Stub("GET", Base & "/_stub/calls?path=" & Uri.EscapeDataString(Caminho)).Select(Function(C) CStr(C("method")) & " " & CStr(C("path"))).ToList
    End Function

    Public Shared Function Principal(Codigo As Char, ParamArray Config() As Object) As Form1
        Programa.Inicia()
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        For I = 0 To Config.Length - 1 Step 2
            Programa.Executa("Update Config Set " & CStr(Config(I)) & "=@p0", Config(I + 1))
        Next
        PegaPastasConfig()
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

    ' The grid row of a platform order (column 10 holds the platform's id).
    Public Shared Function Linha(Principal As Form1, Id As String) As DataGridViewRow
        Return Principal.DataGridView1.Rows.Cast(Of DataGridViewRow).Last(Function(L) CStr(L.Cells(10).Value) = Id)
    End Function

End Class
