''' <summary>
''' Shows an order dispute received from the delivery platform and lets the operator accept it,
''' reject it or send a counterproposal. The caller must fill ObjNegociacao before the form loads,
''' because Load reads it to find the matching local delivery. Load also fills the payment and
''' product grids and lists the dispute's alternatives in ComboAlternatives. Picking an alternative
''' copies its id, kind and value into the proposal fields, and Button3 turns those fields into a
''' RetornoProposta. The outcome goes back through DialogResult and shared variables: OK means
''' accept, No means reject, and Yes means a counterproposal stored in XRespostaDaNegociacao, with
''' MensagemRespostaNegociacao carrying the dispute message.
''' </summary>
Public Class FrmNegociacao
    ''' <summary>
    ''' Dispute to display. It is created empty here and is normally replaced by the caller before
    ''' the form is shown; Load skips everything when its orderId is blank.
    ''' </summary>
    Public ObjNegociacao As New IFoodMerchantAPI.HandShakeDispute
    Private Sub FrmNegociacao_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Clears the shared reply message first, so a value left over from an earlier dispute
            ' is not handed back if the form closes without a decision.
            MensagemRespostaNegociacao = ""

            'Acerta Colunas/Propriedades Grid 
            DataGridPgto.Columns.Clear()
            ' The payment grid has only two columns, a description built from the payment code and
            ' the raw amount text.
            DataGridPgto.ColumnCount = 2

            DataGridPgto.Columns(0).Name = "Descrição"
            DataGridPgto.Columns(1).Name = "Valor"

            DataGridPgto.Columns(0).Width = 500
            DataGridPgto.Columns(1).Width = 200


            DataGridPgto.Columns(0).ReadOnly = True
            DataGridPgto.Columns(1).ReadOnly = True

            DataGridPgto.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            DataGridPgto.Rows.Clear()

            'Acerta Colunas/Propriedades Grid Produto
            DataGridProd.Columns.Clear()
            ' Twelve columns are created but only the first seven get names and settings; each
            ' product row fills those seven.
            DataGridProd.ColumnCount = 12
            DataGridProd.Columns(0).Name = "Codigo"
            DataGridProd.Columns(1).Name = "Descrição"
            DataGridProd.Columns(2).Name = "Qtdade"
            DataGridProd.Columns(3).Name = "Unitario"
            DataGridProd.Columns(4).Name = "Total"
            DataGridProd.Columns(5).Name = "Observação"
            DataGridProd.Columns(6).Name = "Divergencias"

            DataGridProd.Columns(0).Width = 80
            DataGridProd.Columns(1).Width = 170
            DataGridProd.Columns(2).Width = 60
            DataGridProd.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(3).Width = 60
            DataGridProd.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(4).Width = 80
            DataGridProd.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(5).Width = 100
            DataGridProd.Columns(6).Width = 350

            DataGridProd.Columns(0).ReadOnly = True
            DataGridProd.Columns(1).ReadOnly = True
            DataGridProd.Columns(2).ReadOnly = True
            DataGridProd.Columns(3).ReadOnly = True
            DataGridProd.Columns(4).ReadOnly = True
            DataGridProd.Columns(5).ReadOnly = True
            DataGridProd.Columns(6).ReadOnly = True

            DataGridProd.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            DataGridProd.Rows.Clear()

            If Not ObjNegociacao Is Nothing Then

                If mCstr(ObjNegociacao.orderId).Trim.Length > 0 Then

                    Dim Obj As New Entrega
                    Dim ListEntrega As New List(Of MovEntra)

                    Dim Mov As New MovEntra

                    ' Finds the local delivery by the dispute's order id, passed as the fourth
                    ' argument with the other filters left at zero or Nothing. A NUMERO of zero is
                    ' treated below as not found, and the form then stays empty.
                    Obj = Obj.RetornaEntrega(0, 0, Nothing, ObjNegociacao.orderId.Trim())
                    If Not Obj Is Nothing Then
                        If Obj.NUMERO > 0 Then


                            ' Loads the delivery's items by its internal IDENTREGA, not by the
                            ' display number shown to the operator.
                            ListEntrega = Mov.RetornaListaMoventra(Obj.IDENTREGA, Nothing)

                            TxNumeroEntrega.Text = Obj.NUMERO
                            TxNomeCliente.Text = Obj.NOMCLIENTE
                            TxSubTotal.Text = FormatNumber(Obj.SUBTOTAL, 2)
                            TxTarifa.Text = FormatNumber(Obj.TARIFA, 2)
                            TxTotal.Text = FormatNumber(Obj.TOTAL, 2)
                            TxDesconto.Text = FormatNumber(Obj.DESCONTO)
                            TxDelivery.Text = "IFood"
                            TxMascaraEntrega.Text = Obj.FoneIFood
                            TxDisplayId.Text = Obj.DisplayId

                            TxFoneEntrega.Text = Obj.FONE

                            TxEnderecoEntrega.Text = mCstr(Obj.Endereco) & "  -  " & mCstr(Obj.Reference)
                            TxBairro.Text = mCstr(Obj.BAIRRO)
                            TxCidade.Text = mCstr(Obj.Cidade) & " - " & mCstr(Obj.UF)
                            TxObs.Text = Obj.OBS
                            TxIdPedido.Text = Obj.NumeroPedidoDelivery

                            ' RETIRARBALCAO set to "S" marks counter pickup; any other value,
                            ' blank included, is shown as a delivery to the address.
                            If Obj.RETIRARBALCAO = "S" Then
                                TxObs1.Text = "A Retirar No Balcao - Data/Hora Retirada: " & Obj.DATAENTREGA
                            Else
                                TxObs1.Text = "A Entregar - Data/Hora a Entregar: " & Obj.DATAENTREGA
                            End If

                            'Carrega Produtos
                            If Not ListEntrega Is Nothing Then
                                If ListEntrega.Count > 0 Then
                                    For Each J As MovEntra In ListEntrega

                                        ' Row total is computed here as quantity times unit price
                                        ' rather than read from the item, e.g. 3 × 4,50 gives
                                        ' 13,50. The divergences column gets a single space.
                                        DataGridProd.Rows.Add(J.PRODUTO, J.NOMEPROD,
                                                      FormatNumber(J.QUANT, 2), FormatNumber(J.VALOR, 2),
                                                      FormatNumber(J.QUANT * J.VALOR, 2), J.OBS, " ")
                                    Next
                                End If
                            End If

                            'Carrega Pagamentos
                            Dim sPGTO As String = ""

                            ' The first two characters of FORMA hold the payment kind code. An
                            ' unlisted code leaves the description blank, but the row is still
                            ' added.
                            Select Case Mid(Obj.FORMA, 1, 2)
                                Case "01"
                                    sPGTO = "Dinheiro"
                                Case "02"
                                    sPGTO = "Cheque"
                                Case "03"
                                    sPGTO = "Ticket"
                                Case "04"
                                    sPGTO = "Vale"
                                Case "05"
                                    sPGTO = "Cartao"
                            End Select

                            ' Characters 3 to 10 of FORMA are shown as they stand as the payment
                            ' value, with no number formatting.
                            DataGridPgto.Rows.Add(sPGTO, Mid(Obj.FORMA, 3, 8))

                            TxIdDispute.Text = mCstr(ObjNegociacao.id)
                            If Not ObjNegociacao.metadata Is Nothing Then

                                TxAction.Text = mCstr(ObjNegociacao.metadata.action)
                                TxType.Text = mCstr(ObjNegociacao.metadata.handshakeType)
                                TxGroup.Text = mCstr(ObjNegociacao.metadata.handshakeGroup)
                                TxMessage.Text = mCstr(ObjNegociacao.metadata.message)
                                If Not ObjNegociacao.metadata.alternatives Is Nothing Then

                                    If ObjNegociacao.metadata.alternatives.Count > 0 Then

                                        ' Each alternative becomes one or more combo entries of
                                        ' the form id»KIND»value.
                                        ' ComboAlternatives_SelectedValueChanged splits them on »
                                        ' and relies on this exact layout.
                                        For Each K As IFoodMerchantAPI.alternativesDispute In ObjNegociacao.metadata.alternatives

                                            If mCstr(K.type).Trim = "REFUND" Then
                                                If Not K.metadata Is Nothing Then
                                                    If Not K.metadata.maxAmount Is Nothing Then
                                                        ' maxAmount.value arrives as a whole number of cents
                                                        ' and is rebuilt as text with a comma before the
                                                        ' last two digits. For example, id "a1" with value
                                                        ' "1550" gives "a1»REEMBOLSO»15,50»".
                                                        ComboAlternatives.Items.Add(K.id.Trim & "»REEMBOLSO»" & Mid(mCstr(K.metadata.maxAmount.value), 1, Len(mCstr(K.metadata.maxAmount.value)) - 2) & "," & Microsoft.VisualBasic.Right(mCstr(K.metadata.maxAmount.value), 2) & "»")
                                                    End If
                                                End If
                                            End If

                                            If mCstr(K.type).Trim = "BENEFIT" Then
                                                If Not K.metadata Is Nothing Then
                                                    If Not K.metadata.maxAmount Is Nothing Then
                                                        ' Same cents-to-comma conversion as the refund case,
                                                        ' labelled BENEFICIO so the selection handler can
                                                        ' tell the two kinds apart.
                                                        ComboAlternatives.Items.Add(K.id.Trim & "»BENEFICIO»" & Mid(mCstr(K.metadata.maxAmount.value), 1, Len(mCstr(K.metadata.maxAmount.value)) - 2) & "," & Microsoft.VisualBasic.Right(mCstr(K.metadata.maxAmount.value), 2) & "»")
                                                    End If

                                                End If
                                            End If

                                            If mCstr(K.type).Trim = "ADDITIONAL_TIME" Then
                                                If Not K.metadata Is Nothing Then
                                                    If Not K.metadata.allowedsAdditionalTimeInMinutes Is Nothing Then
                                                        If K.metadata.allowedsAdditionalTimeInMinutes.Count > 0 Then
                                                            ' Each allowed minutes value becomes its own entry,
                                                            ' e.g. "a2»TEMPO ADICIONAL(minutos)»10". Blank
                                                            ' values are skipped, so the operator can only pick
                                                            ' from the offered times.
                                                            For Each P As String In K.metadata.allowedsAdditionalTimeInMinutes
                                                                If mCstr(P).Trim.Length > 0 Then
                                                                    ComboAlternatives.Items.Add(K.id.Trim & "»TEMPO ADICIONAL(minutos)»" & P.Trim)
                                                                End If

                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If

                                TxTimeOutAction.Text = mCstr(ObjNegociacao.metadata.timeoutAction)

                                If Not ObjNegociacao.metadata.bv Is Nothing Then

                                    If Not ObjNegociacao.metadata.bv.item Is Nothing Then
                                        If ObjNegociacao.metadata.bv.item.Count > 0 Then

                                            For Each H As IFoodMerchantAPI.itemsCancel In ObjNegociacao.metadata.bv.item
                                                Dim DescricaoProduto As String = ""

                                                Dim WProd As New ProdutoTaltatix
                                                ' Looks up the product name only when the external
                                                ' code contains digits; otherwise the line is listed
                                                ' with an empty description.
                                                If RetornaSomenteNumero(mCstr(H.externalCode).Trim).Length > 0 Then
                                                    WProd = WProd.RetornaProduto(H.externalCode, 1, "", 0, "", Nothing, False, False)
                                                    If Not WProd Is Nothing Then
                                                        DescricaoProduto = mCstr(WProd.NOME)
                                                    End If
                                                End If

                                                ' Appends rather than replaces, so every cancelled
                                                ' item ends up on its own line in the same text box.
                                                TxItensCancelar.Text = mCstr(TxItensCancelar.Text) & mCstr(H.externalCode) & " - " & DescricaoProduto &
                                                " - Qtde: " & mCdec(H.quantity) & " - Motivo: " & mCstr(H.reason) & ControlChars.NewLine
                                            Next
                                        End If
                                    End If


                                    If Not ObjNegociacao.metadata.bv.garnishItems Is Nothing Then
                                        If ObjNegociacao.metadata.bv.garnishItems.Count > 0 Then
                                            For Each Y As IFoodMerchantAPI.garnishItems In ObjNegociacao.metadata.bv.garnishItems
                                                Dim DescricaoProduto As String = ""
                                                Dim WProd As New ProdutoTaltatix
                                                If RetornaSomenteNumero(mCstr(Y.externalCode).Trim).Length > 0 Then
                                                    WProd = WProd.RetornaProduto(Y.externalCode, 1, "", 0, "", Nothing, False, False)
                                                    If Not WProd Is Nothing Then
                                                        DescricaoProduto = mCstr(WProd.NOME)
                                                    End If
                                                End If
                                                ' Sub-items (garnish items) are listed the same way
                                                ' as the main items, one line each, in a separate
                                                ' box.
                                                TxSubItensCancelar.Text = mCstr(TxSubItensCancelar.Text) & mCstr(Y.externalCode) & " - " & DescricaoProduto &
                                                " - Qtde: " & mCdec(Y.quantity) & " - Motivo: " & mCstr(Y.reason) & ControlChars.NewLine
                                            Next
                                        End If
                                    End If

                                    If Not ObjNegociacao.metadata.bv.evidences Is Nothing Then
                                        If ObjNegociacao.metadata.bv.evidences.Count > 0 Then
                                            For Each N As IFoodMerchantAPI.Media In ObjNegociacao.metadata.bv.evidences
                                                ' Each evidence is listed as content type and URL
                                                ' joined by », one per line.
                                                TxEvidences.Text = mCstr(TxEvidences.Text) & mCstr(N.contentType) & "»" & mCstr(N.url) & ControlChars.NewLine
                                            Next
                                        End If
                                    End If


                                End If

                                TxDataCriacao.Text = mCstr(ObjNegociacao.metadata.createdAt)
                                TxDataExpiracao.Text = mCstr(ObjNegociacao.metadata.expiresAt)

                                ' These checks run after all fields are filled, so TxMessage
                                ' already holds the dispute message that the reply copies.
                                ' Automatic rejection is checked first and wins when both settings
                                ' are on. Either call sets DialogResult during Load, which ends
                                ' the modal dialog as soon as it is shown.
                                If CBool(RejeicaoAutomaticaDaPlataformaNegociacao) Then
                                    RejeitarProposta()
                                ElseIf CBool(AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao) Then
                                    AceitarPropostaAutomatica()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reject button. When an operator password is required, the reject result is set only if the
    ''' password check passes. Without that setting the form closes with No directly, but the
    ''' message is not copied.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine Then
                ' Cleared before the password dialog so that a value left from an earlier prompt
                ' cannot pass the check if FrmSenha closes without setting it.
                XFrmSenha = ""

                Dim frm As New FrmSenha
                frm.Text = "Senha Operador"
                frm.ShowDialog()

                ' XFrmSenha is read after FrmSenha closes. A failed check keeps this form open so
                ' the operator can try again or choose another action.
                If VerificaSenhaFuncionarioParaCancelarPedidoDeliveryOnLine(XFrmSenha) Then
                    RejeitarProposta()
                Else
                    MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                End If
            Else
                Me.DialogResult = Windows.Forms.DialogResult.No
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Accepts without asking for a password; used by Load when automatic approval is enabled. It
    ''' copies the dispute message to the shared reply and returns OK.
    ''' </summary>
    Public Function AceitarPropostaAutomatica()
        MensagemRespostaNegociacao = TxMessage.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Function

    ''' <summary>
    ''' Shared reject path, used by Load for automatic rejection and by Button1 after a successful
    ''' password check. It copies the message and returns No.
    ''' </summary>
    Public Function RejeitarProposta()
        MensagemRespostaNegociacao = TxMessage.Text
        Me.DialogResult = Windows.Forms.DialogResult.No
    End Function

    ''' <summary>
    ''' Accept button. It returns OK, which the caller reads as accepting the dispute as proposed.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Plain acceptance is blocked whenever the dispute offers any alternative; the
            ' operator must pick one and use the proposal button (Button3) instead.
            If ComboAlternatives.Items.Count > 0 Then
                MsgBox("Como Existem Alternativas, Deverá Ser Selecionado 1 Alterantiva e clicar em  ENVIAR PROPOSTA", vbCritical + vbOKOnly)
                Exit Sub
            End If

            If RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine Then
                XFrmSenha = ""

                Dim frm As New FrmSenha
                frm.Text = "Senha Operador"
                frm.ShowDialog()

                If VerificaSenhaFuncionarioParaCancelarPedidoDeliveryOnLine(XFrmSenha) Then
                    MensagemRespostaNegociacao = TxMessage.Text
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                End If
            Else
                ' Without the password requirement, OK is returned at once, and
                ' MensagemRespostaNegociacao keeps the empty value set in Load.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds the counterproposal from the fields that ComboAlternatives_SelectedValueChanged
    ''' filled, picking the branch from the kind text in ComboBox2. It stores the result in
    ''' XRespostaDaNegociacao and closes with Yes.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            Dim ObjReturn As New IFoodMerchantAPI.RetornoProposta


            If ComboBox2.Text = "Reembolso" Then
                ' The cap is enforced only when both values, as read by mCdec, are positive. For
                ' example, a suggested 15,50 with a proposal of 20,00 is refused, while a blank or
                ' zero proposal passes this check.
                If mCdec(TxValorProposta.Text) > 0 And mCdec(TxValorPropostaInicial.Text) > 0 Then
                    If mCdec(TxValorProposta.Text) > mCdec(TxValorPropostaInicial.Text) Then
                        MsgBox("Valor da Proposta Não Pode Ser Maior Que a Sugerida. Operação Não Permitida", vbCritical + vbOKOnly)
                        Exit Sub
                    End If
                End If
                ObjReturn.type = "REFUND"
                ObjReturn.IdDaNegociacao = TxIdAlternative.Text
                Dim z As New IFoodMerchantAPI.Valor
                z.currency = "BRL"
                ' The amount text goes through RetornaSomenteNumero before being sent, with the
                ' currency fixed to BRL. IdDaNegociacao carries the alternative id taken from the
                ' selected combo entry, not the dispute id.
                z.value = RetornaSomenteNumero(TxValorProposta.Text)
                ObjReturn.metadata = New IFoodMerchantAPI.metadataRet
                ObjReturn.metadata.amount = z
            ElseIf ComboBox2.Text = "Beneficio" Then
                If mCdec(TxValorProposta.Text) > 0 And mCdec(TxValorPropostaInicial.Text) > 0 Then
                    If mCdec(TxValorProposta.Text) > mCdec(TxValorPropostaInicial.Text) Then
                        MsgBox("Valor da Proposta Não Pode Ser Maior Que a Sugerida. Operação Não Permitida", vbCritical + vbOKOnly)
                        Exit Sub
                    End If
                End If
                ' Benefit follows the same cap check and amount building as refund; only the type
                ' string differs.
                ObjReturn.type = "BENEFIT"
                ObjReturn.IdDaNegociacao = TxIdAlternative.Text
                Dim z As New IFoodMerchantAPI.Valor
                z.currency = "BRL"
                z.value = RetornaSomenteNumero(TxValorProposta.Text)
                ObjReturn.metadata = New IFoodMerchantAPI.metadataRet
                ObjReturn.metadata.amount = z
            ElseIf ComboBox2.Text = "Tempo Adicional" Then
                ObjReturn.type = "ADDITIONAL_TIME"
                ObjReturn.IdDaNegociacao = TxIdAlternative.Text
                ObjReturn.metadata = New IFoodMerchantAPI.metadataRet
                ' The minutes are sent as the text of ComboBox1, which the selection handler set
                ' from the chosen entry.
                ObjReturn.metadata.additionalTimeInMinutes = ComboBox1.Text
                ' HIGH_STORE_DEMAND is the default when no reason is checked. Checked items are
                ' scanned in list order and each match overwrites s, so the last checked reason
                ' wins. For example, checking "Falta de entregadores" and "Outros motivos" sends
                ' OTHER_REASONS.
                Dim s As String = "HIGH_STORE_DEMAND"
                If CheckedListRazoes.Items.Count > 1 Then
                    For x As Integer = 0 To CheckedListRazoes.Items.Count - 1
                        If CheckedListRazoes.GetItemChecked(x) = True Then

                            ' Matching uses the trimmed upper-case item text, so the list entries
                            ' must match these Portuguese labels apart from case and surrounding
                            ' spaces; any other text leaves the previous value of s.
                            Select Case CheckedListRazoes.GetItemText(CheckedListRazoes.Items(x)).Trim.ToUpper
                                Case "ALTA DEMANDA NA LOJA"
                                    s = "HIGH_STORE_DEMAND"
                                Case "PROBLEMAS DE SISTEMA NA LOJA"
                                    s = "STORE_SYSTEM_ISSUES"
                                Case "FALTA DE ENTREGADORES"
                                    s = "LACK_OF_DRIVERS"
                                Case "PROBLEMAS OPERACIONAIS"
                                    s = "OPERATIONAL_ISSUES"
                                Case "PEDIDO SAIU PARA ENTREGA"
                                    s = "ORDER_OUT_FOR_DELIVERY"
                                Case "ENTREGADOR JÁ ESTÁ NO ENDEREÇO"
                                    s = "DRIVER_IS_ALREADY_AT_THE_ADDRESS"
                                Case "OUTROS MOTIVOS"
                                    s = "OTHER_REASONS"
                            End Select
                        End If
                    Next
                End If
                ObjReturn.metadata.additionalTimeReason = s
            End If

            ' The dispute message is copied so the caller has it together with the proposal; Yes
            ' tells the caller to send XRespostaDaNegociacao instead of a plain accept or reject.
            MensagemRespostaNegociacao = TxMessage.Text
            XRespostaDaNegociacao = New IFoodMerchantAPI.RetornoProposta

            XRespostaDaNegociacao = ObjReturn
            Me.DialogResult = Windows.Forms.DialogResult.Yes

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' ComboAlternatives is used as a checked list. Every item is unchecked each time the selection
    ''' changes, so at most the item just picked looks active. The picked entry is then split to
    ''' fill the proposal fields.
    ''' </summary>
    Private Sub ComboAlternatives_SelectedValueChanged(sender As Object, e As EventArgs) Handles ComboAlternatives.SelectedValueChanged
        Try
            Dim i As Integer = 0
            If ComboAlternatives.Items.Count > 0 Then
                For i = 0 To ComboAlternatives.Items.Count - 1
                    ComboAlternatives.SetItemCheckState(i, CheckState.Unchecked)
                Next
                i = ComboAlternatives.SelectedIndex
                ' Splitting on » gives id, kind label and value. For example,
                ' "a1»REEMBOLSO»15,50»" gives "a1", "REEMBOLSO", "15,50" and an empty last part.
                Dim Cx() As String = ComboAlternatives.Items(i).ToString.Split("»"c)
                If Cx.Count > 0 Then
                    TxIdAlternative.Text = Cx(0)
                    If Cx(1).ToUpper = "REEMBOLSO" Then
                        ComboBox2.Text = "Reembolso"
                        ComboBox1.Text = ""
                        ' The same value goes to both boxes: TxValorPropostaInicial keeps the
                        ' offered maximum that Button3 checks against, while TxValorProposta stays
                        ' editable.
                        TxValorProposta.Text = Cx(2)
                        TxValorPropostaInicial.Text = Cx(2)
                    End If
                    If Cx(1).ToUpper = "BENEFICIO" Then
                        ComboBox2.Text = "Beneficio"
                        ComboBox1.Text = ""
                        TxValorProposta.Text = Cx(2)
                        TxValorPropostaInicial.Text = Cx(2)
                    End If
                    ' This comparison must match the upper-cased label written in Load, "TEMPO
                    ' ADICIONAL(minutos)". The minutes go to ComboBox1, and both money fields are
                    ' cleared so no cap check applies.
                    If Cx(1).ToUpper = "TEMPO ADICIONAL(MINUTOS)" Then
                        ComboBox2.Text = "Tempo Adicional"
                        ComboBox1.Text = Cx(2)
                        TxValorProposta.Text = ""
                        TxValorPropostaInicial.Text = ""
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reformats both money fields to two decimals whenever the proposal box loses focus, e.g. 15,5
    ''' becomes 15,50 under a comma-decimal culture. Zero or unreadable values are left untouched.
    ''' </summary>
    Private Sub TxValorProposta_LostFocus(sender As Object, e As EventArgs) Handles TxValorProposta.LostFocus
        If mCdec(TxValorProposta.Text) > 0 Then
            TxValorProposta.Text = FormatNumber(mCdec(TxValorProposta.Text).ToString, 2)
        End If
        ' The suggested value is reformatted too, so that both fields show the same two-decimal
        ' form that Button3 reads back through mCdec.
        If mCdec(TxValorPropostaInicial.Text) > 0 Then
            TxValorPropostaInicial.Text = FormatNumber(mCdec(TxValorPropostaInicial.Text).ToString, 2)
        End If
    End Sub
End Class
