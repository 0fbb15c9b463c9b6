' Lists the orders stored in the IFood table whose DATAEFETIVACAO falls within a date range typed
' into two text boxes, and fills DataGridView1 with one row per order, highest IDIFOOD first.
' Button1 runs the search and Button2 closes the form. Blank date boxes default to today. Each
' row's single-letter App and Situacao codes are turned into display text before the row is added.
Imports System.Data.SqlClient
Public Class FrmPedidosIntegrados
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid on every click. Any exception is reported in a message box, and the
    ''' connection is closed in Finally whether or not the query succeeded.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim mcmb As New SqlCommand
        Try
            ' Clearing first keeps repeated searches from appending to the previous results.
            DataGridView1.Rows.Clear()
            mcmb.Connection = New SqlConnection(ConexaoTaltatix)
            mcmb.Connection.Open()
            ' Slashes and spaces are stripped before the length test, so a box holding only
            ' separators counts as empty. If both boxes are blank, the search covers today only.
            If Len(Trim(Replace(TxDataInicial.Text, "/", ""))) = 0 Then
                TxDataInicial.Text = Now.ToShortDateString
            End If
            If Len(Trim(Replace(TxDataFinal.Text, "/", ""))) = 0 Then
                TxDataFinal.Text = Now.ToShortDateString
            End If

            ' SET DATEFORMAT DMY makes SQL Server read the date text passed in the parameters
            ' below as day, month, year, which matches the short date format written into the
            ' boxes.
            mcmb.CommandText = "SET DATEFORMAT DMY SELECT * FROM IFood WHERE DATAEFETIVACAO BETWEEN @DataInicial AND @DataFinal order by IDIFOOD DESC"
            ' The start bound is pinned to midnight and the end bound to 23:59:59, so BETWEEN
            ' includes every whole day in the range, including the final one.
            mcmb.Parameters.AddWithValue("@DataInicial", TxDataInicial.Text + " 00:00")
            mcmb.Parameters.AddWithValue("@DataFinal", TxDataFinal.Text + " 23:59:59")

            Using readerGrid As SqlDataReader = mcmb.ExecuteReader
                ' When nothing matches, the grid simply stays empty.
                If readerGrid.HasRows Then
                    Do While readerGrid.Read
                        Dim mPlataforma As String = ""
                        Dim mSituacao As String = ""

                        ' Each letter maps to one platform name. A letter not listed leaves
                        ' mPlataforma blank, but the row is still added with an empty platform
                        ' column.
                        Select Case mCstr(readerGrid("App"))
                            Case "H"
                                mPlataforma = "IFoodMerchant"
                            Case "N"
                                mPlataforma = "Neemo"
                            Case "A"
                                mPlataforma = "Melrelio"
                            Case "C"
                                mPlataforma = "ZENVAFEN"
                            Case "W"
                                mPlataforma = "Wabiz"
                            Case "O"
                                mPlataforma = "FoodCrowd"
                            Case "D"
                                mPlataforma = "Delivery Direto"
                            Case "U"
                                mPlataforma = "UberEats"
                            Case "R"
                                mPlataforma = "UaiRango"
                            Case "M"
                                mPlataforma = "Delivery Much"
                            Case "B"
                                mPlataforma = "ByFood"
                            Case "Z"
                                mPlataforma = "PediZap"
                            Case "T"
                                mPlataforma = "AnotaAi"
                            Case "X"
                                mPlataforma = "Rappi"
                            Case "Q"
                                mPlataforma = "ELREBEX"
                            Case "L"
                                mPlataforma = "PedZap"
                            Case "Y"
                                mPlataforma = "Foody Delivery"
                            Case "F"
                                mPlataforma = "AiqFome"
                            Case "G"
                                mPlataforma = "PedeAgora"
                            Case "E"
                                mPlataforma = "OiMenu"
                            Case "K"
                                mPlataforma = "GloriaFood"
                            Case "J"
                                mPlataforma = "Meu Cardapio"
                            Case "S"
                                mPlataforma = "Americanas"
                            Case "V"
                                mPlataforma = "Goomer"
                        End Select
                        ' Both T and P display as Integrada. A code matching no branch leaves the
                        ' status column blank.
                        If mCstr(readerGrid("Situacao")) = "T" Or mCstr(readerGrid("Situacao")) = "P" Then
                            mSituacao = "Integrada"
                        ElseIf mCstr(readerGrid("Situacao")) = "C" Then
                            mSituacao = "Cancelada"
                        ElseIf mCstr(readerGrid("Situacao")) = "E" Then
                            mSituacao = "Expedida"
                        ElseIf mCstr(readerGrid("Situacao")) = "F" Then
                            mSituacao = "Finalizada"
                        ElseIf mCstr(readerGrid("Situacao")) = "R" Then
                            mSituacao = "Rejeitada"
                        ElseIf mCstr(readerGrid("Situacao")) = "L" Then
                            mSituacao = "Logistica"
                        ElseIf mCstr(readerGrid("Situacao")) = "X" Then
                            mSituacao = "Canc. Logistica"
                        ElseIf mCstr(readerGrid("Situacao")) = "D" Then
                            mSituacao = "Confirmada"
                        ElseIf mCstr(readerGrid("Situacao")) = "A" Then
                            mSituacao = "Transferida"
                        End If
                        ' The values are added in the order date plus time, platform, status,
                        ' NumEntrega, IdDelivery and Motivo, so this order must match the grid's
                        ' column order. NumEntrega is passed to mCint together with 0.
                        DataGridView1.Rows.Add(CDate(readerGrid("DataEfetivacao")).ToShortDateString + " " + CDate(readerGrid("DataEfetivacao")).ToLongTimeString,
                                               mPlataforma, mSituacao, mCint(readerGrid("NumEntrega"), 0), mCstr(readerGrid("IdDelivery")), mCstr(readerGrid("Motivo")))
                    Loop
                End If
            End Using
        Catch ex As Exception
            ' Rows read before a failure stay in the grid, so the results shown may be partial.
            MsgBox(ex.Message)
        Finally
            mcmb.Connection.Close()
        End Try
    End Sub
End Class
