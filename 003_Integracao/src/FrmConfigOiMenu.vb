' Loads and saves four integration settings held in the Config table. On open, the form reads the
' first row into a token box, an IP/port box, a check box and a pair of radio buttons. The save
' button writes the same values back. Each handler opens its own SqlConnection from
' ConexaoTaltatix and closes it in Finally.
Imports System.Data.SqlClient

Public Class FrmConfigOiMenu

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim cmd As New SqlCommand

        Try

            ' The statement has no WHERE clause, so every Config row gets the same values. The
            ' check box is stored as S or N, and the radio pair as T or C, or as an empty string
            ' when neither is checked.
            cmd.CommandText = "Update Config Set OiMenuToken=@OiMenuToken,OiMenuIPPorta=@OiMenuIPPorta" &
                ",UtilizaOiMenuNaMesa='" & IIf(CheckBox1.Checked, "S", "N") & "',IndicadorMesaCartaoConsumoOiMenu='" & IIf(RadioButton1.Checked, "T", IIf(RadioButton2.Checked, "C", "")) & "'"
            cmd.Parameters.AddWithValue("@OiMenuToken", TxToken.Text)
            cmd.Parameters.AddWithValue("@OiMenuIPPorta", TxIPPorta.Text)
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            ' ExecuteNonQuery returns the number of affected rows, so zero means Config has no
            ' rows to update.
            If cmd.ExecuteNonQuery <> 0 Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub FrmConfigOiMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand

        Try
            cmd.CommandText = "Select OiMenuToken,OiMenuIPPorta,UtilizaOiMenuNaMesa,IndicadorMesaCartaoConsumoOiMenu From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()

            Using dr As SqlDataReader = cmd.ExecuteReader()

                ' Only the first row is read. If the stored indicator is neither T nor C, both
                ' radio buttons keep their current state.
                If dr.HasRows Then
                    dr.Read()

                    TxToken.Text = mCstr(dr("OiMenuToken"))
                    TxIPPorta.Text = mCstr(dr("OiMenuIPPorta"))
                    CheckBox1.Checked = IIf(mCstr(dr("UtilizaOiMenuNaMesa")) = "S", True, False)
                    If mCstr(dr("IndicadorMesaCartaoConsumoOiMenu")) = "T" Then
                        RadioButton1.Checked = True
                    ElseIf mCstr(dr("IndicadorMesaCartaoConsumoOiMenu")) = "C" Then
                        RadioButton2.Checked = True
                    End If

                End If
            End Using

        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub
End Class
