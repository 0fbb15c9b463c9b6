' A settings form for the Americanas integration that works on the Config table. Loading the form
' reads the first Config row into three text boxes and three check boxes. Button2 writes those
' values back with a single UPDATE, and Button1 closes the form. Check box states are stored as
' the text "S" or "N". Each handler opens its own connection from ConexaoTaltatix and closes it in
' Finally.
Imports System.Data.SqlClient
Public Class FrmConfigAmericanas
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim Comm As New SqlCommand
        Try
            ' The UPDATE has no WHERE clause, so it sets every row in Config. The three credential
            ' values are passed as parameters, while the three flags are concatenated into the SQL
            ' as literal 'S' or 'N'.
            Comm.CommandText = "Update Config Set Client_Id_Americanas=@ClientId,Client_Secret_Americanas=@ClientSecret," &
                "Store_Id1_Americanas=@StoreId,AprovacaoAutomaticaIntegracaoIFoodAPI='" & CType(IIf(CheckBox1.Checked, "S", "N"), String) & "'," &
                "RequisitarSenhaParaCancelarPedidoIntegracao='" & CType(IIf(CheckBox2.CheckState = CheckState.Checked, "S", "N"), String) & "', AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & CType(IIf(CheckBoxX.Checked, "S", "N"), String) & "'"
            Comm.Parameters.AddWithValue("@ClientId", TxClient_ID.Text)
            Comm.Parameters.AddWithValue("@ClientSecret", TxClient_Secret.Text)
            Comm.Parameters.AddWithValue("@StoreId", TxStore_ID.Text)
            With Comm : .Connection = New SqlConnection(ConexaoTaltatix) : .Connection.Open() : End With
            ' The affected-row count is converted to Boolean. Zero rows shows the failure message,
            ' and any other count shows the success message.
            If Comm.ExecuteNonQuery Then MsgBox("Configuração Gravada Com Sucesso", vbInformation) Else MsgBox("Nenhuma Configuração Gravada", vbCritical)
        Catch ex As Exception
            ' Only the message is carried into the new exception, so the original exception type
            ' and stack trace are not kept.
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigAmericanas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sqlCom As New SqlCommand
        Try
            sqlCom.CommandText = "Select * From Config"
            sqlCom.Connection = New SqlConnection(ConexaoTaltatix)
            sqlCom.Connection.Open()
            Using tblconfig = sqlCom.ExecuteReader
                ' Only the first returned row is read. If Config is empty, every control keeps its
                ' designer value.
                If tblconfig.HasRows Then
                    tblconfig.Read()
                    TxClient_ID.Text = mCstr(tblconfig("Client_Id_Americanas"))
                    TxClient_Secret.Text = mCstr(tblconfig("Client_Secret_Americanas"))
                    TxStore_ID.Text = mCstr(tblconfig("Store_Id1_Americanas"))
                    ' A flag is checked only when the stored text equals "S" exactly. Any other
                    ' value, including "s", leaves it unchecked.
                    CheckBox1.Checked = IIf(mCstr(tblconfig("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(tblconfig("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(tblconfig("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
                tblconfig.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            sqlCom.Connection.Close()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub
End Class
