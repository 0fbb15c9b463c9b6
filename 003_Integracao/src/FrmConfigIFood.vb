' Reads integration settings from the first row of the Config table into the form and writes them
' back when Button3 is clicked. The load step also shows one extra store-id row for each
' additional store recorded for the current store code. Yes/no settings are stored as "S" or "N"
' and map to check boxes. Store ids, client id, secret and API version are sent as parameters.
' Each database method opens its own connection and closes it in Finally, and two change handlers
' keep the negotiation-platform approval and rejection boxes from both being checked.
Imports System.Data.SqlClient
Imports RestSharp
Imports Newtonsoft.Json.Linq

Public Class FrmConfigIFood

    Private Sub FrmConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand

        Try

            ' Only the first entry matching VCodLoja is used; an empty result leaves the extra
            ' labels and panels as the designer set them.
            Dim Result As List(Of IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant) = VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Where(Function(x) x.Codloja = VCodLoja).ToList
            If Result IsNot Nothing Then
                If Result.Count > 0 Then
                    ' Panels appear cumulatively: 2 shows Label4 and Panel5, 3 adds Label5 and
                    ' Panel2, and 4 adds Label6 and Panel1. Any other count, such as 1 or 5,
                    ' reveals none of them.
                    If Result.Item(0).NumeroLojas = 2 Then
                        Me.Label4.Visible = True
                        Me.Panel5.Visible = True
                    End If
                    If Result.Item(0).NumeroLojas = 3 Then
                        Me.Label4.Visible = True
                        Me.Panel5.Visible = True
                        Me.Label5.Visible = True
                        Me.Panel2.Visible = True
                    End If
                    If Result.Item(0).NumeroLojas = 4 Then
                        Me.Label4.Visible = True
                        Me.Panel5.Visible = True
                        Me.Label5.Visible = True
                        Me.Panel2.Visible = True
                        Me.Label6.Visible = True
                        Me.Panel1.Visible = True
                    End If
                End If
            End If

            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Using dr As SqlDataReader = cmd.ExecuteReader
                ' Only the first row is read; an empty table leaves every control as it was.
                If dr.HasRows Then
                    dr.Read()
                    ' Any stored value other than "S", including null or "N", leaves the box
                    ' unchecked.
                    Me.CheckBox1.Checked = IIf(mCstr(dr("NotificarIFoodMerchantExpedicaoAppLogistica")) = "S", True, False)
                    Me.TxIdLoja1IFoodMerchant.Text = mCstr(dr("IdLoja1IFoodMerchant"))
                    Me.TxIdLoja2IFoodMerchant.Text = mCstr(dr("IdLoja2IFoodMerchant"))
                    Me.TxIdLoja3IFoodMerchant.Text = mCstr(dr("IdLoja3IFoodMerchant"))
                    Me.TxIdLoja4IFoodMerchant.Text = mCstr(dr("IdLoja4IFoodMerchant"))
                    Me.CheckBox5.Checked = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    Me.CheckBox4.Checked = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    Me.CheckBox3.Checked = IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                    Me.CheckBox2.Checked = IIf(mCstr(dr("RejeicaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    ' CheckBox6 is set before CheckBox7, so if both columns hold "S", checking
                    ' CheckBox7 clears CheckBox6 through its handler.
                    Me.CheckBox6.Checked = IIf(mCstr(dr("AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao")) = "S", True, False)
                    Me.CheckBox7.Checked = IIf(mCstr(dr("RejeicaoAutomaticaDaPlataformaNegociacao")) = "S", True, False)
                    ' The first combo item equal to the stored version is selected; if none
                    ' matches, the current selection stays.
                    For i As Integer = 0 To ComboBox1.Items.Count - 1 Step 1
                        If Me.ComboBox1.Items.Item(i) = mCstr(dr("VersaoAPIIFoodMerchant")) Then
                            Me.ComboBox1.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
                dr.Close()
            End Using


        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the original message, without its
            ' type or stack trace.
            Throw New Exception(ex.Message)
        Finally
            ' Runs on both success and failure, so the connection opened above is always closed.
            cmd.Connection.Close()
        End Try

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim cmd As New SqlCommand

        Try
            ' There is no WHERE clause, so every row in Config receives the same values, while the
            ' load step reads back only the first row. Check-box states are written directly into
            ' the SQL text as 'S' or 'N', and text box values are bound to parameters.
            cmd.CommandText = "Update Config Set " & _
                                                "ClientIdIFoodMerchant=@ClientIdIFoodMerchant," & _
                                                "ClientSecretIFoodMerchant=@ClientSecretIFoodMerchant," & _
                                                "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(Me.CheckBox5.Checked, "S", "N") & "'," & _
                                                "IdLoja1IFoodMerchant=@IdLoja1IFoodMerchant," & _
                                                "IdLoja2IFoodMerchant=@IdLoja2IFoodMerchant," & _
                                                "VersaoAPIIFoodMerchant=@VersaoAPIIFoodMerchant," & _
                                                "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(Me.CheckBox4.Checked, "S", "N") & "'," & _
                                                "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(Me.CheckBox3.Checked, "S", "N") & "'," & _
                                                "NotificarIFoodMerchantExpedicaoAppLogistica='" & IIf(Me.CheckBox1.Checked, "S", "N") & "'," & _
                                                "RejeicaoAutomaticaIntegracaoIFoodAPI='" & IIf(Me.CheckBox2.Checked, "S", "N") & "'," & _
                                                "IdLoja3IFoodMerchant=@IdLoja3IFoodMerchant," & _
                                                "IdLoja4IFoodMerchant=@IdLoja4IFoodMerchant,"

            ' This continues after the trailing comma in the text above, and the statement needs
            ' both parts to be valid.
            cmd.CommandText += "AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao='" & IIf(Me.CheckBox6.Checked, "S", "N") & "',RejeicaoAutomaticaDaPlataformaNegociacao='" & IIf(Me.CheckBox7.Checked, "S", "N") & "'"

            cmd.Parameters.AddWithValue("@ClientIdIFoodMerchant", Me.TxClientIdIFoodMerchant.Text)
            cmd.Parameters.AddWithValue("@ClientSecretIFoodMerchant", Me.TxClientSecretIFoodMerchant.Text)
            cmd.Parameters.AddWithValue("@IdLoja1IFoodMerchant", Me.TxIdLoja1IFoodMerchant.Text)
            cmd.Parameters.AddWithValue("@IdLoja2IFoodMerchant", Me.TxIdLoja2IFoodMerchant.Text)
            cmd.Parameters.AddWithValue("@VersaoAPIIFoodMerchant", Me.ComboBox1.Text)
            cmd.Parameters.AddWithValue("@IdLoja3IFoodMerchant", Me.TxIdLoja3IFoodMerchant.Text)
            cmd.Parameters.AddWithValue("@IdLoja4IFoodMerchant", Me.TxIdLoja4IFoodMerchant.Text)

            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            ' The affected-row count is converted to Boolean. Zero rows, as with an empty Config
            ' table, gives False and the failure message; one or more rows gives the success
            ' message.
            If cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Closes the connection whether the update succeeded or threw.
            cmd.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Clearing CheckBox7 here raises its handler, which does nothing because that box is now
    ''' unchecked, so the two handlers never call each other in a loop.
    ''' </summary>
    Private Sub CheckBox6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox6.CheckedChanged
        If Me.CheckBox6.Checked Then
            Me.CheckBox7.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the handler above: checking rejection clears approval, so at most one of the two can
    ''' be checked and saved as "S".
    ''' </summary>
    Private Sub CheckBox7_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox7.CheckedChanged
        If Me.CheckBox7.Checked Then
            Me.CheckBox6.Checked = False
        End If
    End Sub

End Class
