' Loads the Rappi credentials and three S/N integration flags from the Config table into the
' form's fields when the form opens, and writes them back when Button4 is clicked. Load and save
' each open their own connection from ConexaoTaltatix and close it in Finally.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Public Class FrmConfigRappi
    ''' <summary>
    ''' Wired to Button3; closes the form without writing anything.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Close()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim cmd As New SqlCommand
        Try
            ' With no WHERE clause, every row of Config is updated. Text fields go in as
            ' parameters, while each checkbox becomes a literal "S" when checked and "N"
            ' otherwise.
            cmd.CommandText = "Update Config Set" _
            & " RappiClienteID=@RappiClienteID," _
            & "RappiClientSecret=@RappiClientSecret," _
            & "RappiAudience=@RappiAudience," _
            & "RappiStoreID=@RappiStoreID," _
            & "AprovacaoAutomaticaIntegracaoIFoodAPI='" & IIf(CheckBox1.Checked = True, "S", "N") & "'," _
            & "RequisitarSenhaParaCancelarPedidoIntegracao='" & IIf(CheckBox2.Checked = True, "S", "N") & "'," _
            & "AgruparItensIntegracaoMesmoCodigoValorObsDescritivo='" & IIf(CheckBoxX.Checked = True, "S", "N") & "'"
            cmd.Parameters.AddWithValue("@RappiClienteID", TxClientId.Text)
            cmd.Parameters.AddWithValue("@RappiClientSecret", TxClientSecret.Text)
            cmd.Parameters.AddWithValue("@RappiAudience", TxAudience.Text)
            cmd.Parameters.AddWithValue("@RappiStoreID", TxStoreID.Text)
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            ' The affected-row count converts to True when it is nonzero, so an empty Config table
            ' shows the "nothing saved" message instead of the success one.
            If cmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", vbInformation)
            Else
                MsgBox("Nenhuma Configuração Gravada", vbCritical)
            End If
        Catch ex As Exception
            ' The rethrown exception keeps only the message text.
            Throw New Exception(ex.Message)
        Finally
            ' Runs on both the success and failure paths.
            cmd.Connection.Close()
        End Try
    End Sub
    Private Sub FrmConfigByFood_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim cmd As New SqlCommand
        Try
            ' Only the first row returned is read. If there are no rows, the controls keep their
            ' designer values.
            cmd.CommandText = "Select * From Config"
            cmd.Connection = New SqlConnection(ConexaoTaltatix)
            cmd.Connection.Open()
            Using reader As SqlDataReader = cmd.ExecuteReader
                If reader.HasRows Then
                    reader.Read()
                    TxClientId.Text = mCstr(reader("RappiClienteID"))
                    TxClientSecret.Text = mCstr(reader("RappiClientSecret"))
                    TxAudience.Text = mCstr(reader("RappiAudience"))
                    TxStoreID.Text = mCstr(reader("RappiStoreID"))
                    ' A checkbox is ticked only when the column reads exactly "S"; any other value
                    ' leaves it unticked.
                    CheckBox1.Checked = IIf(mCstr(reader("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    CheckBox2.Checked = IIf(mCstr(reader("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)
                    CheckBoxX.Checked = IIf(mCstr(reader("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)
                End If
                reader.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            cmd.Connection.Close()
        End Try
    End Sub
End Class
