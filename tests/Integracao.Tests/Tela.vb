Imports System.Data.SqlClient

' The main window as the operator reaches it (log in as 1/123), the modal forms its menus and
' buttons open, and the Config row the settings forms change (kept and put back by each test).
Public Class Tela

    Public Shared Function Principal() As Form1
        Dim Aberta = Application.OpenForms.OfType(Of Form1).LastOrDefault
        If Aberta IsNot Nothing Then Return Aberta
        Programa.ConfigDoInicio()
        Dim Login As New FrmLogin
        Login.Show()
        Programa.Espera(300)
        Login.TxLogin.Text = "1"
        Login.TxSenha.Text = "123"
        Login.Button1.PerformClick()
        Programa.Espera(300)
        Return Application.OpenForms.OfType(Of Form1).Last
    End Function

    ' Runs Acao on the next modal form that opens (not FrmSenha nor a message box), then closes it.
    Public Shared Sub NoDialogo(Acao As Action(Of Form))
        Dim Relogio As New Timer With {.Interval = 50}
        AddHandler Relogio.Tick, Sub()
                                     Dim F = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(X) X.Modal AndAlso X.Visible AndAlso Not TypeOf X Is FrmSenha AndAlso X.GetType.Name <> "MessageBoxForm")
                                     If F Is Nothing Then Return
                                     Relogio.Dispose()
                                     Acao(F)
                                     F.Close()
                                 End Sub
        Relogio.Start()
    End Sub

    Public Shared Function Config() As Dictionary(Of String, Object)
        Using Cn As New SqlConnection(ConexaoTaltatix), Cmd As New SqlCommand("Select * From Config", Cn)
            Cn.Open()
            Using R = Cmd.ExecuteReader
                R.Read()
                Return Enumerable.Range(0, R.FieldCount).ToDictionary(Function(I) R.GetName(I), Function(I) R.GetValue(I))
            End Using
        End Using
    End Function

    Public Shared Sub Restaura(Guardado As Dictionary(Of String, Object))
        Programa.Executa("Update Config Set " & String.Join(",", Guardado.Keys.Select(Function(Nome, I) Nome & "=@p" & I)), Guardado.Values.ToArray)
    End Sub

    ' Runs a statement on PreVendaConfianca with @p0, @p1... as values.
    Public Shared Function PreVenda(Sql As String, ParamArray Valores() As Object) As Object
        Using Cn As New SqlConnection(ConexaoPreVenda), Cmd As New SqlCommand(Sql, Cn)
            For I = 0 To Valores.Length - 1
                Cmd.Parameters.AddWithValue("@p" & I, Valores(I))
            Next
            Cn.Open()
            Return Cmd.ExecuteScalar
        End Using
    End Function

End Class
