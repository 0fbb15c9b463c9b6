' Edits the Goomer client credentials, store identifier and three integration switches kept in the
' Config table. Loading reads the first Config row into three text boxes and three check boxes.
' Saving writes all six values back in one parameterized update, and the close button exits
' without saving. Each handler opens its own connection from ConexaoTaltatix and closes it in
' Finally.
Imports System.Data.SqlClient

Public Class FrmConfigGoomer
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim Comando = New SqlCommand
        Try
            ' Without a WHERE clause, the statement sets these six columns on every Config row.
            Comando.CommandText = "Update Config Set " &
                                   "ClientIdGoomer=@ClientIdGoomer," & _
                                   "ClientSecretGoomer=@ClientSecretGoomer," & _
                                   "StoreIdGoomer=@StoreIdGoomer," & _
                                   "AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomaticaIntegracaoIFoodAPI," & _
                                   "RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenhaParaCancelarPedidoIntegracao," & _
                                   "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItensIntegracaoMesmoCodigoValorObsDescritivo"
            Comando.Parameters.AddWithValue("@ClientIdGoomer", TxClientId.Text)
            Comando.Parameters.AddWithValue("@ClientSecretGoomer", TxClientSecret.Text)
            Comando.Parameters.AddWithValue("@StoreIdGoomer", TxStoreID.Text)
            ' Each switch is saved as the text S or N, and the load handler ticks a box only when
            ' it reads back exactly S.
            Comando.Parameters.AddWithValue("@AprovacaoAutomaticaIntegracaoIFoodAPI", IIf(CheckBox1.Checked, "S", "N"))
            Comando.Parameters.AddWithValue("@RequisitarSenhaParaCancelarPedidoIntegracao", IIf(CheckBox2.Checked, "S", "N"))
            Comando.Parameters.AddWithValue("@AgruparItensIntegracaoMesmoCodigoValorObsDescritivo", IIf(CheckBoxX.Checked, "S", "N"))
            Comando.Connection = New SqlConnection(ConexaoTaltatix)
            Comando.Connection.Open()
            ' The affected-row count converts to Boolean, so zero rows, as with an empty Config
            ' table, shows the failure message instead of success.
            If Comando.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            ' The exception is rethrown with only the original message, so the caller sees the
            ' text but not the inner exception.
            Throw New Exception(ex.Message)
        Finally
            Comando.Connection.Close()
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    Private Sub FrmConfigGoomer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Comando = New SqlCommand
        Try
            Comando.CommandText = "Select * From Config"
            Comando.Connection = New SqlConnection(ConexaoTaltatix)
            Comando.Connection.Open()
            Using dr = Comando.ExecuteReader
                ' When Config is empty, nothing is read and the fields keep their designer
                ' defaults.
                If dr.HasRows Then
                    dr.Read()
                    TxClientId.Text = mCstr(dr("ClientIdGoomer"))
                    TxClientSecret.Text = mCstr(dr("ClientSecretGoomer"))
                    TxStoreID.Text = mCstr(dr("StoreIdGoomer"))
                    CheckBox1.Checked = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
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
