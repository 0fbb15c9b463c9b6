' Lists network addresses and edits integration settings kept in the Config table of the SQL
' Server database. Button2 fills a grid with machine name, IP and MAC address entries that
' GetMACAddressServidor collects into a list, and Button3 empties that grid. On load, the form
' reads the polling interval, the automatic delivery-transfer flag and the card-table number range
' from Config into its controls. Button4 writes those controls back to Config. Each database call
' opens its own connection and closes it in Finally.
Imports System.Net.NetworkInformation
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Net.Mail
Public Class FrmMacAddress
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        DataGridView1.Rows.Clear()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' GetMACAddressServidor fills this list passed by reference, and each entry becomes one
        ' grid row of name, IP and MAC.
        Dim Resultado As New List(Of EnderecoIP)
        GetMACAddressServidor("", True, Resultado)
        For Each XEndereco In Resultado
            DataGridView1.Rows.Add(XEndereco.NomeMaquina, XEndereco.IP, XEndereco.MacAddress)
        Next
    End Sub

    Private Sub FrmMacAddress_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim msqlcm As New SqlClient.SqlCommand
        Try
            msqlcm.CommandText = "Select TempoPoolingIntegracao," &
            "TransferenciaAutomaticaEntregaParaMesaCartao," &
            "NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega," &
            "NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega," &
            "NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega From Config"
            msqlcm.Connection = New SqlConnection(ConexaoTaltatix)
            msqlcm.Connection.Open()
            Using dr As SqlClient.SqlDataReader = msqlcm.ExecuteReader
                ' Only the first row returned is used, and if Config has no rows the controls keep
                ' their designer values.
                If dr.HasRows Then
                    dr.Read()
                    ' The stored seconds map to combo positions 30→0, 20→1 and 45→2, and any other
                    ' value, such as 60, falls back to position 0.
                    If mCint(dr("TempoPoolingIntegracao"), 0) = 30 Then
                        ComboBox1.SelectedIndex = 0
                    ElseIf mCint(dr("TempoPoolingIntegracao"), 0) = 20 Then
                        ComboBox1.SelectedIndex = 1
                    ElseIf mCint(dr("TempoPoolingIntegracao"), 0) = 45 Then
                        ComboBox1.SelectedIndex = 2
                    Else
                        ComboBox1.SelectedIndex = 0
                    End If
                    ' Only the exact text "S" checks the box, matching the "S"/"N" that Button4
                    ' writes.
                    CheckBox1.Checked = IIf(mCstr(dr("TransferenciaAutomaticaEntregaParaMesaCartao")) = "S", True, False)
                    TxMesaCartaoInicial.Text = mCint(dr("NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega"), 0)
                    TxMesaCartaoFinal.Text = mCint(dr("NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega"), 0)
                    TxMesaCartaoAtual.Text = mCint(dr("NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega"), 0)
                End If
            End Using
        Catch ex As Exception
            ' Errors reach the caller as a new exception that carries only the original message.
            Throw New Exception(ex.Message)
        Finally
            msqlcm.Connection.Close()
        End Try

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim msqlcm As New SqlClient.SqlCommand
        Try
            ' With no Where clause, the update applies to every row in Config, so all rows get the
            ' same values.
            msqlcm.CommandText = "Update Config Set TempoPoolingIntegracao=@TempoPoolingIntegracao," &
                    "TransferenciaAutomaticaEntregaParaMesaCartao=@TransferenciaAutomaticaEntregaParaMesaCartao," &
                    "NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega=@NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega," &
                    "NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega=@NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega," &
                    "NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega=@NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega"

            msqlcm.Connection = New SqlConnection(ConexaoTaltatix)
            msqlcm.Connection.Open()
            msqlcm.Parameters.Clear()
            ' The interval is taken from the combo's displayed text rather than its index, so the
            ' text must hold the number itself.
            msqlcm.Parameters.Add("@TempoPoolingIntegracao", SqlDbType.Int).Value = mCint(ComboBox1.Text, 0)
            msqlcm.Parameters.Add("@TransferenciaAutomaticaEntregaParaMesaCartao", SqlDbType.Char).Value = IIf(CheckBox1.Checked, "S", "N")
            msqlcm.Parameters.Add("@NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega", SqlDbType.Int).Value = mCint(TxMesaCartaoInicial.Text, 0)
            msqlcm.Parameters.Add("@NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega", SqlDbType.Int).Value = mCint(TxMesaCartaoFinal.Text, 0)
            msqlcm.Parameters.Add("@NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega", SqlDbType.Int).Value = mCint(TxMesaCartaoAtual.Text, 0)
            msqlcm.ExecuteNonQuery()
            ' The success message appears only after ExecuteNonQuery returns without throwing.
            MsgBox("Tempo Pooling Gravado Com Sucesso", vbInformation)

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            msqlcm.Connection.Close()
        End Try
    End Sub
End Class
