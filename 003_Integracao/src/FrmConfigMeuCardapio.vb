' Loads and saves integration settings held in the Config table: client credentials, URL, last
' order number and three S/N flags shown as check boxes. On load, the first row read fills the
' controls. The save button writes the controls back with an Update that has no Where clause, so
' it applies to every Config row. Both handlers open a connection from ConexaoTaltatix and close
' it in Finally.
Imports System.Data.SqlClient
Public Class FrmConfigMeuCardapio

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim CmdWeb As New SqlCommand
        Try

            ' Credentials and URL are passed as parameters, while the order number and flags are
            ' concatenated into the SQL text, each check box becoming 'S' when checked and 'N'
            ' otherwise.
            CmdWeb.CommandText = "Update Config Set " +
                "client_idMeuCardapio =@ClientId," +
                "client_secretMeuCardapio=@ClientSecret," +
                "UrlMeuCardapio=@Url," +
                "NumeroUltimoPedidoMeuCardapio=" & mCint(TxCodigoUltimoPedido.Text, 0) & "," +
                "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked, "S", "N") & "'," +
                "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked, "S", "N") & "'," +
                "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked, "S", "N") & "'"
            CmdWeb.Parameters.AddWithValue("@ClientId", TxClientId.Text)
            CmdWeb.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            CmdWeb.Parameters.AddWithValue("@Url", TxURL.Text)

            CmdWeb.Connection = New SqlConnection(ConexaoTaltatix)
            CmdWeb.Connection.Open()

            ' ExecuteNonQuery returns the rows affected, so zero means Config had no row to
            ' update.
            If CmdWeb.ExecuteNonQuery() <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            CmdWeb.Connection.Close()
        End Try

    End Sub

    Private Sub FrmMeuCardapio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim CmdWeb As New SqlCommand

        Try
            CmdWeb.CommandText = "Select * From Config"
            CmdWeb.Connection = New SqlConnection(ConexaoTaltatix)
            CmdWeb.Connection.Open()

            Using Rst As SqlDataReader = CmdWeb.ExecuteReader
                ' Only the first row is used, and with no rows the controls keep their current
                ' values.
                If Rst.HasRows Then
                    Rst.Read()
                    TxClientId.Text = mCstr(Rst("client_idMeuCardapio"))
                    TxClientSecret.Text = mCstr(Rst("client_secretMeuCardapio"))
                    TxURL.Text = mCstr(Rst("UrlMeuCardapio"))
                    TxCodigoUltimoPedido.Text = CStr(mCint(Rst("NumeroUltimoPedidoMeuCardapio"), 0))
                    ' A box is checked only when mCstr of the stored value is exactly "S", so any
                    ' other value leaves it unchecked.
                    CheckBox1.Checked = If(mCstr(Rst("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = If(mCstr(Rst("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = If(mCstr(Rst("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
                Rst.Close()
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            CmdWeb.Connection.Close()
        End Try
    End Sub

    Private Sub TxCodigoUltimoPedido_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxCodigoUltimoPedido.KeyPress
        ' InStr returns 0 for characters outside the digit string, so "a" is discarded through
        ' Chr(0) while "5" (position 6) and backspace (code 8) pass.
        If InStr("0123456789", e.KeyChar) = 0 AndAlso e.KeyChar <> ChrW(8) Then
            e.KeyChar = Chr(0)
        End If
    End Sub
End Class
