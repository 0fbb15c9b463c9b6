' Edits the ByFood settings in the Config table. On load, the first Config row fills the user
' name, password and three option boxes. On save, all four credentials and the three options are
' written back, with each option stored as "S" when checked and "N" otherwise.
Imports System.Data.SqlClient
Public Class FrmConfigByFood

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim cm As New SqlCommand

        Try

            ' With no WHERE clause this sets every Config row; the credentials go in as
            ' parameters, while the three flags are placed straight into the text as 'S' or 'N'.
            cm.CommandText = "Update Config Set ByFoodClientID=@ClientId,ByFoodClientSecret=@ClientSecret,ByFoodUserName=@UserName,ByFoodPassword=@Password,AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked = True, "S", "N") & "',RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.CheckState = CheckState.Checked, "S", "N") & "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked = True, "S", "N") & "'"
            cm.Parameters.AddWithValue("@ClientId", TxClientId.Text)
            cm.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            cm.Parameters.AddWithValue("@UserName", TxUserName.Text)
            cm.Parameters.AddWithValue("@Password", TxPassWord.Text)

            cm.Connection = New SqlConnection(ConexaoTaltatix)

            cm.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, and a nonzero count converts to
            ' True, so an empty Config table reports that nothing was saved.
            If cm.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If

        Catch ex As Exception
            ' Only the message is kept, so the original exception type and stack trace are lost.
            Throw New Exception(ex.Message)
        Finally
            cm.Connection.Close()
        End Try

    End Sub

    Private Sub FrmConfigByFood_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim myCmd As New SqlCommand
        Try

            myCmd.CommandText = "Select * From Config"
            myCmd.Connection = New SqlConnection(ConexaoTaltatix)
            myCmd.Connection.Open()

            Using myReader As SqlDataReader = myCmd.ExecuteReader()

                If myReader.HasRows Then
                    ' Only the first returned row is read.
                    myReader.Read()
                    TxUserName.Text = mCstr(myReader("ByFoodUserName"))
                    TxPassWord.Text = mCstr(myReader("ByFoodPassWord"))
                    ' Any stored value other than "S" leaves the box unchecked.
                    CheckBox1.Checked = IIf(mCstr(myReader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(myReader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(myReader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)

                End If
                myReader.Close()
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            myCmd.Connection.Close()
        End Try
    End Sub

End Class
