' Shows and saves the integration settings kept in the Config table. Loading the form reads the
' first row into the authorization text box and three check boxes. The save button writes them
' back, with each flag stored as "S" or "N".
Imports System.Data.SqlClient
Public Class FrmGloriaFood
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Comand = New SqlCommand
        Try
            ' With no WHERE clause this updates every row of Config. The flags are concatenated
            ' into the SQL as literal "S"/"N", and only the authorization text is passed as a
            ' parameter.
            Comand.CommandText = "Update Config Set AuthorizationGloriaFood=@Authorization, AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked, "S", "N") & "', RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked, "S", "N") & "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked, "S", "N") & "'"
            Comand.Parameters.AddWithValue("@Authorization", TxAuthorization.Text)
            Comand.Connection = New SqlConnection(ConexaoTaltatix)
            Comand.Connection.Open()
            ' The affected-row count converts to Boolean, so zero rows (an empty Config table)
            ' shows the failure message and any positive count shows success.
            If Comand.ExecuteNonQuery() Then
                MsgBox("Configuração Gravada Com Sucesso", 64)
            Else
                MsgBox("Nenhuma Configuração Gravada", 16)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Runs on success and on error, so the connection is released either way.
            Comand.Connection.Close()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub FrmGloriaFood_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Comand = New SqlCommand
        Try
            Comand.CommandText = "Select AuthorizationGloriaFood,AprovacaoAutomaticaIntegracaoIFoodAPI,RequisitarSenhaParaCancelarPedidoIntegracao,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo From Config"
            Comand.Connection = New SqlConnection(ConexaoTaltatix)
            Comand.Connection.Open()
            Using Reader = Comand.ExecuteReader

                If Reader.HasRows Then
                    ' Only the first row is read, matching the table-wide update on save.
                    Reader.Read()
                    TxAuthorization.Text = mCstr(Reader("AuthorizationGloriaFood"))
                    ' Any stored value other than exactly "S" leaves the box unchecked.
                    CheckBox1.Checked = IIf(mCstr(Reader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Reader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(Reader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comand.Connection.Close()
        End Try
    End Sub
End Class
