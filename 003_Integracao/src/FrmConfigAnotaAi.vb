' Form that loads and saves integration settings in the Config table, keeping a token and three
' yes/no flags stored as "S" or "N". On load it copies the first row into the token text box and
' the three check boxes. The save button writes them back with an update that has no WHERE clause,
' so every Config row receives the same values.
Imports System.Data.SqlClient
Public Class FrmConfigAnotaAi
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cn As New SqlCommand
        Try
            ' The token is passed as a parameter, while each check box is concatenated into the
            ' SQL as a literal "S" or "N".
            cn.CommandText = "Update Config Set AnotaAiToken=@token,AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked, "S", "N") & "',RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked, "S", "N") & "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked, "S", "N") & "'"
            cn.Parameters.AddWithValue("@token", TxToken.Text)
            cn.Connection = New SqlConnection(ConexaoTaltatix)
            cn.Connection.Open()
            ' ExecuteNonQuery returns the number of affected rows, and any nonzero count converts
            ' to True. An empty Config table therefore shows the "nothing saved" message.
            If cn.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", +MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", +MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            ' Only the message is carried into the new exception, so the original exception type
            ' and stack trace are not kept.
            Throw New Exception(ex.Message)
        Finally
            cn.Connection.Close()

        End Try
    End Sub
    Private Sub FrmConfig2RS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cn As New SqlCommand
        Try
            cn.CommandText = "Select * From Config"
            cn.Connection = New SqlConnection(ConexaoTaltatix)
            cn.Connection.Open()
            Using rs As SqlDataReader = cn.ExecuteReader
                If rs.HasRows Then
                    ' Only the first returned row is read. With no rows, the controls keep their
                    ' designer defaults.
                    rs.Read()
                    TxToken.Text = mCstr(rs("AnotaAiToken"))
                    ' Any value other than exactly "S" leaves the box unchecked.
                    CheckBox1.Checked = IIf(mCstr(rs("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(rs("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(rs("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)

                End If
                rs.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cn.Connection.Close()

        End Try
    End Sub
End Class
