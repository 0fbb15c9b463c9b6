' Loads and saves the AiqFome integration settings held in the Config table. On load, the first
' Config row fills the credential text boxes and three "S"/"N" flags shown as check boxes. Button2
' writes every field back with one parameterized UPDATE, and Button1 closes the form. Each handler
' opens its own connection and closes it in Finally.
Imports System.Data.SqlClient
Public Class FrmConfigAiqFome
    Private Sub FrmConfigAiqFome_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim CmdMysql As New SqlCommand
        Try
            ' The second set of credential fields is made visible only here, and only when
            ' VCodLoja is 2902 or 1.
            If VCodLoja = 2902 Or VCodLoja = 1 Then
                TxUserName1.Visible = True
                TxPassWord1.Visible = True
                TxIdLoja1.Visible = True
                Label6.Visible = True
                Label7.Visible = True
                Label8.Visible = True
            End If

            CmdMysql.CommandText = "Select * From Config"
            CmdMysql.Connection = New SqlConnection(ConexaoTaltatix)
            CmdMysql.Connection.Open()
            Using Rmysql As SqlDataReader = CmdMysql.ExecuteReader
                ' Only the first returned row is read. An empty Config table leaves the controls
                ' unchanged.
                If Rmysql.HasRows Then
                    Rmysql.Read()
                    TxUserName.Text = mCstr(Rmysql.Item("UserNameAiqFome"))
                    TxPassWord.Text = mCstr(Rmysql.Item("PassWordAiqFome"))
                    ' Store IDs are trimmed both here and on save, so surrounding spaces never
                    ' round-trip.
                    TxIdLoja.Text = mCstr(Rmysql.Item("IdLojaAiqFome")).Trim
                    TxUserName1.Text = mCstr(Rmysql.Item("UserName1AiqFome"))
                    TxPassWord1.Text = mCstr(Rmysql.Item("PassWord1AiqFome"))
                    TxIdLoja1.Text = mCstr(Rmysql.Item("IdLoja1AiqFome")).Trim
                    ' Only the stored value "S" checks the box. "N" or any other value unchecks
                    ' it.
                    CheckBox1.Checked = IIf(mCstr(Rmysql.Item("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Rmysql.Item("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(Rmysql.Item("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
            End Using

        Catch exc As Exception
            ' The error is rethrown as a new exception that carries only the original message.
            Throw New Exception(exc.Message)
        Finally
            CmdMysql.Connection.Close()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim CmdMysql As New SqlCommand
        Try
            ' With no WHERE clause, every Config row receives these values, which keeps the single
            ' row read on load in step.
            CmdMysql.CommandText = "Update Config Set ClientIdAiqFome=@ClientId,ClientSecretAiqFome=@ClientSecret,UserNameAiqFome=@UserName,PassWordAiqFome=@PassWord,IdLojaAiqFome=@IdLoja,UserName1AiqFome=@UserName1,PassWord1AiqFome=@PassWord1,IdLoja1AiqFome=@IdLoja1,AprovacaoAutomaticaIntegracaoIFoodAPI=@Aprovacao,RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens"
            CmdMysql.Parameters.AddWithValue("@ClientId", TxClientID.Text)
            CmdMysql.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            CmdMysql.Parameters.AddWithValue("@UserName", TxUserName.Text)
            CmdMysql.Parameters.AddWithValue("@PassWord", TxPassWord.Text)
            CmdMysql.Parameters.AddWithValue("@IdLoja", TxIdLoja.Text.Trim)
            CmdMysql.Parameters.AddWithValue("@UserName1", TxUserName1.Text)
            CmdMysql.Parameters.AddWithValue("@PassWord1", TxPassWord1.Text)
            CmdMysql.Parameters.AddWithValue("@IdLoja1", TxIdLoja1.Text.Trim)
            ' Saves the check boxes as "S" or "N", the inverse of the mapping used on load.
            CmdMysql.Parameters.AddWithValue("@Aprovacao", IIf(CheckBox1.Checked = True, "S", "N"))
            CmdMysql.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked = True, "S", "N"))
            CmdMysql.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked = True, "S", "N"))
            CmdMysql.Connection = New SqlConnection(ConexaoTaltatix)
            CmdMysql.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, and any nonzero count counts as
            ' True. One updated row shows success, while zero (an empty Config table) shows the
            ' critical message.
            If CmdMysql.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch exc As Exception
            Throw New Exception(exc.Message)
        Finally
            CmdMysql.Connection.Close()
        End Try

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Closes the form without saving any edits.
        Me.Close()
    End Sub
End Class
