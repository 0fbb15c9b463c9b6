' Edits the delivery-integration token and the send-after-dispatch flag kept in the Config table.
' Loading reads the first Config row into the form, and saving writes both values back through a
' parameterized update. Each handler opens its own connection and closes it in Finally.
Imports System.Data.SqlClient

Public Class FrmConfigFoodyDelivery
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Comando = New SqlCommand
        Try
            ' Without a WHERE clause, every row of Config receives the same values.
            Comando.CommandText = "Update Config Set " &
                                   "TokenFoodyDelivery=@TokenFoodyDelivery," & _
                                   "FoodDeliveryEnviarEntregaAposExpedicao=@FoodDeliveryEnviarEntregaAposExpedicao"
            Comando.Parameters.AddWithValue("@TokenFoodyDelivery", TxToken.Text)
            ' The check box is stored as the text S or N, which is what the load handler tests
            ' for.
            Comando.Parameters.AddWithValue("@FoodDeliveryEnviarEntregaAposExpedicao", IIf(CheckBox1.Checked, "S", "N"))
            Comando.Connection = New SqlConnection(ConexaoTaltatix)
            Comando.Connection.Open()
            ' The affected-row count converts to Boolean, so any nonzero count reports success and
            ' zero, as with an empty Config table, shows the failure message.
            If Comando.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comando.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigFoodyDelivery_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Comando = New SqlCommand
        Try
            Comando.CommandText = "Select * From Config"
            Comando.Connection = New SqlConnection(ConexaoTaltatix)
            Comando.Connection.Open()
            Using dr = Comando.ExecuteReader
                If dr.HasRows Then
                    dr.Read()
                    TxToken.Text = mCstr(dr("TokenFoodyDelivery"))
                    ' Only the exact text S ticks the box, and any other stored value leaves it
                    ' clear.
                    CheckBox1.Checked = IIf(mCstr(dr("FoodDeliveryEnviarEntregaAposExpedicao")) = "S", True, False)
                End If
                dr.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comando.Connection.Close()
        End Try
    End Sub
End Class
