' Finalizes each delivery the user has ticked in DataGridView1 when Button8 is clicked, then
' reports the outcome in a single message box. A ticked row is handled only when column 1 holds
' one of the listed platform names and column 10 is non-empty. The column 10 value goes to
' BuscaEntrega, and only a returned record whose Situacao is "E" is passed on to FinalizarEntrega,
' together with the row index and the platform name. Success lines and failure lines build up in
' two separate strings, labelled by the column 8 value. Timer1 stays off for the whole run, and
' Timer2 runs only while a message box is open.
Imports System.Data.Odbc
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every platform branch below repeats the same steps: lookup, state check, finalize call and
    ''' message. Only the name string changes, and that string is used both in the column 1 test and
    ''' in the call to FinalizarEntrega. A new platform therefore needs a new ElseIf with the same
    ''' text in both places.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click

        ' Timer1 is stopped before any row is read, so its handler cannot fire while rows are
        ' being finalized and unticked. Finally turns it back on on every path.
        Timer1.Enabled = False

        Try

            ' An empty grid goes straight to the "no deliveries" message. A grid that has rows but
            ' none ticked passes this test, runs the loop without doing anything, and then shows
            ' an information box with an empty Texto2, because Sucesso stays True.
            If DataGridView1.Rows.Count > 0 Then

                Dim Linha As Integer
                ' Sucesso starts True and can only change to False, so one failing row decides
                ' which string is shown at the end.
                Dim Sucesso As Boolean = True
                ' Texto holds failure lines and Texto2 holds success lines. Each line ends with
                ' vbCrLf, so every row shows on its own line in the message box.
                Dim Texto As String = ""
                Dim Texto2 As String = ""

                ' Rows are visited by index, and that index is what FinalizarEntrega receives.
                ' Rows must not be added, removed or re-sorted while this loop runs.
                For Linha = 0 To DataGridView1.Rows.Count - 1

                    ' Column 0 is the tick box. CBool turns its value into a flag, so unticked
                    ' rows are passed over and keep their state.
                    If CBool(DataGridView1.Rows(Linha).Cells(0).Value) = True Then

                        ' The ElseIf chain stops at the first platform whose text equals column 1
                        ' and whose column 10 is non-empty. A ticked row that matches no branch,
                        ' or has an empty column 10, adds no message but is still unticked further
                        ' down.
                        If DataGridView1.Rows(Linha).Cells(1).Value = "Neemo" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' BuscaEntrega looks up the delivery by the column 10 value. Only the
                            ' Situacao of the returned record is used here.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            ' If the lookup returns Nothing, the row adds no line to either string
                            ' and leaves Sucesso unchanged, so it leaves no trace in the final
                            ' message.
                            If RegistroIFood IsNot Nothing Then

                                ' Only Situacao "E" leads to a FinalizarEntrega call. Any other
                                ' value skips the call, adds the "must be valid, dispatched and
                                ' not finalized" line to Texto and marks the run as failed.
                                If RegistroIFood.Situacao = "E" Then

                                    ' FinalizarEntrega gets the grid row index and the platform
                                    ' name, not RegistroIFood, so the row must still hold that
                                    ' order when the call is made.
                                    If FinalizarEntrega(Linha, "Neemo") Then
                                        ' For example, two rows finalized with column 8 values 101
                                        ' and 102 add two success lines to Texto2, one per row, in
                                        ' grid order.
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - Neemo " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        ' A False result from FinalizarEntrega counts as a failure
                                        ' for the whole run, even if other rows succeed.
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - Neemo - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - Neemo - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "ZENVAFEN" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' This branch follows the same steps as the first one. The literal
                            ' passed to FinalizarEntrega below is the same one tested in column 1.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "ZENVAFEN") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - ZENVAFEN " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - ZENVAFEN - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - ZENVAFEN - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If


                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "Wabiz" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "Wabiz") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - Wabiz " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - Wabiz - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - Wabiz - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "Delivery Direto" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' A platform name that contains a space is compared in the same way,
                            ' as the full text including the space.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "Delivery Direto") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - Delivery Direto " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - Delivery Direto - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - Delivery Direto - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "PediZap" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' "PediZap" here and "PedZap" further down are different strings with
                            ' separate branches. A given row can reach only one of them.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "PediZap") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - PediZap " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - PediZap - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - PediZap - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "AnotaAi" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "AnotaAi") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - AnotaAi " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - AnotaAi - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - AnotaAi - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "PedZap" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' This branch is reached only when column 1 holds "PedZap"; rows
                            ' holding "PediZap" were already taken by the earlier branch.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "PedZap") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - PedZap " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - PedZap - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - PedZap - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "ELREBEX" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' Within each branch, a failure can come from the Situacao check or
                            ' from FinalizarEntrega, and each adds a differently worded line to
                            ' Texto.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "ELREBEX") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - ELREBEX " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - ELREBEX - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - ELREBEX - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "Meu Cardapio" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "Meu Cardapio") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - Meu Cardapio " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - Meu Cardapio - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - Meu Cardapio - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "Goomer" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' As in the other branches, Cells(10).Value.ToString in the condition
                            ' throws when the cell is Nothing. That exception ends the loop and
                            ' goes to Catch.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "Goomer") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - Goomer " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - Goomer - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - Goomer - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        ElseIf DataGridView1.Rows(Linha).Cells(1).Value = "CardapioWeb" And DataGridView1.Rows(Linha).Cells(10).Value.ToString.Length > 0 Then

                            ' CardapioWeb is the last test in the chain. A ticked row that fails
                            ' every test falls through to the untick step.
                            Dim RegistroIFood As IFood = BuscaEntrega(DataGridView1.Rows(Linha).Cells(10).Value)

                            If RegistroIFood IsNot Nothing Then

                                If RegistroIFood.Situacao = "E" Then

                                    If FinalizarEntrega(Linha, "CardapioWeb") Then
                                        Texto2 = Texto2 & "Operação Efetuada Com Sucesso Na Entrega - CardapioWeb " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    Else
                                        Sucesso = False
                                        Texto = Texto & "Operação Não Efetuada Na Entrega - CardapioWeb - " & DataGridView1.Rows(Linha).Cells(8).Value & vbCrLf
                                    End If

                                Else
                                    Sucesso = False
                                    Texto = Texto & "Entrega - CardapioWeb - " & DataGridView1.Rows(Linha).Cells(8).Value & " Deve Estar Valida e Expedida e Nao Finalizada" & vbCrLf
                                End If

                            End If

                        End If

                        ' Every ticked row that is processed is unticked, whatever its result,
                        ' including failed rows and rows whose lookup returned Nothing. Retrying a
                        ' failed delivery means ticking it again.
                        DataGridView1.Rows(Linha).Cells(0).Value = False

                    End If

                Next

                ' Timer2 is switched on just before the modal MsgBox and off as soon as it
                ' returns, so it runs only while the box is open.
                Timer2.Enabled = True

                ' Example: row A is finalized and row B has Situacao "C". Sucesso ends False, so
                ' only Texto, holding row B's line, is shown, and row A's success line in Texto2
                ' is never displayed.
                If Sucesso = True Then
                    MsgBox(Texto2, MsgBoxStyle.Information)
                Else
                    MsgBox(Texto, MsgBoxStyle.Critical)
                End If

                ' This switches Timer2 off again once the user closes the box.
                Timer2.Enabled = False

            Else

                Timer2.Enabled = True
                ' The same Timer2 on and off bracket is used here as around the summary box above.
                MsgBox("Nenhuma Entrega Existente Para Esta Operação", MsgBoxStyle.Critical)
                Timer2.Enabled = False

            End If

        Catch ex As Exception

            ' An exception stops the loop at the current row. Rows already handled keep their
            ' finalize results and their unticked state, while later rows stay ticked and
            ' untouched.
            Timer2.Enabled = True
            ' Only ex.Message is shown. Any lines already collected in Texto or Texto2 are
            ' dropped.
            MsgBox(ex.Message)
            Timer2.Enabled = False

        Finally

            ' Finally re-enables Timer1 after every outcome: success summary, failure summary,
            ' empty grid or exception.
            Timer1.Enabled = True

        End Try

    End Sub

End Class
