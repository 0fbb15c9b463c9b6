' Loads the integration settings from the Config table into three text boxes and three check boxes
' when the form opens, and writes them back when Button2 is clicked. Both handlers open their own
' connection with ConexaoTaltatix and close it in Finally. Yes/no options are stored as "S" or "N"
' text. The load and save handlers must use the same box-to-column mapping, or values swap columns
' on the next save.
Imports System.Data.SqlClient


Public Class FrmConfigMelrelio
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim SQLCMD As New SqlCommand

        Try
            ' The statement has no WHERE clause, so every row in Config receives the same values.
            SQLCMD.CommandText = "Update Config Set MelrelioEmail=@MelrelioEmail,MelrelioSenha=@MelrelioSenha, MelrelioNetwork=@MelrelioNetwork, AprovacaoAutomaticaIntegracaoIFoodAPI=@Aprovacao" &
                ", RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens"
            ' TxToken holds MelrelioEmail, TxIdLoja holds MelrelioSenha and TxControle holds
            ' MelrelioNetwork, matching the load handler.
            SQLCMD.Parameters.AddWithValue("@MelrelioEmail", TxToken.Text)
            SQLCMD.Parameters.AddWithValue("@MelrelioSenha", TxIdLoja.Text)
            SQLCMD.Parameters.AddWithValue("@MelrelioNetwork", TxControle.Text)
            ' A checked box saves "S" and an unchecked one saves "N".
            SQLCMD.Parameters.AddWithValue("@Aprovacao", IIf(CheckBox1.Checked, "S", "N"))
            SQLCMD.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked, "S", "N"))
            SQLCMD.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked, "S", "N"))

            SQLCMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            SQLCMD.Connection.Open()

            ' The affected-row count is converted to Boolean. For example, one updated row gives
            ' True and shows success, while an empty table gives 0 and shows the failure message.
            If SQLCMD.ExecuteNonQuery() Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch mException As Exception
            ' Only the original message is passed on to the caller, without the inner exception.
            Throw New Exception(mException.Message)
        Finally
            SQLCMD.Connection.Close()
        End Try

    End Sub

    Private Sub FrmConfigMelrelio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim SQLCMD As New SqlCommand

        Try
            SQLCMD.CommandText = "Select MelrelioEmail, MelrelioNetwork, MelrelioSenha, AprovacaoAutomaticaIntegracaoIFoodAPI, RequisitarSenhaParaCancelarPedidoIntegracao, AgruparItensIntegracaoMesmoCodigoValorObsDescritivo From Config"

            SQLCMD.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            SQLCMD.Connection.Open()

            Using lReader As SqlDataReader = SQLCMD.ExecuteReader()
                ' Only the first row is read. With no rows, the controls keep their designer
                ' values.
                If lReader.HasRows Then
                    lReader.Read()
                    TxToken.Text = mCstr(lReader("MelrelioEmail"))
                    TxIdLoja.Text = mCstr(lReader("MelrelioSenha"))
                    TxControle.Text = mCstr(lReader("MelrelioNetwork"))
                    ' A box is checked only for the exact text "S". Any other value leaves it
                    ' unchecked.
                    CheckBox1.Checked = IIf(mCstr(lReader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(lReader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(lReader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)

                End If
            End Using
        Catch mException As Exception
            Throw New Exception(mException.Message)
        Finally
            SQLCMD.Connection.Close()
        End Try

    End Sub
End Class
