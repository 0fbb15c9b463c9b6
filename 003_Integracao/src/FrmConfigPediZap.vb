' Loads and saves integration settings kept in the Config table: two URL/token pairs and three
' yes/no options. On load the form fills its text boxes and check boxes from the first row read.
' Button2 writes the current control values back, and Button1 just closes the form. Check boxes
' map to "S" and "N" in both directions, so both methods must keep that encoding. Each method
' opens its own connection from ConexaoTaltatix and closes it in Finally.
Imports System.Data.SqlClient

Public Class FrmConfigPediZap

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmd As New SqlCommand
        Try
            ' There is no WHERE clause, so every row of Config receives these values; the load
            ' path reads only the first row.
            cmd.CommandText = "Update Config Set Token2RS =@Token2RS,URL2RS=@URL2RS,Token2RS1 =@Token2RS1,URL2RS1=@URL2RS1,   AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomatica,RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens"
            cmd.Parameters.AddWithValue("@Token2RS", TxToken2RS.Text)
            cmd.Parameters.AddWithValue("@URL2RS", TxURL2RS.Text)
            cmd.Parameters.AddWithValue("@Token2RS1", TxToken2RS1.Text)
            cmd.Parameters.AddWithValue("@URL2RS1", TxURL2RS1.Text)
            cmd.Parameters.AddWithValue("@AprovacaoAutomatica", IIf(CheckBox1.Checked = True, "S", "N"))
            cmd.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked = True, "S", "N"))
            cmd.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked = True, "S", "N"))
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, which VB converts to Boolean. Zero
            ' rows, as with an empty Config table, gives the failure message, and any other count
            ' gives success.
            If cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If
        Catch LEx As Exception
            Throw New System.Exception(LEx.Message)
        Finally
            cmd.Connection.Close()
        End Try

    End Sub

    Private Sub FrmConfig2RS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand
        Try
            ' The extra label and panel are shown only for these three store codes; other stores
            ' keep their designer visibility.
            If VCodLoja = 2985 Or VCodLoja = 1 Or VCodLoja = 769 Then
                Label1.Visible = True
                Panel1.Visible = True

            End If
            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Using Rs As SqlDataReader = cmd.ExecuteReader
                ' An empty Config table leaves every control at its designer default.
                If Rs.HasRows Then
                    Rs.Read()
                    TxURL2RS.Text = mCstr(Rs!URL2RS)
                    TxToken2RS.Text = mCstr(Rs!Token2RS)

                    TxURL2RS1.Text = mCstr(Rs!URL2RS1)
                    TxToken2RS1.Text = mCstr(Rs!Token2RS1)


                    CheckBox1.Checked = IIf(mCstr(Rs!AprovacaoAutomaticaIntegracaoIFoodAPI) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(Rs!RequisitarSenhaParaCancelarPedidoIntegracao) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(Rs!AgruparItensIntegracaoMesmoCodigoValorObsDescritivo) = "S", True, False)
                End If
                Rs.Close()
            End Using
        Catch LEx As Exception
            Throw New System.Exception(LEx.Message)
        Finally
            cmd.Connection.Close()
        End Try

    End Sub
End Class
