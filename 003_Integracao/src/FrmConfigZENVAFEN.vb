' Loads and saves integration settings held in the Config table: a token, a branch code and three
' "S"/"N" flags. On load, the first Config row fills the text boxes and check boxes. On save, an
' UPDATE with no WHERE clause writes them back, so every Config row receives the same values. Each
' handler opens its own connection from ConexaoTaltatix and closes it in Finally.
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports RestSharp
Imports System.Device.Location
Imports System.Math

Public Class FrmConfigZENVAFEN

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim cmdSql As New SqlCommand


        Try

            ' Check box states are written into the SQL text as "S" when checked and "N"
            ' otherwise; only the token and branch code are passed as parameters.
            cmdSql.CommandText = "Update Config Set ZENVAFENToken=@ZENVAFENToken,CodigoFilialZENVAFEN=@CodigoFilialZENVAFEN, AprovacaoAutomaticaIntegracaoIFoodAPI='" &
                IIf(CheckBox1.Checked = True, "S", "N") &
                "', RequisitarSenhaParaCancelarPedidoIntegracao='" &
                IIf(CheckBox2.Checked = True, "S", "N") &
                "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" &
                IIf(CheckBoxX.Checked = True, "S", "N") &
                "'"
            cmdSql.Parameters.AddWithValue("@ZENVAFENToken", TxToken.Text)
            cmdSql.Parameters.AddWithValue("@CodigoFilialZENVAFEN", TxCodFilial.Text)


            cmdSql.Connection = New SqlConnection(ConexaoTaltatix)
            cmdSql.Connection.Open()

            Dim res As Integer = cmdSql.ExecuteNonQuery

            ' res is the affected row count, and any non-zero Integer counts as true. One Config
            ' row shows the success message, while an empty table shows the "none saved" message.
            If res Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If


        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdSql.Connection.Close()

        End Try

    End Sub

    Private Sub FrmConfigZENVAFEN_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim cmdSql As New SqlCommand

        Try
            cmdSql.CommandText = "Select ZENVAFENToken,CodigoFilialZENVAFEN,AprovacaoAutomaticaIntegracaoIFoodAPI,RequisitarSenhaParaCancelarPedidoIntegracao,AgruparItensIntegracaoMesmoCodigoValorObsDescritivo From Config"
            cmdSql.Connection = New SqlConnection(ConexaoTaltatix)
            cmdSql.Connection.Open()

            Using dr As SqlDataReader = cmdSql.ExecuteReader

                ' With no rows the controls keep their designer values, and if there are several
                ' rows, only the first is read.
                If dr.HasRows Then

                    dr.Read()

                    TxToken.Text = mCstr(dr("ZENVAFENToken"))
                    TxCodFilial.Text = mCstr(dr("CodigoFilialZENVAFEN"))
                    ' Only a stored "S" checks the box; any other value leaves it unchecked,
                    ' matching the values the save handler writes.
                    CheckBox1.Checked = CBool(IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False))
                    CheckBox2.Checked = CBool(IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False))
                    CheckBoxX.Checked = CBool(IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False))

                End If
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdSql.Connection.Close()

        End Try

    End Sub
End Class
