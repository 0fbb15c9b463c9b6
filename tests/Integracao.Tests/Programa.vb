Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading

' Joins the tests to the program as its start does: PegaServidorUdl reads TALTATIX.UDL beside the
' executable (the SQL Server stand-in that stubs/start.sh starts), and the program's dialogs are
' answered as an operator would: message boxes and FrmVisualizaJson are read and closed, FrmSenha
' gets Senha typed, FrmExibePedido is accepted or rejected, an open-file dialog gets Arquivo, an
' InputBox gets Resposta.
Public Class Programa

    Public Shared ReadOnly Mensagens As New List(Of String)
    Public Shared Senha As String = ""
    ' Answers for the next FrmSenha dialogs, in order, before Senha.
    Public Shared ReadOnly Senhas As New Queue(Of String)
    Public Shared AceitarPedido As Boolean = True
    Public Shared Arquivo As String = ""
    Public Shared Resposta As String = ""
    ' A test's own answer to other forms (InputBox, FileDialog, FrmNegociacao...): called on the
    ' watcher's thread for every visible form; True when it answered that form.
    Public Shared Atende As Func(Of Form, Boolean)
    ' The Config row as the tests found it (the seed); ConfigDoInicio writes it back.
    Private Shared ReadOnly ConfigInicial As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private Shared Vigia As Timer

    Shared Sub New()
        PegaServidorUdl()
        Using Cn As New SqlConnection(ConexaoTaltatix), Cmd As New SqlCommand("Select * From Config", Cn)
            Cn.Open()
            Using R = Cmd.ExecuteReader
                R.Read()
                For I = 0 To R.FieldCount - 1
                    ConfigInicial(R.GetName(I)) = R.GetValue(I)
                Next
            End Using
        End Using
        Vigia = New Timer(AddressOf Responde, Nothing, 200, 200)
    End Sub

    ' Called at the start of a test class, so the static constructor has run.
    Public Shared Sub Inicia()
        SyncLock Mensagens
            Mensagens.Clear()
            Senhas.Clear()
        End SyncLock
    End Sub

    ' Before a log in: the platform settings other tests wrote would tick their platforms, and
    ' their answers to the dialogs would stand.
    Public Shared Sub ConfigDoInicio()
        Inicia()
        Senha = "" : AceitarPedido = True : Arquivo = "" : Resposta = ""
        Executa("Update Config Set " & String.Join(",", ConfigInicial.Keys.Select(Function(Coluna, I) Coluna & "=@p" & I)), ConfigInicial.Values.ToArray)
        PegaPastasConfig()
    End Sub

    Private Shared Sub Responde(Estado As Object)
        Try
            For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                If Not F.IsHandleCreated Or Not F.Visible Then Continue For
                If Atende IsNot Nothing AndAlso Atende(F) Then Continue For
                If F.GetType.Name = "MessageBoxForm" Then
                    Dim Texto = CStr(F.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F))
                    F.BeginInvoke(Sub()
                                      SyncLock Mensagens
                                          If Not Mensagens.Contains(Texto) Then Mensagens.Add(Texto)
                                      End SyncLock
                                      F.DialogResult = DialogResult.OK
                                  End Sub)
                ElseIf TypeOf F Is FrmSenha Then
                    Dim S = DirectCast(F, FrmSenha)
                    S.BeginInvoke(Sub()
                                      If S.Tag IsNot Nothing Then Return
                                      S.Tag = True
                                      S.TxSenha.Text = If(Senhas.Count > 0, Senhas.Dequeue, Senha)
                                      S.Button1.PerformClick()
                                  End Sub)
                ElseIf TypeOf F Is FrmVisualizaJson Then
                    F.BeginInvoke(Sub()
                                      SyncLock Mensagens
                                          Mensagens.Add(DirectCast(F, FrmVisualizaJson).TextBox1.Text)
                                      End SyncLock
                                      F.Close()
                                  End Sub)
                ElseIf TypeOf F Is FrmExibePedido Then
                    F.BeginInvoke(Sub() F.DialogResult = If(AceitarPedido, DialogResult.OK, DialogResult.Cancel))
                ElseIf F.GetType.Name = "DialogForm" AndAlso F.AcceptButton IsNot Nothing Then
                    F.BeginInvoke(Sub()
                                      F.Controls.OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Arquivo
                                      CType(F.AcceptButton, Button).PerformClick()
                                  End Sub)
                ElseIf F.GetType Is GetType(Form) AndAlso F.AcceptButton IsNot Nothing Then
                    F.BeginInvoke(Sub()
                                      F.Controls.OfType(Of TextBox).First.Text = Resposta
                                      F.DialogResult = DialogResult.OK
                                  End Sub)
                End If
            Next
        Catch
        End Try
    End Sub

    Public Shared Function Viu(Texto As String) As Boolean
        SyncLock Mensagens
            Return Mensagens.Any(Function(M) M.Contains(Texto))
        End SyncLock
    End Function

    ' Runs a statement on taltatix2005 (or the given connection string) with @p0, @p1... as values.
    Public Shared Function Executa(Sql As String, ParamArray Valores() As Object) As Integer
        Using Cn As New SqlConnection(ConexaoTaltatix), Cmd As New SqlCommand(Sql, Cn)
            For I = 0 To Valores.Length - 1
                Cmd.Parameters.AddWithValue("@p" & I, If(Valores(I), DBNull.Value))
            Next
            Cn.Open()
            Return Cmd.ExecuteNonQuery
        End Using
    End Function

    Public Shared Function Valor(Sql As String, ParamArray Valores() As Object) As Object
        Using Cn As New SqlConnection(ConexaoTaltatix), Cmd As New SqlCommand(Sql, Cn)
            For I = 0 To Valores.Length - 1
                Cmd.Parameters.AddWithValue("@p" & I, If(Valores(I), DBNull.Value))
            Next
            Cn.Open()
            Return Cmd.ExecuteScalar
        End Using
    End Function

    ' Lets the program's forms handle their pending messages for a while.
    Public Shared Sub Espera(Milissegundos As Integer)
        Dim Fim = Now.AddMilliseconds(Milissegundos)
        While Now < Fim
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

End Class
