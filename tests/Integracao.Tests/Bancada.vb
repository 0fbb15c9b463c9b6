Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json.Linq

' The ZENVAFEN, Neemo, Melrelio, OiMenu and Delivery Direto jobs begin behind the licence check (the
' seed licenses no integration): Form1 opens with Module1's globals as FrmLogin sets them after the
' check, and its job methods run as Timer1_Tick and the buttons run them, against stubs/platforms.
Public Class Bancada

    Private Shared ReadOnly Colunas As New List(Of String)

    Public Shared Function Novo() As String
        Return (Now.Ticks Mod 1000000000).ToString
    End Function

    ' A stand-in call: "https://host/path" or "http://host/path".
    Public Shared Function Stub(Url As String, Optional Metodo As String = "GET", Optional Corpo As String = "") As String
        Using W As New WebClient With {.Encoding = Encoding.UTF8}
            W.Headers(HttpRequestHeader.ContentType) = "application/json"
            If Metodo = "GET" Then Return W.DownloadString(Url)
            Return W.UploadString(Url, Metodo, Corpo)
        End Using
    End Function

    ' The calls the program made on the host of Url whose path holds Parte: "METHOD path?query status body".
    Public Shared Function Chamadas(Url As String, Parte As String) As List(Of String)
        Return JArray.Parse(Stub(Url & "/_stub/calls?path=" & Uri.EscapeDataString(Parte))).
            Select(Function(C) $"{C("method")} {C("path")}{C("query")} {C("status")} {C("body")}").ToList
    End Function

    ' Writes Config's columns (name, value, ...) and loads them as FrmLogin does.
    Public Shared Sub Configura(ParamArray Valores() As Object)
        For I = 0 To Valores.Length - 1 Step 2
            Programa.Executa("Update Config Set " & Valores(I) & "=@p0", Valores(I + 1))
            If Not Colunas.Contains(Valores(I)) Then Colunas.Add(Valores(I))
        Next
        PegaPastasConfig()
    End Sub

    ' Form1 as FrmLogin opens it, with the platform's code at its place in FonteDeIntegracao.
    Public Shared Function Abre(Codigo As String, ParamArray Config() As Object) As Form1
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        Programa.Inicia()
        Operador = "1" : NomeOperador = "Operador" : VCodLoja = 2300 : VMaquina = "1"
        CNPJ = CStr(Programa.Valor("Select CGC From Empresa"))
        DataConfig = mCdate(Programa.Valor("Select CData From Config"))
        FonteDeIntegracao = ""
        For Each C In "123456789ABCDEFGHIJKLMNOPQ"
            FonteDeIntegracao &= If(C = Codigo, C, " ")
        Next
        Configura(Config)
        Form1.DataInicialImportacaoDePedidos = Today
        Dim Frm As New Form1
        Frm.DataNeemo.Text = Today.ToShortDateString
        Frm.HoraNeemo.Text = "00:00:00"
        Frm.Show()
        Frm.Timer1.Interval = 3600000
        Programa.Espera(300)
        Return Frm
    End Function

    ' Closes the form and leaves Config and the answers to the dialogs as they were.
    Public Shared Sub Fecha(Frm As Form1)
        Frm.Dispose()
        Programa.AceitarPedido = True
        Programa.Senha = ""
        For Each C In Colunas
            Programa.Executa("Update Config Set " & C & "=NULL")
        Next
        Colunas.Clear()
        PegaPastasConfig()
        FonteDeIntegracao = ""
    End Sub

    Public Shared Sub Tique(Frm As Form1)
        GetType(Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm, {Frm.Timer1, EventArgs.Empty})
    End Sub

    ' The order's last grid row (platform order id in column 10), ticked for the operator's buttons.
    Public Shared Function Marca(Frm As Form1, Id As String) As DataGridViewRow
        For Each L As DataGridViewRow In Frm.DataGridView1.Rows
            L.Cells(0).Value = False
        Next
        Dim Linha = Frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Last(Function(L) CStr(L.Cells(10).Value).Trim = Id)
        Linha.Cells(0).Value = True
        Return Linha
    End Function

    ' Runs Acao while a timer answers Interaction.InputBox (a plain Form) with Texto and the
    ' OpenFileDialog with Arquivo, as the operator would.
    Public Shared Sub Responde(Acao As Action, Optional Texto As String = "", Optional Arquivo As String = "")
        Using Vigia As New Timer(Sub() Atende(Texto, Arquivo), Nothing, 300, 300)
            Acao()
        End Using
    End Sub

    Private Shared Sub Atende(Texto As String, Arquivo As String)
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not F.IsHandleCreated OrElse Not F.Visible Then Continue For
            If F.GetType Is GetType(Form) Then
                F.BeginInvoke(Sub()
                                  F.Controls.OfType(Of TextBox).First.Text = Texto
                                  F.DialogResult = DialogResult.OK
                              End Sub)
            ElseIf F.GetType.Name = "DialogForm" Then
                Dim Dialogo = F.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)
                Dim Campo = Function(Nome As String) GetType(FileDialog).GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialogo)
                F.BeginInvoke(Sub()
                                  DirectCast(Campo("fileNameComboBox"), ComboBox).Text = Arquivo
                                  DirectCast(Campo("openSaveButton"), Button).PerformClick()
                              End Sub)
            End If
        Next
    End Sub

    ' C8: "Importar Json" with the daily password, the platform chosen in ComboBox1 and the file
    ' picked in the OpenFileDialog.
    Public Shared Sub ImportaArquivo(Frm As Form1, Plataforma As String, Arquivo As String)
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Frm.ComboBox1.Text = Plataforma
        Responde(AddressOf Frm.Button9.PerformClick, Arquivo:=Arquivo)
    End Sub

End Class
