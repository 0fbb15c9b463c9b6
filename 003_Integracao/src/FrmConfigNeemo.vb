' Settings form that reads the Neemo integration fields from the Config table into its controls on
' load, and writes them all back in one UPDATE on save. Each check box is stored as "S" when
' checked and "N" otherwise. Each handler opens its own connection, closes it in Finally, and
' rethrows any error as a new Exception that keeps only the message.
Imports System.Data.SqlClient

Public Class FrmConfigNeemo
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Closes without saving, so any edits since load are discarded.
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Rejects only when both tokens are non-empty and equal after trimming, so " abc" and "abc
        ' " are refused, while two empty boxes pass.
        If TxToken.Text.Length > 0 And TxToken2.Text.Length > 0 And TxToken.Text.Trim = TxToken2.Text.Trim Then
            MsgBox("Token-1  e  Token-2  Devem Ter Conteudos Diferentes. Nenhuma Operação Realizada", MsgBoxStyle.Critical)
            Exit Sub
        End If


        Dim cmdUp As New SqlCommand
        Try

            ' There is no WHERE clause, so every row of Config receives these values.
            cmdUp.CommandText = "Update Config Set NeemoToken=@NeemoToken,AprovacaoAutomaticaIntegracaoIFoodAPI=@AprovacaoAutomatica, NeemoToken1=@NeemoToken1, NeemoToken2=@NeemoToken2,RequisitarSenhaParaCancelarPedidoIntegracao=@RequisitarSenha, AgruparItensIntegracaoMesmoCodigoValorObsDescritivo=@AgruparItens,NotificarNeemoExpedicaoAppLogistica=@NotificarExpedicao"
            cmdUp.Parameters.AddWithValue("@NeemoToken", TxToken.Text)
            cmdUp.Parameters.AddWithValue("@AprovacaoAutomatica", IIf(CheckBox1.Checked = True, "S", "N"))
            ' Keeps the first 50 characters of the combo text, then trims, so a 60-character entry
            ' loses its last 10.
            cmdUp.Parameters.AddWithValue("@NeemoToken1", Mid(ComboBox1.Text, 1, 50).Trim)
            cmdUp.Parameters.AddWithValue("@NeemoToken2", TxToken2.Text)
            cmdUp.Parameters.AddWithValue("@RequisitarSenha", IIf(CheckBox2.Checked = True, "S", "N"))
            cmdUp.Parameters.AddWithValue("@AgruparItens", IIf(CheckBoxX.Checked = True, "S", "N"))
            cmdUp.Parameters.AddWithValue("@NotificarExpedicao", IIf(CheckBox3.Checked = True, "S", "N"))
            cmdUp.Connection = New SqlConnection(ConexaoTaltatix)
            cmdUp.Connection.Open()
            ' The affected-row count converts to Boolean: 0 gives the failure message, and any
            ' positive count gives success.
            If cmdUp.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdUp.Connection.Close()
        End Try
    End Sub


    Private Sub FrmConfigNeemo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmdL As New SqlCommand
        Try
            cmdL.CommandText = "Select * From Config"
            cmdL.Connection = New SqlConnection(ConexaoTaltatix)
            cmdL.Connection.Open()
            Using rd = cmdL.ExecuteReader
                If rd.HasRows Then
                    ' Only the first row is loaded, matching the table-wide UPDATE on save.
                    rd.Read()
                    TxToken.Text = mCstr(rd.Item("NeemoToken"))
                    ' Only "S" checks the box; "N", empty or any other value leaves it unchecked.
                    CheckBox1.Checked = IIf(mCstr(rd.Item("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(rd.Item("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    ComboBox1.Text = mCstr(rd.Item("NeemoToken1"))
                    CheckBoxX.Checked = IIf(mCstr(rd.Item("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                    TxToken2.Text = mCstr(rd.Item("NeemoToken2"))
                    CheckBox3.Checked = IIf(mCstr(rd.Item("NotificarNeemoExpedicaoAppLogistica")) = "S", True, False)
                End If
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmdL.Connection.Close()
        End Try
    End Sub
End Class
