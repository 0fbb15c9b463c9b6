' Keeps the form's integration settings in the SQL Server Config table reached through
' ConexaoTaltatix. On load, the first Config row fills the user name, password and three check
' boxes. Button2 writes the controls back, storing each check box as "S" or "N", and Button1
' closes the form.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Public Class FrmPedeAgora
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Cmd As New SqlCommand
        Try

            ' User name and password are passed as parameters, while the three flags are written
            ' into the SQL as 'S' or 'N' literals; with no WHERE clause, every Config row receives
            ' these values.
            Cmd.CommandText = "Update Config Set PedeAgoraUserName=@PedeAgoraUserName,PedeAgoraPassword=@PedeAgoraPassword,AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked, "S", "N") & "',RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.CheckState = CheckState.Checked, "S", "N") & "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked, "S", "N") & "'"
            Cmd.Parameters.AddWithValue("@PedeAgoraUserName", TxUserName.Text)
            Cmd.Parameters.AddWithValue("@PedeAgoraPassword", TxPassWord.Text)
            Cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, which converts to False only when it
            ' is zero, such as when Config has no rows.
            If Cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            ' Only the message is carried into the new exception, so the original exception type
            ' is not kept.
            Throw New Exception(ex.Message)
        Finally
            Cmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmPedeAgora_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Cmd As New SqlCommand
        Try

            Cmd.CommandText = "Select * From Config"
            Cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            Using Rst = Cmd.ExecuteReader
                ' Only the first row is read; an empty Config leaves the controls at their
                ' designer values.
                If Rst.HasRows Then
                    Rst.Read()
                    TxUserName.Text = mCstr(Rst("PedeAgoraUserName"))
                    TxPassWord.Text = mCstr(Rst("PedeAgoraPassWord"))

                    ' Any stored value other than exactly "S" leaves the box unchecked.
                    CheckBox1.Checked = IIf(mCstr(Rst("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Rst("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)

                    CheckBoxX.Checked = IIf(mCstr(Rst("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
                Rst.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Cmd.Connection.Close()

        End Try
    End Sub
End Class
