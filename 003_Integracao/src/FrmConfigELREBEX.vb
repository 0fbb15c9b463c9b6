Imports System.Data.SqlClient
''' <summary>
''' Form that shows and saves one text value from the Config table; the column comes from Coluna,
''' which a subclass constructor sets before Load runs.
''' </summary>
Public Class FrmConfigELREBEX
    ' The Config column this form loads and saves; FrmConfigCardapioWeb uses the same form for its token.
    Protected Coluna As String = "ELREBEXChave"

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim vSqlCmd As New SqlCommand
        Try
            ' Coluna is joined into the SQL text because a column name cannot be a parameter; with
            ' no WHERE clause the value is written to every Config row.
            vSqlCmd.CommandText = "Update Config Set " & Coluna & " =@Valor"
            vSqlCmd.Parameters.AddWithValue("@Valor", TxToken.Text)
            vSqlCmd.Connection = New SqlConnection(ConexaoTaltatix)
            vSqlCmd.Connection.Open()
            ' ExecuteNonQuery returns the affected row count, which converts to True when any row
            ' changed, so an empty Config table gives the nothing-saved message.
            If vSqlCmd.ExecuteNonQuery Then
                MsgBox("Configuração Gravada Com Sucesso", MsgBoxStyle.Information)
            Else
                MsgBox("Nenhuma Configuração Gravada", MsgBoxStyle.Critical, )
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            vSqlCmd.Connection.Close()
        End Try
    End Sub

    Private Sub FrmConfigELREBEX_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim vSqlCmd As New SqlCommand
        Try
            ' Only the first returned row is read; an empty table leaves the textbox unchanged.
            vSqlCmd.CommandText = "Select * From Config"
            vSqlCmd.Connection = New SqlConnection(ConexaoTaltatix)
            vSqlCmd.Connection.Open()
            Using Reader As SqlDataReader = vSqlCmd.ExecuteReader
                If Reader.HasRows = True Then
                    Reader.Read()
                    TxToken.Text = mCstr(Reader(Coluna))
                End If
                Reader.Close()
            End Using
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            vSqlCmd.Connection.Close()
        End Try
    End Sub
End Class
