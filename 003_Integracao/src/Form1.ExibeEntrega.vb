' Partial Form1 code for the main window's delivery view. It clears the filters and detail fields,
' opens the provider configuration dialogs with Timer1 paused, checks the Neemo date and time
' boxes, and lets FinalizaAplicacao decide whether the window may close. ExibeEntrega fills the
' detail panel for one row of DataGridView1. For OiMenu and JimiRobo rows it loads table items
' through Termin1. For any other source it loads the Entrega record with its MovEntra items, each
' item's observation lines, payment rows decoded from the Forma and FormaCartao columns, and a
' change row. Timer2 is switched on only while each error message box is open and switched off
' after it closes.
Imports System.ComponentModel
Imports System.Data.SqlClient
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resets the screen: filter dates, payment combo, the list grid, the requisition grid and
    ''' every detail box. SelectedIndex = 0 assumes ComboPago already holds at least one item,
    ''' otherwise the assignment throws.
    ''' </summary>
    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        TxData1.Text = ""
        TxData2.Text = ""
        ComboPago.SelectedIndex = 0
        DataGridView1.Rows.Clear()
        DataGridRequisicao.Rows.Clear()

        TxNumEntrega.Text = ""
        TxNumeroEntrega.Text = ""
        TxIdDelivery.Text = ""
        TxNome.Text = ""
        TxNomeCliente.Text = ""
        TxBairro.Text = ""
        TxCode.Text = ""
        TxCPF.Text = ""
        TxDataHoraEntregar.Text = ""
        TxCodigoColeta.Text = ""
        TxEnderecoEntrega.Text = ""
        TxSubTotal.Text = ""
        TxDesconto.Text = ""
        TxTarifa.Text = ""
        TxTotal.Text = ""
        TxFoneEntrega.Text = ""
        TxReference.Text = ""
        TxObs.Text = ""
        TxDisplayId.Text = ""
        TxComplement.Text = ""
        DataGridProd.Rows.Clear()
        DataGridPgto.Rows.Clear()

    End Sub

    ''' <summary>
    ''' Each configuration menu handler follows the same pattern. Timer1 is disabled before the
    ''' modal dialog opens and re-enabled only after ShowDialog returns, so no tick runs while
    ''' settings are being edited.
    ''' </summary>
    Private Sub ZENVAFENToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ZENVAFENToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigZENVAFEN
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' FinalizaAplicacao decides the outcome. When it returns True the application exits. When it
    ''' returns False, setting e.Cancel keeps the form open.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Dim Finaliza As Boolean = False
        Finaliza = FinalizaAplicacao()
        If Finaliza Then
            Me.Finalize()
            Application.Exit()
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub NeemoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NeemoToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigNeemo
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' An empty box and the bare mask "  /  /" both count as no date and are accepted. Any other
    ''' text must pass IsDate, or a message is shown and focus goes back to the box.
    ''' </summary>
    Private Sub DataNeemo_LostFocus(sender As Object, e As EventArgs) Handles DataNeemo.LostFocus
        If DataNeemo.Text.Length > 0 Then
            If DataNeemo.Text <> "  /  /" Then
                If Not IsDate(DataNeemo.Text) Then
                    Timer2.Enabled = True
                    MsgBox("Data Incorreta")
                    DataNeemo.Focus()
                    Timer2.Enabled = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the text as HH:MM:SS from the two-character slices at positions 1, 4 and 7, each
    ''' passed through ColocaZero to width 2. Each part is then range-checked on its own: hour 0–23,
    ''' minutes and seconds 0–59. A bad value can therefore raise up to three messages in a row.
    ''' IsNumeric is tested first, and OrElse short-circuits, so CInt never runs on non-numeric
    ''' text.
    ''' </summary>
    Private Sub HoraNeemo_LostFocus(sender As Object, e As EventArgs) Handles HoraNeemo.LostFocus
        If HoraNeemo.Text.Length > 0 Then
            HoraNeemo.Text = ColocaZero(Mid(HoraNeemo.Text, 1, 2), 2) & ":" & ColocaZero(Mid(HoraNeemo.Text, 4, 2), 2) & ":" & ColocaZero(Mid(HoraNeemo.Text, 7, 2), 2)
            ' The all-underscore placeholder means no time was entered, so no range check is done.
            If HoraNeemo.Text = "__:__:__" Then

            Else
                If Not IsNumeric(Mid(HoraNeemo.Text, 1, 2)) OrElse CInt(Mid(HoraNeemo.Text, 1, 2)) < 0 OrElse CInt(Mid(HoraNeemo.Text, 1, 2)) > 23 Then
                    Timer2.Enabled = True
                    MsgBox("Horario Incorreta")
                    HoraNeemo.Focus()
                    Timer2.Enabled = False
                End If
                If Not IsNumeric(Mid(HoraNeemo.Text, 4, 2)) OrElse CInt(Mid(HoraNeemo.Text, 4, 2)) < 0 OrElse CInt(Mid(HoraNeemo.Text, 4, 2)) > 59 Then
                    Timer2.Enabled = True
                    MsgBox("Horario Incorreta")
                    HoraNeemo.Focus()
                    Timer2.Enabled = False
                End If
                If Not IsNumeric(Mid(HoraNeemo.Text, 7, 2)) OrElse CInt(Mid(HoraNeemo.Text, 7, 2)) < 0 OrElse CInt(Mid(HoraNeemo.Text, 7, 2)) > 59 Then
                    Timer2.Enabled = True
                    MsgBox("Horario Incorreta")
                    HoraNeemo.Focus()
                    Timer2.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Sub MelrelioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MelrelioToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigMelrelio
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub WabizToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WabizToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigWabiz
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub OiMenuToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OiMenuToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigOiMenu
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub DeliveryDiretoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeliveryDiretoToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigDeliveryDireto
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub
    Private Sub ValvonexToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ValvonexToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigValvonex
        Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Loads the delivery shown in row XRow of DataGridView1 into the detail panel. Column 1 holds
    ''' the source name, column 3 the delivery key, column 8 the delivery number, column 10 the key
    ''' for Termin1 items and column 12 the code shown in TxCode. Any exception is caught and
    ''' reported in a message box, so callers never see it.
    ''' </summary>
    Function ExibeEntrega(XRow As Integer)

        Try

            Dim ObjEntrega As New Entrega
            Dim ObjTermin As New Termin1
            Dim LisMoventra As New List(Of MovEntra)
            Dim LisTermin1 As New List(Of Termin1)
            Dim ObjMovEntra As New MovEntra
            ' Every box and both detail grids are cleared first. A row that fails the checks below
            ' therefore leaves a blank panel instead of the previous delivery's data.
            ComboPago.SelectedIndex = 0
            TxNumEntrega.Text = ""
            TxNomeCliente.Text = ""
            TxBairro.Text = ""
            TxEnderecoEntrega.Text = ""
            TxSubTotal.Text = ""
            TxDesconto.Text = ""
            TxTarifa.Text = ""
            TxTaxaBigEntrega.Text = ""
            TxTotal.Text = ""
            TxFoneEntrega.Text = ""
            TxReference.Text = ""
            TxComplement.Text = ""
            TxObs.Text = ""
            TxDisplayId.Text = ""
            TxCode.Text = ""
            TxCPF.Text = ""
            TxDataHoraEntregar.Text = ""
            TxCodigoColeta.Text = ""
            DataGridProd.Rows.Clear()
            DataGridPgto.Rows.Clear()


            ' mCint falls back to 0, so a missing or non-numeric number in column 8 skips loading
            ' entirely.
            If mCint(DataGridView1.Rows(XRow).Cells(8).Value, 0) > 0 Then
                ' OiMenu and JimiRobo rows read table items from Termin1 and show no customer,
                ' totals or payments. Every other source goes through Entrega.
                If DataGridView1.Rows(XRow).Cells(1).Value = "OiMenu" Or DataGridView1.Rows(XRow).Cells(1).Value = "JimiRobo" Then
                    If DataGridView1.Rows(XRow).Cells(1).Value = "OiMenu" Then
                        ' The two sources differ only in the last argument to RetornaListaTermin1:
                        ' True for OiMenu, False for JimiRobo.
                        LisTermin1 = ObjTermin.RetornaListaTermin1(DataGridView1.Rows(XRow).Cells(10).Value, "", Nothing, False, True)
                    Else
                        LisTermin1 = ObjTermin.RetornaListaTermin1(DataGridView1.Rows(XRow).Cells(10).Value, "", Nothing, False, False)
                    End If
                    If LisTermin1 IsNot Nothing Then
                        If LisTermin1.Count > 0 Then
                            ' pri makes the MESA of the first returned item the number shown.
                            ' Later items only add product rows.
                            Dim pri As Boolean = True
                            For Each termin In LisTermin1
                                If pri Then
                                    TxNumEntrega.Text = termin.MESA
                                    pri = False
                                End If
                                Dim ObjProduto As New ProdutoTaltatix()
                                Dim ProdutoID As ProdutoTaltatix = Nothing
                                ObjProduto = ObjProduto.RetornaProduto(termin.PROD.ToString(), 1, "", 0.0, "", ProdutoID, False, False)
                                ' Columns are code, name, quantity, unit value, line total and
                                ' observation. The line total is QUANT × VALOR formatted to two
                                ' decimals, so 3 × 2.5 shows as 7.50 in the current culture's
                                ' format.
                                DataGridProd.Rows.Add(termin.PROD.ToString(), termin.NOMEPROD, termin.QUANT.ToString(), termin.VALOR.ToString(), FormatNumber(termin.QUANT * termin.VALOR, 2), termin.OBS, IIf(termin.PROD = 0 Or termin.NOMEPROD.ToUpper <> ObjProduto.NOME.ToUpper, "", ""))
                            Next
                        End If
                    End If
                Else
                    ' The delivery is looked up by the key in column 3. The same key is used again
                    ' below to fetch its MovEntra items.
                    ObjEntrega = ObjEntrega.RetornaEntrega(mCint(DataGridView1.Rows(XRow).Cells(3).Value, 0), 0, Nothing, "")
                    If ObjEntrega IsNot Nothing Then
                        ' A trimmed, upper-cased "S" selects combo index 2. Any other value,
                        ' including blank, selects index 1. Index 0 remains only when no Entrega
                        ' is found.
                        If mCstr(ObjEntrega.SITUACAOPGTO).Trim.ToUpper = "S" Then
                            ComboPago.SelectedIndex = 2
                        Else
                            ComboPago.SelectedIndex = 1
                        End If
                        TxNumEntrega.Text = ObjEntrega.NUMERO
                        TxNomeCliente.Text = ObjEntrega.NOMCLIENTE
                        TxEnderecoEntrega.Text = ObjEntrega.Endereco
                        TxBairro.Text = ObjEntrega.BAIRRO

                        TxSubTotal.Text = FormatNumber(ObjEntrega.SUBTOTAL, 2)
                        TxDesconto.Text = FormatNumber(ObjEntrega.DESCONTO, 2)
                        TxTarifa.Text = FormatNumber(ObjEntrega.TARIFA, 2)
                        TxTaxaBigEntrega.Text = FormatNumber(ObjEntrega.TaxaBigEntrega, 2)
                        TxTotal.Text = FormatNumber(ObjEntrega.TOTAL, 2)
                        TxObs.Text = ObjEntrega.OBS
                        TxDisplayId.Text = ObjEntrega.DisplayId
                        TxReference.Text = ObjEntrega.Reference
                        TxComplement.Text = ObjEntrega.Complement
                        ' IFoodMerchant rows show the FoneIFood field. Every other source shows
                        ' FONE.
                        If mCstr(DataGridView1.Rows(XRow).Cells(1).Value) = "IFoodMerchant" Then
                            TxFoneEntrega.Text = ObjEntrega.FoneIFood
                        Else
                            TxFoneEntrega.Text = ObjEntrega.FONE
                        End If
                        LisMoventra = ObjMovEntra.RetornaListaMoventra(mCint(DataGridView1.Rows(XRow).Cells(3).Value, 0), Nothing)

                        ' TxCode comes from grid column 12, not from the Entrega record.
                        TxCode.Text = DataGridView1.Rows(XRow).Cells(12).Value
                        TxCPF.Text = ObjEntrega.cpf
                        TxDataHoraEntregar.Text = ObjEntrega.DATAENTREGA
                        TxCodigoColeta.Text = ObjEntrega.CodigoColeta
                        If LisMoventra IsNot Nothing Then
                            For Each moventra In LisMoventra
                                Dim ObjProduto As New ProdutoTaltatix()
                                Dim ProdutoID As ProdutoTaltatix = Nothing
                                ObjProduto = ObjProduto.RetornaProduto(moventra.PRODUTO, 1, "", 0.0, "", ProdutoID, False, False)
                                DataGridProd.Rows.Add(moventra.PRODUTO, moventra.NOMEPROD, moventra.QUANT.ToString(), moventra.VALOR.ToString(), FormatNumber(moventra.QUANT * moventra.VALOR, 2), moventra.OBS, IIf(moventra.PRODUTO = 0 Or moventra.NOMEPROD.ToUpper <> ObjProduto.NOME.ToUpper, "", ""))
                                'Exibi obs
                                Dim ObjObsLancada As New ObsLancada
                                Dim LisObs As List(Of ObsLancada)
                                ' Observation lines recorded for this item are added right below
                                ' its product row. Their code and observation cells are blank, so
                                ' they read as sub-lines of the item. The line total is again
                                ' quantity × value.
                                LisObs = ObjObsLancada.RetornaListaObsLancadaNaEntrega(CInt(moventra.IdMoventra), 0)
                                If LisObs IsNot Nothing Then
                                    If LisObs.Count > 0 Then
                                        For Each Obs In LisObs
                                            DataGridProd.Rows.Add(" ", Obs.Descricao, Obs.Quantidade.ToString, Obs.Valor.ToString, FormatNumber(Obs.Quantidade * Obs.Valor, 2), " ", " ")
                                        Next
                                    End If

                                End If
                            Next
                            ' Repaints the form once the product grid has been filled.
                            Me.Refresh()
                        End If

                        Dim Cmd As New SqlCommand
                        Dim Qry As String
                        Dim Existe As Boolean = False
                        Dim Forma As String = ""
                        Dim FormaCartao As String = ""
                        ' Forma holds up to six payment slots of 10 characters each: a 2-character
                        ' finalizer code, then an 8-character amount. FormaCartao holds one
                        ' 3-character card code per slot. Slot 3, for example, uses Forma
                        ' characters 21–22 for the code, 23–30 for the amount, and FormaCartao
                        ' characters 7–9.
                        Qry = "Select Forma,FormaCartao From Entrega A Where Numero=@Numero"
                        Cmd.CommandText = Qry
                        Cmd.Connection = New SqlConnection(ConexaoTaltatix)
                        Cmd.Connection.Open()
                        Cmd.Parameters.Clear()
                        ' The lookup is by the delivery number from column 8, the same value
                        ' checked above, sent as VarChar.
                        Cmd.Parameters.Add("@Numero", SqlDbType.VarChar).Value = DataGridView1.Rows(XRow).Cells(8).Value
                        Using Reader As SqlDataReader = Cmd.ExecuteReader
                            ' Only the first matching row is read. The reader is closed right away
                            ' because the same command and connection run the Ticket queries in
                            ' the loop, and a connection cannot open a second reader while the
                            ' first is still open unless multiple active result sets are enabled.
                            If Reader.HasRows Then
                                Reader.Read()
                                Forma = mCstr(Reader("Forma"))
                                FormaCartao = mCstr(Reader("FormaCartao"))
                                Reader.Close()
                                Existe = False
                                ' Existe is reset on each pass, so a slot queries Ticket only when
                                ' its own condition below sets it.
                                For I As Integer = 1 To 6
                                    Existe = False
                                    ' A slot is used only when both its finalizer code and its
                                    ' card code are non-blank. A card code of "000" is matched as
                                    ' a quoted string. Any other card code goes through Val and is
                                    ' appended as a number, so "012" becomes codigo=12, and
                                    ' non-numeric text becomes 0.
                                    If I = 1 And Len(Trim(Mid(Forma, 1, 2))) > 0 And Len(Trim(Mid(FormaCartao, 1, 3))) > 0 Then
                                        If Mid(FormaCartao, 1, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 1, 3)))
                                        End If
                                        Existe = True
                                    ElseIf I = 2 And Len(Trim(Mid(Forma, 11, 2))) > 0 And Len(Trim(Mid(FormaCartao, 4, 3))) > 0 Then
                                        If Mid(FormaCartao, 4, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 4, 3)))
                                        End If
                                        Existe = True
                                    ElseIf I = 3 And Len(Trim(Mid(Forma, 21, 2))) > 0 And Len(Trim(Mid(FormaCartao, 7, 3))) > 0 Then
                                        If Mid(FormaCartao, 7, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 7, 3)))
                                        End If
                                        Existe = True
                                    ElseIf I = 4 And Len(Trim(Mid(Forma, 31, 2))) > 0 And Len(Trim(Mid(FormaCartao, 10, 3))) > 0 Then
                                        If Mid(FormaCartao, 10, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 10, 3)))
                                        End If
                                        Existe = True
                                    ElseIf I = 5 And Len(Trim(Mid(Forma, 41, 2))) > 0 And Len(Trim(Mid(FormaCartao, 13, 3))) > 0 Then
                                        If Mid(FormaCartao, 13, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 13, 3)))
                                        End If
                                        Existe = True
                                    ElseIf I = 6 And Len(Trim(Mid(Forma, 51, 2))) > 0 And Len(Trim(Mid(FormaCartao, 16, 3))) > 0 Then
                                        If Mid(FormaCartao, 16, 3) = "000" Then
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo='000'"
                                        Else
                                            Cmd.CommandText = "Select Nome as NomeFinalizadora From Ticket Where Codfinalizadora=@Codfinalizadora And codigo=" & Trim(Val(Mid(FormaCartao, 16, 3)))
                                        End If
                                        Existe = True

                                    End If
                                    If Existe Then
                                        Cmd.Parameters.Clear()
                                        ' (I - 1) * 10 + 1 gives the start of slot I's finalizer
                                        ' code: 1, 11, 21, 31, 41, 51. For I = 4 it takes Forma
                                        ' characters 31–32.
                                        Cmd.Parameters.Add("@Codfinalizadora", SqlDbType.VarChar).Value = Mid(Forma, (I - 1) * 10 + 1, 2)
                                        Using ReaderCTe As SqlDataReader = Cmd.ExecuteReader
                                            ' A matching Ticket row supplies the payment name.
                                            ' Otherwise the row is labelled "Não Cadastrada". In
                                            ' both cases the amount column shows the raw
                                            ' 8-character slice, not a formatted number.
                                            If ReaderCTe.HasRows Then
                                                ReaderCTe.Read()
                                                If I = 1 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 1, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 3, 8))
                                                ElseIf I = 2 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 11, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 13, 8))
                                                ElseIf I = 3 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 21, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 23, 8))
                                                ElseIf I = 4 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 31, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 33, 8))
                                                ElseIf I = 5 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 41, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 43, 8))
                                                ElseIf I = 6 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 51, 2), mCstr(ReaderCTe("NomeFinalizadora")), Mid(Forma, 53, 8))

                                                End If
                                            Else
                                                If I = 1 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 1, 2), "Não Cadastrada", Mid(Forma, 3, 8))
                                                ElseIf I = 2 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 11, 2), "Não Cadastrada", Mid(Forma, 13, 8))
                                                ElseIf I = 3 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 21, 2), "Não Cadastrada", Mid(Forma, 23, 8))
                                                ElseIf I = 4 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 31, 2), "Não Cadastrada", Mid(Forma, 33, 8))
                                                ElseIf I = 5 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 41, 2), "Não Cadastrada", Mid(Forma, 43, 8))
                                                ElseIf I = 6 Then
                                                    DataGridPgto.Rows.Add(Mid(Forma, 51, 2), "Não Cadastrada", Mid(Forma, 53, 8))
                                                End If
                                            End If
                                        End Using
                                    End If
                                Next
                            End If
                            Reader.Close()
                        End Using
                        ' The connection and command are disposed by hand here, once both readers
                        ' are finished.
                        Cmd.Connection.Dispose()
                        Cmd.Dispose()
                        ' A positive stored ValorTroco is shown directly as the change row.
                        ' Otherwise, change is derived when the amount given exceeds the total:
                        ' TROCO 50.00 and TOTAL 42.30 add a row of 7.70. Equal or lower amounts
                        ' add no row.
                        If ObjEntrega.ValorTroco > 0 Then
                            DataGridPgto.Rows.Add("01", "Valor Troco", FormatNumber(ObjEntrega.ValorTroco, 2))
                        Else
                            If ObjEntrega.TROCO > ObjEntrega.TOTAL Then
                                DataGridPgto.Rows.Add("01", "Valor Troco", FormatNumber(ObjEntrega.TROCO - ObjEntrega.TOTAL, 2))
                            End If
                        End If
                    End If


                End If
                ' Reached for any row with a positive number, whichever branch ran.
                Exit Function
            End If

        Catch ex As Exception
            ' Any failure in loading, including a database error, ends in this critical message.
            ' Boxes already filled before the failure stay as they are.
            Timer2.Enabled = True
            MsgBox("Erro ao Exibir Entrega - " & ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
        End Try
    End Function

End Class
