' Fills DataGridView2 with deliveries dated from the DataNeemo date onward whose Aplicacao isn't
' 'I' and whose Baixa isn't 'C'. Each record becomes a grid row labelled by its Aplicacao code (W,
' T or P) and by a status taken from Baixa and Expedido, and the row is coloured by that status.
' Any failure is shown in a message box, and the connection is closed in Finally.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.IO.Ports
Imports System.Management
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has no return type and returns no value, so callers use it only for its effect on
    ''' DataGridView2.
    ''' </summary>
    Function ProcuraEntregasNaoGeradasPelaIntegracao()

        ' Declared outside the Try so the Finally block can still reach its connection.
        Dim comand As New SqlCommand

        Try

            ' Clearing first means each call replaces the grid rather than appending to it, even
            ' when the query then fails.
            DataGridView2.Rows.Clear()
            ' IsNull turns NULL into '', so records with a NULL Aplicacao or Baixa pass both
            ' filters; a NULL Aplicacao then matches none of W, T or P below and adds no row.
            comand.CommandText = "Select * From Entrega Where DataC >= @DataC And IsNull(Aplicacao,'')<>'I' And IsNull(Baixa,'')<>'C'"
            comand.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            comand.Parameters.Clear()
            ' Appending " 00:00" makes the bound start at midnight of the chosen day. Text that
            ' doesn't convert to a date fails when the command runs and is reported by the Catch.
            comand.Parameters.Add("@DataC", SqlDbType.DateTime).Value = DataNeemo.Text & " 00:00"
            comand.Connection.Open()
            Using reader As SqlDataReader = comand.ExecuteReader

                ' With no matching records the grid stays empty and Refresh isn't called.
                If reader.HasRows = True Then

                    While reader.Read

                        ' Branch order sets the status. Baixa 'N' with Expedido 'N' is Integrada
                        ' (white). Otherwise Baixa 'P' is Finalizada (yellow), even when Expedido
                        ' is 'S'. Otherwise Expedido 'S' is Expedida (lime). For example, Baixa
                        ' 'N' with Expedido 'S' shows Expedida, while Baixa 'X' with Expedido 'N'
                        ' adds no row.
                        If mCstr(reader.Item("Aplicacao")) = "W" Then
                            If mCstr(reader.Item("Baixa")) = "N" And mCstr(reader.Item("Expedido")) = "N" Then
                                ' Cells in order: unchecked box, source label, status, IdEntrega,
                                ' fixed markers, Numero, the current time (not a database value),
                                ' RETIRARBALCAO 'S' as True, and a trailing "E".
                                DataGridView2.Rows.Add(False, "Taltatix", "Integrada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                ' The colour goes on the row just added, which is the last index.
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.White
                            ElseIf mCstr(reader.Item("Baixa")) = "P" Then
                                DataGridView2.Rows.Add(False, "Taltatix", "Finalizada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Yellow
                            ElseIf mCstr(reader.Item("Expedido")) = "S" Then
                                DataGridView2.Rows.Add(False, "Taltatix", "Expedida", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Lime
                            End If

                        ElseIf mCstr(reader.Item("Aplicacao")) = "T" Then

                            ' Same status rules as the W branch, with a different source label.
                            If mCstr(reader.Item("Baixa")) = "N" And mCstr(reader.Item("Expedido")) = "N" Then
                                DataGridView2.Rows.Add(False, "TaltatixTouch", "Integrada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.White

                            ElseIf mCstr(reader.Item("Baixa")) = "P" Then
                                DataGridView2.Rows.Add(False, "TaltatixTouch", "Finalizada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Yellow

                            ElseIf mCstr(reader.Item("Expedido")) = "S" Then
                                DataGridView2.Rows.Add(False, "TaltatixTouch", "Expedida", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Lime
                            End If
                        ElseIf mCstr(reader.Item("Aplicacao")) = "P" Then

                            ' Same status rules again, for Aplicacao 'P'.
                            If mCstr(reader.Item("Baixa")) = "N" And mCstr(reader.Item("Expedido")) = "N" Then
                                DataGridView2.Rows.Add(False, "TaltatixPOS", "Integrada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.White

                            ElseIf mCstr(reader.Item("Baixa")) = "P" Then
                                DataGridView2.Rows.Add(False, "TaltatixPOS", "Finalizada", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Yellow

                            ElseIf mCstr(reader.Item("Expedido")) = "S" Then
                                DataGridView2.Rows.Add(False, "TaltatixPOS", "Expedida", mCstr(reader.Item("IdEntrega")), "OK", " ", " ", "OK", mCstr(reader.Item("Numero")), Now.ToShortDateString & " " & Now.ToShortTimeString, " ", " ", " ", IIf(mCstr(reader.Item("RETIRARBALCAO")) = "S", True, False), "E")
                                DataGridView2.Rows(DataGridView2.RowCount - 1).DefaultCellStyle.BackColor = Color.Lime
                            End If
                        End If


                    End While

                    ' Rows that match none of the branches above add nothing, so the grid may be empty.
                    If DataGridView2.Rows.Count > 0 Then DataGridView2.CurrentCell = DataGridView2.Rows(DataGridView2.Rows.Count - 1).Cells(0)
                    ' Repaints the form so the new rows and selection show at once.
                    Refresh()
                End If
            End Using


        Catch ex As Exception
            ' Shows the exception text, so the user sees the cause of the failure.
            MsgBox("Erro ao Carregar Entregas Lançadas - " & ex.Message, MsgBoxStyle.Critical)
        Finally
            ' Runs on both success and failure, so the connection is released either way.
            comand.Connection.Close()
        End Try


    End Function

End Class
