' Searches the operational log for rows recorded by the "Integração" form within a date range,
' optionally narrowed by entity and description text. The matching rows are shown in a grid,
' newest first. Button1 runs the search and Button2 closes the form. Button3 appends the grid's
' current rows to a text file next to the executable, so it exports whatever the last search
' loaded.
Imports System.IO
Imports System.Data.SqlClient

Public Class FrmLogOperacional
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim lcmd As New SqlClient.SqlCommand
        Try
            ' The grid is cleared before connecting, so a failed search leaves it empty rather
            ' than showing stale rows.
            DataGridView1.Rows.Clear()
            lcmd.Connection = New SqlConnection(ConexaoTaltatix)
            lcmd.Connection.Open()

            ' A blank or unparsable date is replaced with today's date, so an empty field searches
            ' only the current day.
            If Not IsDate(TxDataInicial.Text.Trim) Then
                TxDataInicial.Text = Now.ToShortDateString
            End If

            If Not IsDate(TxDataFinal.Text) Then
                TxDataFinal.Text = Now.ToShortDateString
            End If

            ' DATEFORMAT DMY makes the server read the date strings as day-month-year. The time
            ' suffixes stretch the final date to its last second, so the same date in both fields
            ' covers that whole day.
            lcmd.CommandText = "SET DATEFORMAT DMY SELECT * FROM LOGOPERACIONAL WHERE Form='Integração' And DATA BETWEEN @DataInicial AND @DataFinal"
            lcmd.Parameters.AddWithValue("@DataInicial", TxDataInicial.Text & " 00:00")
            lcmd.Parameters.AddWithValue("@DataFinal", TxDataFinal.Text & " 23:59:59")

            ' Each filter is added only when its box is not blank, and the text is wrapped in % so
            ' it matches anywhere in the column.
            If TxEntidade.Text.Trim.Length > 0 Then
                lcmd.CommandText &= " AND ENTIDADE like @Entidade"
                lcmd.Parameters.AddWithValue("@Entidade", "%" & TxEntidade.Text & "%")
            End If

            If TxProcura.Text.Trim.Length > 0 Then
                lcmd.CommandText &= " And Descricao like @Procura"
                lcmd.Parameters.AddWithValue("@Procura", "%" & TxProcura.Text.Trim & "%")
            End If

            lcmd.CommandText &= " order by IDLOG DESC"

            Using lrd As SqlDataReader = lcmd.ExecuteReader()
                If lrd.HasRows Then
                    While lrd.Read
                        ' The export reads cells 0, 2, 3 and 7 by position, so the order of these
                        ' values must match the grid's columns.
                        DataGridView1.Rows.Add(CDate(lrd("Data")).ToShortDateString & " " & CDate(lrd("Data")).ToLongTimeString, mCint(lrd("Operador"), 0), mCstr(lrd("Entidade")), mCint(lrd("Identidade"), 0),
                                               mCstr(lrd("Tipo")), mCstr(lrd("Codigo")), mCstr(lrd("Descricao")), mCstr(lrd("DescricaoTexto")))
                    End While
                End If
            End Using

        Catch ex As Exception

            MsgBox(ex.Message)

        Finally
            lcmd.Connection.Close()
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            If DataGridView1.Rows.Count > 0 Then
                ' The second argument opens the file for appending, so each export adds a new
                ' header and rows after earlier ones.
                Using lArquivo As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(Application.StartupPath & "\LogOperacional.txt", True)
                lArquivo.WriteLine("Data       Entidade             Identidade Descrição")
                lArquivo.WriteLine(" ")
                For Each vDataGrid As DataGridViewRow In DataGridView1.Rows
                    ' Mid cuts the entity to at most 20 characters and the identity to at most 10.
                    lArquivo.WriteLine(vDataGrid.Cells(0).Value.ToString & " " & Mid(vDataGrid.Cells(2).Value.ToString.Trim, 1, 20) & " " & Mid(vDataGrid.Cells(3).Value.ToString.Trim, 1, 10) & " " & vDataGrid.Cells(7).Value.ToString.Trim)
                Next
                lArquivo.WriteLine(" ")
                lArquivo.Close()
                End Using
                MsgBox("Arquivo Gerado: " & Application.StartupPath & "\LogOperacional.txt", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
