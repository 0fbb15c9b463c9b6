' Loads the UaiRango integration settings from the first row of the Config table into the form's
' text boxes and check boxes, and writes them back with one parameterized update. Yes/no options
' are stored as "S" or "N" and mapped to check box states in both directions. Each database
' handler opens its own connection from Module1.ConexaoTaltatix and closes it in Finally.
Imports System.Data.SqlClient
Public Class FrmConfigUaiRango
    Private Sub FrmConfigUaiRango_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand
        Try
            ' The second token and id fields and their labels become visible only when VCodLoja is
            ' 2902 or 1, but their values are still loaded and saved either way.
            If VCodLoja = 2902 Or VCodLoja = 1 Then
                TxTokenEstabelecimento1.Visible = True
                TxIdEstabelecimento1.Visible = True
                Label3.Visible = True
                Label4.Visible = True
            End If
            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlClient.SqlConnection(Module1.ConexaoTaltatix)
            cmd.Connection.Open()
            Using dr As SqlDataReader = cmd.ExecuteReader
                ' Only the first row is read, and an empty Config table leaves every control at
                ' its current value.
                If dr.HasRows Then
                    dr.Read()
                    TxTokenEstabelecimento.Text = mCstr(dr("TokenEstabelecimentoUaiRango")).Trim()
                    TxIdEstabelecimento.Text = mCstr(dr("IdEstabelecimentoUaiRango")).Trim()
                    ' Only a string exactly equal to "S" checks the box, so any other value,
                    ' including "s" or "S ", leaves it unchecked.
                    CheckBox1.Checked = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                    TxTokenEstabelecimento1.Text = mCstr(dr("TokenEstabelecimento1UaiRango")).Trim()
                    TxIdEstabelecimento1.Text = mCstr(dr("IdEstabelecimento1UaiRango")).Trim()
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
            ' With no WHERE clause the update writes every row of Config, so the table is treated
            ' as one settings row.
            cmd.CommandText = "Update Config Set TokenUaiRango=@TokenUaiRango,TokenEstabelecimentoUaiRango=@TokenEstabelecimentoUaiRango,IdEstabelecimentoUaiRango=@IdEstabelecimentoUaiRango, AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomatica,RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens,TokenEstabelecimento1UaiRango=@TokenEstabelecimento1UaiRango,IdEstabelecimento1UaiRango=@IdEstabelecimento1UaiRango"
            cmd.Parameters.AddWithValue("@TokenUaiRango", Trim(TxToken.Text))
            cmd.Parameters.AddWithValue("@TokenEstabelecimentoUaiRango", TxTokenEstabelecimento.Text)
            cmd.Parameters.AddWithValue("@IdEstabelecimentoUaiRango", Trim(TxIdEstabelecimento.Text))
            ' The "S"/"N" codes match what the Load handler compares against.
            cmd.Parameters.AddWithValue("@AprovacaoAutomatica", IIf(CheckBox1.Checked = True, "S", "N"))
            cmd.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked = True, "S", "N"))
            cmd.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked = True, "S", "N"))
            cmd.Parameters.AddWithValue("@TokenEstabelecimento1UaiRango", TxTokenEstabelecimento1.Text)
            cmd.Parameters.AddWithValue("@IdEstabelecimento1UaiRango", Trim(TxIdEstabelecimento1.Text))
            cmd.Connection = New SqlClient.SqlConnection(Module1.ConexaoTaltatix)
            cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, and Visual Basic treats any nonzero
            ' count as True, so an empty Config table reports that nothing was saved.
            If cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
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
