' Loads the Delivery Direto integration settings from the Config table into the form's text boxes
' and check boxes when the form opens, and writes them back in one parameterized UPDATE when
' Button2 is clicked. The three check boxes are stored as the text flags "S" or "N". Load and save
' run independently, each opening and closing its own connection.
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices.Marshal
Imports Newtonsoft.Json
Imports RestSharp



Public Class FrmConfigDeliveryDireto

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Cmd As New SqlCommand
        Try

            ' The statement has no WHERE clause, so every row in Config receives these values.
            Cmd.CommandText = "Update Config Set ClientIdDeliveryDireto=@ClientId, " &
                              "ClientSecretDeliveryDireto=@ClientSecret, " &
                              "XDeliveryDiretoID=@IdLoja, " &
                              "AprovacaoAutomaticaIntegracaoIFoodAPI=@Aprovacao, " &
                              "RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha, " &
                              "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens," &
                              "LoginDeliveryDireto=@Login," &
                              "SenhaDeliveryDireto=@Senha," &
                              "IdPedidoDeliveryDireto=@IdPedido"
            Cmd.Parameters.AddWithValue("@ClientId", TxClientId.Text)
            Cmd.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            Cmd.Parameters.AddWithValue("@IdLoja", TxIdLoja.Text)
            Cmd.Parameters.AddWithValue("@Aprovacao", IIf(CheckBox1.Checked, "S", "N"))
            Cmd.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked, "S", "N"))
            Cmd.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked, "S", "N"))
            Cmd.Parameters.AddWithValue("@Login", TxLogin.Text)
            Cmd.Parameters.AddWithValue("@Senha", TxSenha.Text)
            Cmd.Parameters.AddWithValue("@IdPedido", TxIdPedido.Text)

            Cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, and any nonzero count counts as
            ' True. For example, an empty Config table gives 0 and shows the "Nenhuma" message.
            If Cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            ' Only the message is carried into the new exception; the Finally block still closes
            ' the connection first.
            Throw New Exception(ex.Message)
        Finally
            Cmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigDeliveryDireto_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim Cmd As New SqlCommand
        Try
            ' All rows are selected, but only the first one is read into the controls.
            Cmd.CommandText = "Select * From Config"
            Cmd.Connection = New SqlConnection(ConexaoTaltatix)
            Cmd.Connection.Open()
            Using Reader As SqlDataReader = Cmd.ExecuteReader
                If Reader.HasRows Then
                    Reader.Read()
                    TxClientId.Text = mCstr(Reader("ClientIdDeliveryDireto"))
                    TxClientSecret.Text = mCstr(Reader("clientSecretDeliveryDireto"))
                    TxIdLoja.Text = mCstr(Reader("XDeliveryDiretoID"))
                    TxLogin.Text = mCstr(Reader("LoginDeliveryDireto"))
                    TxSenha.Text = mCstr(Reader("SenhaDeliveryDireto"))
                    TxIdPedido.Text = mCint(Reader("IdPedidoDeliveryDireto"), 0)
                    ' Only the exact value "S" checks the box; "N", an empty value or any other
                    ' text leaves it unchecked.
                    CheckBox1.Checked = IIf(mCstr(Reader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Reader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(Reader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Cmd.Connection.Close()
        End Try


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub TxIdPedido_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxIdPedido.KeyPress
        ' InStr returns 0 when the key is not a digit. Only digits, Backspace and Enter pass
        ' through; for any other key, KeyChar is overwritten so the key does not reach the box.
        If InStr("0123456789", e.KeyChar) = 0 And e.KeyChar <> vbBack And e.KeyChar <> vbCr Then
            e.KeyChar = ""
        Else
            ' Pressing Enter in the order-id box moves focus to the password box.
            If e.KeyChar = vbCr Then
                TxSenha.Focus()
            End If
        End If
    End Sub
End Class
