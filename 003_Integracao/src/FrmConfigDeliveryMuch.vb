' Edits integration settings kept in the Config table. On load the form copies the first Config
' row into its text boxes and check boxes, the save button writes them back with one UPDATE, and
' the other button closes the form. Each handler opens its own connection from ConexaoTaltatix and
' closes it in Finally. Check boxes are stored as the flags "S" or "N".
Imports System.Data.SqlClient
Public Class FrmConfigDeliveryMuch
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmd As New SqlCommand
        Try
            ' With no WHERE clause this sets the columns on every row of Config; the flags are
            ' built into the SQL text as 'S' or 'N', while the four text fields go in as
            ' parameters.
            cmd.CommandText = "Update Config Set " & _
                                "DeliveryMuchClientID=@ClientId," & _
                                "DeliveryMuchClientSecret=@ClientSecret," & _
                                "DeliveryMuchUserName=@UserName," & _
                                "DeliveryMuchPassword=@PassWord," & _
                                "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked = True, "S", "N") & "'," & _
                                "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked = True, "S", "N") & "', " & _
                                "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked = True, "S", "N") & "'"
            cmd.Parameters.AddWithValue("@ClientId", TxClientId.Text)
            cmd.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            cmd.Parameters.AddWithValue("@UserName", TxUserName.Text)
            cmd.Parameters.AddWithValue("@PassWord", TxPassWord.Text)
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Call cmd.Connection.Open()
            ' ExecuteNonQuery returns the number of updated rows, so zero means Config has no rows
            ' and nothing was saved.
            If cmd.ExecuteNonQuery <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If
        Catch ex As Exception
            ' Only the message is kept, so the original exception type and stack trace are lost.
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmDeliveryMuch_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand
        Try

            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Call cmd.Connection.Open()
            Using oReader As SqlDataReader = cmd.ExecuteReader
                If oReader.HasRows Then

                    ' Only the first returned row is read; with no rows the controls keep their
                    ' designer values.
                    oReader.Read()
                    TxUserName.Text = mCstr(oReader("DeliveryMuchUserName"))
                    TxPassWord.Text = mCstr(oReader("DeliveryMuchPassWord"))
                    ' Any value other than exactly "S", such as "N" or an empty value, leaves the
                    ' box unchecked.
                    CheckBox1.Checked = IIf(mCstr(oReader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(oReader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(oReader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
                oReader.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub
End Class
