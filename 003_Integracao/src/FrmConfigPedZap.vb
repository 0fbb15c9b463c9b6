' Reads and saves the integration settings kept in the Config table. On load, the first Config row
' fills the token box and three check boxes, each checked when its column holds "S". Saving sends
' the token as a parameter and writes each box back as "S" or "N". The other button closes the
' form. Each handler opens its own connection and closes it in Finally.
Imports System.Data.SqlClient
Public Class FrmConfigPedZap

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim vSqlCmd As New SqlCommand


        Try

            ' With no WHERE clause, every row of Config receives these values.
            vSqlCmd.CommandText = "Update Config Set PedZapToken =@PedZapToken," &
                              "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked = True, "S", "N") & "'," &
                              "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked = True, "S", "N") & "', " &
                              "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked = True, "S", "N") & "'"
            vSqlCmd.Parameters.AddWithValue("@PedZapToken", TxToken.Text)

            vSqlCmd.Connection = New SqlConnection(ConexaoTaltatix)

            vSqlCmd.Connection.Open()

            ' ExecuteNonQuery returns the affected row count, so one updated row (1) reads as
            ' True, while zero rows shows the failure message.
            If vSqlCmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical, )

            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            vSqlCmd.Connection.Close()
        End Try

    End Sub

    Private Sub FrmConfigPedZap_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim vSqlCmd As New SqlCommand
        Try
            vSqlCmd.CommandText = "Select * From Config"
            vSqlCmd.Connection = New SqlConnection(ConexaoTaltatix)
            vSqlCmd.Connection.Open()
            Using Reader As SqlDataReader = vSqlCmd.ExecuteReader
                ' With no rows the controls keep their designer values, and only the first row is
                ' read when there are several.
                If Reader.HasRows = True Then

                    Reader.Read()
                    TxToken.Text = mCstr(Reader("PedZapToken"))
                    CheckBox1.Checked = IIf(mCstr(Reader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Reader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(Reader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)

                End If

                Reader.Close()
            End Using

        Catch ex As Exception
            ' Errors are rethrown as a new Exception carrying only the original message.
            Throw New Exception(ex.Message)
        Finally
            vSqlCmd.Connection.Close()
        End Try

    End Sub
End Class
