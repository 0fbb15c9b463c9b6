' Reads and writes an API key and two S/N flags in the Config table. It follows the same pattern
' as the other form: load when the form opens, save when the button is pressed, with one
' connection per handler, closed in Finally.
Imports System.Data.SqlClient

Public Class FrmConfigValvonex


    Private Sub FrmConfigValvonex_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand

        Try
            cmd.CommandText = "Select ValvonexApiKey,AprovacaoAutomaticaIntegracaoIFoodAPI,RequisitarSenhaParaCancelarPedidoIntegracao From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            Using dr As SqlDataReader = cmd.ExecuteReader()

                If dr.HasRows Then
                    dr.Read()

                    ' Trim removes leading and trailing spaces from the stored key, so the box
                    ' shows only its text.
                    TxToken.Text = mCstr(dr("ValvonexApiKey")).Trim

                    ' Each check box is ticked only when its column reads S. Any other value
                    ' leaves it unticked.
                    CheckBox1.Checked = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                End If
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmd As New SqlCommand

        Try
            ' Like the load query, the update has no WHERE clause, so these columns are set on
            ' every Config row.
            cmd.CommandText = "Update Config Set ValvonexApiKey=@ValvonexApiKey, " &
                              "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked, "S", "N") & "'," &
                              "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked, "S", "N") & "'"
            ' Mid keeps at most the first 40 characters of the box, and then Trim removes
            ' surrounding spaces. For example, a 45-character entry with a leading space keeps
            ' characters 1 to 40 and then drops that space, leaving 39.
            cmd.Parameters.AddWithValue("@ValvonexApiKey", Trim(Mid(TxToken.Text, 1, 40)))


            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            If cmd.ExecuteNonQuery <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
