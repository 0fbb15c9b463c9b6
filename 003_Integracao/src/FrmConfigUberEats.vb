' Edits the Uber Eats integration settings kept in the Config table. On load the form reads the
' first Config row into the store-id boxes and the three checkboxes. The save button writes the
' text boxes and checkboxes back with a parameterized UPDATE. Yes/no options are stored as "S"/"N"
' strings in both directions, so the load and save mappings must change together. Each handler
' opens its own connection from ConexaoTaltatix and closes it in Finally.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

Public Class FrmConfigUberEats

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmdConfig As New SqlClient.SqlCommand
        Try

            ' The UPDATE has no WHERE clause, so it writes the same values into every Config row,
            ' while the loader reads only the first row.
            cmdConfig.CommandText = "Update Config Set " &
                "Client_Id_UberEats=@ClientId, " &
                "client_secret_UberEats=@ClientSecret," &
                "id_loja_UberEats=@IdLoja," &
                "id_loja_UberEats2=@IdLoja2, " &
                "AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomatica," &
                "RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha," &
                "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens"
            cmdConfig.Parameters.AddWithValue("@ClientId", TxClientId.Text)
            cmdConfig.Parameters.AddWithValue("@ClientSecret", TxClientSecret.Text)
            cmdConfig.Parameters.AddWithValue("@IdLoja", TxIdLoja.Text)
            cmdConfig.Parameters.AddWithValue("@IdLoja2", TxIdLoja2.Text)
            ' Checked maps to "S" and unchecked to "N", matching the = "S" test used when loading.
            cmdConfig.Parameters.AddWithValue("@AprovacaoAutomatica", IIf(CheckBox1.Checked = True, "S", "N"))
            cmdConfig.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked = True, "S", "N"))
            cmdConfig.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked = True, "S", "N"))


            cmdConfig.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmdConfig.Connection.Open()

            ' ExecuteNonQuery returns the affected row count, and any nonzero count converts to
            ' True. So an empty Config table gives zero rows and shows the second message.
            If cmdConfig.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdConfig.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigWabiz_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmdConfig As New SqlClient.SqlCommand


        Try
            ' Only store codes 984 and 1 make the second store-id box and its label visible. The
            ' box is loaded and saved whether or not it is shown.
            If VCodLoja = 984 Or VCodLoja = 1 Then
                TxIdLoja2.Visible = True
                Label4.Visible = True
            End If


            cmdConfig.CommandText = "Select * From Config"

            cmdConfig.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cmdConfig.Connection.Open()
            Using ReadConfig As SqlClient.SqlDataReader = cmdConfig.ExecuteReader
                ' With no rows the controls keep their current values. Otherwise only the first
                ' row is read, and the client id and secret boxes are not filled from it.
                If ReadConfig.HasRows Then
                    ReadConfig.Read()
                    TxIdLoja.Text = mCstr(ReadConfig!id_loja_UberEats)
                    TxIdLoja2.Text = mCstr(ReadConfig!id_loja_UberEats2)

                    Me.CheckBox1.Checked = IIf(mCstr(ReadConfig!AprovacaoAutomaticaIntegracaoIFoodAPI) = "S", True, False)
                    Me.CheckBox2.Checked = IIf(mCstr(ReadConfig!RequisitarSenhaParaCancelarPedidoIntegracao) = "S", True, False)
                    Me.CheckBoxX.Checked = IIf(mCstr(ReadConfig!AgruparItensIntegracaoMesmoCodigoValorObsDescritivo) = "S", True, False)


                End If
            End Using


        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdConfig.Connection.Close()
        End Try


    End Sub
End Class
