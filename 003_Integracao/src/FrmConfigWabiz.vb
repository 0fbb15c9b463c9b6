' Edits the integration settings kept in the Config table. On load, the first row's two login
' e-mail and password pairs and three S/N flags fill the form's text boxes and check boxes; the
' save button writes all of them back in one UPDATE. Each handler opens its own connection with
' ConexaoTaltatix and closes it in Finally. A checked box maps to "S" and an unchecked one to "N",
' both when loading and when saving.
Imports System.Data.SqlClient

Public Class FrmConfigWabiz
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmd As New SqlCommand
        Try
            ' The statement has no WHERE clause, so it sets these columns on every row of Config,
            ' not just the row the load handler displayed.
            cmd.CommandText = "Update Config Set EmailLoginWabiz=@EmailLoginWabiz, " &
                                                    "SenhaLoginWabiz=@SenhaLoginWabiz," &
                                                    "EmailLoginWabiz2=@EmailLoginWabiz2, " &
                                                    "SenhaLoginWabiz2=@SenhaLoginWabiz2, " &
                                                    "AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomatica," &
                                                    "RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha," &
                                                    "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens"
            cmd.Parameters.AddWithValue("@EmailLoginWabiz", TxEmail.Text)
            cmd.Parameters.AddWithValue("@SenhaLoginWabiz", TxSenha.Text)
            cmd.Parameters.AddWithValue("@EmailLoginWabiz2", TxEmail2.Text)
            cmd.Parameters.AddWithValue("@SenhaLoginWabiz2", TxSenha2.Text)
            ' Flags are saved as "S" or "N", the same values the load handler compares against, so
            ' a checked box reloads as checked.
            cmd.Parameters.AddWithValue("@AprovacaoAutomatica", IIf(CheckBox1.Checked, "S", "N"))
            cmd.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked, "S", "N"))
            cmd.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked, "S", "N"))

            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Dim ln As Integer

            ln = cmd.ExecuteNonQuery

            ' ExecuteNonQuery returns the number of rows updated; it is zero when Config has no
            ' rows, which is reported as nothing saved.
            If ln <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If

        Catch ex As Exception
            ' The error is rethrown as a new Exception holding only the original message, so the
            ' caller loses the original exception type and stack trace.
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigWabiz_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand
        Try
            ' Label4 and Panel2 are shown only for these three VCodLoja values; for any other
            ' value they keep their designer visibility.
            If VCodLoja = 2327 Or VCodLoja = 2367 Or VCodLoja = 1 Then
                Label4.Visible = True
                Panel2.Visible = True
            End If

            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Using dr As SqlDataReader = cmd.ExecuteReader
                ' Only the first row returned is read; if Config is empty, every control keeps its
                ' designer default.
                If dr.HasRows Then
                    dr.Read()
                    TxEmail.Text = mCstr(dr("EmailLoginWabiz"))
                    TxSenha.Text = mCstr(dr("SenhaLoginWabiz"))
                    TxEmail2.Text = mCstr(dr("EmailLoginWabiz2"))
                    TxSenha2.Text = mCstr(dr("SenhaLoginWabiz2"))
                    ' Any stored value other than "S" leaves the box unchecked.
                    CheckBox1.Checked = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
            End Using


        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub
End Class
