' Converts one order from the Delivery Direto platform into point-of-sale records: the Entrega
' header passed by reference, the matching customer row, and the list of MovEntra item lines. A
' second function stores a processed order id in the Config table. RetornaEntregaDeliveryDireto
' fills the header first and then finds or inserts the customer, so the customer code is known
' before item lines are built. This order matters because GeraRegistrosMoventra receives
' XEntrega.CLIENTE. Option prices and amounts in the incoming order object are rewritten in place
' during item processing, so the caller's order object does not keep its original values.
Imports Newtonsoft.Json
Namespace DeliveryDiretoNovo
Public Class Funcoes


    ''' <summary>
    ''' Results come back only through the ByRef arguments, since the function returns nothing. Any
    ''' exception is caught and discarded, so after a failure the caller sees the header and lists
    ''' only as far as they were filled before the failing step.
    ''' </summary>
    Public Function RetornaEntregaDeliveryDireto(PedX As order, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes, Email As String, Senha As String, IdLoja As String, Optional ByVal PedCompleto As String = "")
        Try


            Dim Aux As String
            Dim Aux2 As String
            Dim EhformaPagamtoOnline As Boolean
            Dim Sequencia As Integer
            Dim UltimoIndiceAgru As Integer
            Dim QtdeSabores As Integer
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Delivery Direto"
            XEntrega.TipoDelivery = mCstr(PedX.type)
            If PedX.address IsNot Nothing Then
                XEntrega.BAIRRO = mCstr(PedX.address.neighborhood)
                XEntrega.Cidade = mCstr(PedX.address.city)
                XEntrega.Endereco = mCstr(PedX.address.street) + " " + mCstr(PedX.address.number)
                XEntrega.Complement = mCstr(PedX.address.complement)
                XEntrega.Reference = mCstr(PedX.address.reference_point)
                XEntrega.UF = mCstr(PedX.address.state)
                XEntrega.CEP = mCstr(PedX.address.zipcode)
            End If
            XEntrega.BAIXA = "N"
            If PedX.customer IsNot Nothing Then
                XEntrega.CELULAR = mCstr(PedX.customer.telephone)
                XEntrega.EMAIL = mCstr(PedX.customer.email)
                XEntrega.NOMCLIENTE = mCstr(PedX.customer.firstName + " " + PedX.customer.lastName)
                XEntrega.Nome = XEntrega.NOMCLIENTE
            End If
            XEntrega.cpf = mCstr(PedX.registeredDocument).Trim
            If XEntrega.cpf.Length > 0 Then
                ' Only the digits of the document decide its type: 11 digits are checked as a CPF
                ' and 14 as a CNPJ. A document that fails the check is blanked rather than stored.
                If Not CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False), "", "", "") Then
                    XEntrega.cpf = ""
                End If
            End If

            ' The platform's created value is not read here. In both branches the creation date is
            ' today, and the delivery time is now plus VPrazoMinutosEntregaAposExpedicaoIntegracao
            ' minutes, written as a short date followed by a short time.
            If mCstr(PedX.created).Trim.Length > 0 Then
                XEntrega.DATAC = Now().ToShortDateString
                XEntrega.DATAENTREGA = Now().AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao).ToShortDateString + " " + Now().AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao).ToShortTimeString
            Else
                XEntrega.DATAC = Now().ToShortDateString
                XEntrega.DATAENTREGA = Now().AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao).ToShortDateString + " " + Now().AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao).ToShortTimeString
            End If
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' TimeOfDay.ToString begins with hh:mm:ss, so the first five characters give hour and
            ' minute; for example "14:05:33.12" becomes "14:05".
            XEntrega.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)

            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            XEntrega.OBS = mCstr(PedX.notes)
            XEntrega.PorcentTaxa = 0
            ' Orders whose type is TAKEOUT, in any letter case and ignoring surrounding spaces,
            ' are marked for counter pickup.
            XEntrega.RETIRARBALCAO = IIf(mCstr(PedX.type).Trim.ToUpper = "TAKEOUT", "S", "N")
            XEntrega.SitCancela = ""
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(PedX.total.subtotal.value, True))
            ' The service fee and the delivery fee are added together into the single tariff
            ' field.
            XEntrega.TARIFA = mCdec(RetornaValorFormatado(PedX.total.serviceFee.value, True)) + mCdec(RetornaValorFormatado(PedX.total.deliveryFee.value, True))
            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(PedX.total.discount.value, True))
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(PedX.total.aw.value, True))
            XEntrega.TROCO = mCdec(RetornaValorFormatado(PedX.total.requiredChange.value, True))

            XEntrega.NumeroPedidoDelivery = PedX.id
            Aux = ""
            Aux2 = ""
            EhformaPagamtoOnline = False
            ' FORMA is the payment code followed by an amount right-aligned in eight characters.
            ' For example, code "03" with change 50 gives "03" plus "   50,00" (or "50.00",
            ' depending on culture). When change is above zero, the change value is written
            ' instead of the total. Without a payment name, code "01" and card form "000" are
            ' used.
            If PedX.paymentMethod IsNot Nothing Then
                If mCstr(PedX.paymentMethod.name).Trim.Length > 0 Then
                    ' After this call, Aux2 is read as the card form and EhformaPagamtoOnline as
                    ' the online-payment flag.
                    Aux = PegaCodigoFinalizadora(PedX.paymentMethod.name, Aux2, "Delivery Direto", 0, 0, EhformaPagamtoOnline, "", "", "", False)
                    If XEntrega.TROCO > 0 Then
                        XEntrega.FORMA = Aux + Right(Space(6) + Trim(FormatNumber(XEntrega.TROCO, 2)), 8)
                    Else
                        XEntrega.FORMA = Aux + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2)), 8)
                    End If
                    XEntrega.FORMACARTAO = Aux2
                Else
                    XEntrega.FORMA = "01" + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2)), 8)
                    XEntrega.FORMACARTAO = "000"
                End If
            Else
                XEntrega.FORMA = "01" + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2)), 8)
                XEntrega.FORMACARTAO = "000"
            End If
            ' Payment counts as already settled when the order itself says so, or when the payment
            ' code resolved above was flagged as online.
            If mBool(PedX.isOnlinePayment) Then
                XEntrega.SITUACAOPGTO = "S"
            Else
                XEntrega.SITUACAOPGTO = IIf(EhformaPagamtoOnline, "S", "N")
            End If
            ' The customer is looked up by the platform's customer id, only when the order
            ' carries customer data.
            If PedX.customer IsNot Nothing Then
            ' A CODIGO of zero means no customer is stored under this platform id, so one is
            ' inserted from the delivery data and its new key becomes the order's customer. If the
            ' insert returns zero or less, CLIENTE stays unset. An existing customer instead
            ' supplies its code and its stored CPF, which replaces the document read from the
            ' order.
            XCliente = XCliente.RetornaCliente(, , , , , PedX.customer.id)
            If mCint(XCliente.CODIGO, 0) = 0 Then
                XCliente.IdClienteDeliveryDireto = mCstr(PedX.customer.id)
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                XCliente.CEP = XEntrega.CEP
                XCliente.CIDADE = XEntrega.Cidade
                XCliente.CPF = XEntrega.cpf
                XCliente.EMAIL = XEntrega.EMAIL
                XCliente.ENDER = XEntrega.Endereco
                XCliente.ENDERENT = XEntrega.Endereco
                XCliente.ESTADO = ""
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = mCstr(XEntrega.Reference)
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                Dim id As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "0", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", mCstr(PedX.customer.id), "")
                If id > 0 Then
                    XEntrega.CLIENTE = id
                End If
            Else
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
            End If
            End If

            ' Sequencia is raised before each item, so the first item and all its subitems are
            ' linked with 2. UltimoIndiceAgru starts at 64, so the first Chr gives "A". Each unit
            ' of an item and each P-coded option advances it by one letter.
            Sequencia = 1
            UltimoIndiceAgru = 64
            Dim LInhasPedido As New List(Of String)
            Dim ListaItensPadraoPedido As New List(Of ItemPadrao)
            If PedX.items IsNot Nothing Then
                ' This first pass checks each item before any lines are built. When an item's
                ' total is positive and covers the sum of its option prices, the options are
                ' treated as already included and their prices are set to "0". For example, a
                ' total of 40 with options priced 5 and 3 (sum 8) makes both options free, so the
                ' later subitems carry no price.
                For Each ItemPedido As item In PedX.items
                    Dim consumido As Double = 0
                    If ItemPedido.properties IsNot Nothing Then
                        For Each prop As properties In ItemPedido.properties
                            If prop.options IsNot Nothing Then
                                consumido += prop.options.Sum(Function(x) mCdec(RetornaValorFormatado(x.price.value, True)))
                            End If
                        Next
                    End If

                    If mCdec(RetornaValorFormatado(ItemPedido.total.value, False)) > 0 AndAlso
                                    consumido > 0 AndAlso mCdec(RetornaValorFormatado(ItemPedido.total.value, False)) >= consumido Then
                        ' properties cannot be null here, because consumido can only be above zero
                        ' after properties was iterated above.
                        For Each prop As properties In ItemPedido.properties
                            If prop.options Is Nothing Then Continue For
                            For Each op As options In prop.options
                                op.price.value = "0"
                            Next
                        Next
                    End If
                Next
                For Each ItemX As item In PedX.items
                    Sequencia += 1
                    ' Each unit ordered becomes a separate ItemPadrao with its own letter: an
                    ' amount of 2 produces two entries, and an amount of 0 produces none.
                    For Quant As Integer = 1 To mCdec(RetornaValorFormatado(ItemX.amount, False))
                        Dim ItemPadraoMontado As New ItemPadrao
                        Dim ListaSubitensMontado As New List(Of SubItemPadrao)
                        UltimoIndiceAgru += 1
                        ItemPadraoMontado.IndiceAgru = Chr(UltimoIndiceAgru)
                        ' Only a custom code made purely of digits becomes the point-of-sale
                        ' product code; any other code leaves it blank.
                        If TemNumeroESomenteNumero(mCstr(ItemX.customCode)) AndAlso RetornaSomenteNumero(mCstr(ItemX.customCode)).Length > 0 Then
                            ItemPadraoMontado.CodigoPDV = RetornaSomenteNumero(mCstr(ItemX.customCode))
                        Else
                            ItemPadraoMontado.CodigoPDV = ""
                        End If
                        ' A name starting with a fraction marks a partial item: "1/2 Calabresa"
                        ' gets quantity 0.5 and a "1/3" name gets 0.333.
                        If Mid(mCstr(ItemX.name).Trim, 1, 3) = "1/2" Then
                            ItemPadraoMontado.Quantidade = 0.5
                        ElseIf Mid(mCstr(ItemX.name).Trim, 1, 3) = "1/3" Then
                            ItemPadraoMontado.Quantidade = 0.333
                        ElseIf Mid(mCstr(ItemX.name).Trim, 1, 3) = "1/4" Then
                            ItemPadraoMontado.Quantidade = 0.25
                        ElseIf Mid(mCstr(ItemX.name).Trim, 1, 3) = "1/5" Then
                            ItemPadraoMontado.Quantidade = 0.2
                        Else
                            ItemPadraoMontado.Quantidade = 1
                        End If

                        ItemPadraoMontado.PrecoUnitario = 0

                        ' When the item price is positive, the unit price is that price plus the
                        ' properties price. Otherwise it falls back to total divided by amount, so
                        ' price 0, total 60 and amount 2 give 30.
                        If mCdec(RetornaValorFormatado(ItemX.price.value, True)) > 0 Then
                            ItemPadraoMontado.PrecoUnitario = mCdec(RetornaValorFormatado(ItemX.price.value, True))
                            If mCdec(RetornaValorFormatado(ItemX.propertiesPrice.value, True)) > 0 Then
                                ItemPadraoMontado.PrecoUnitario += mCdec(RetornaValorFormatado(ItemX.propertiesPrice.value, True))
                            End If
                        End If

                        If mCdec(RetornaValorFormatado(ItemX.total.value, True)) > 0 And mCdec(ItemX.amount) > 0 And ItemPadraoMontado.PrecoUnitario = 0 Then
                            ItemPadraoMontado.PrecoUnitario = mCdec(RetornaValorFormatado(ItemX.total.value, True)) / mCdec(ItemX.amount)
                        End If

                        ItemPadraoMontado.IdVinculo = Sequencia
                        ItemPadraoMontado.Nome = mCstr(ItemX.name)
                        ItemPadraoMontado.Descricao = mCstr(ItemX.name)
                        ItemPadraoMontado.Obs = mCstr(ItemX.comments)
                        ' Because quantity comes from the name prefix, a "1/2" item priced 40 gets
                        ' a line value of 20.
                        ItemPadraoMontado.ValorTotal = ItemPadraoMontado.PrecoUnitario * ItemPadraoMontado.Quantidade
                        If ItemX.properties IsNot Nothing Then
                            For Each Adicional1X As properties In ItemX.properties
                                If Adicional1X.options Is Nothing Then Continue For
                                For Each AdicionalSubitemX As options In Adicional1X.options
                                    ' Option amounts are overwritten in place using the same
                                    ' name-prefix rule as items; options without a fraction prefix
                                    ' keep their parsed amount.
                                    If Mid(mCstr(AdicionalSubitemX.name).Trim, 1, 3) = "1/2" Then
                                        AdicionalSubitemX.amount = 0.5
                                    ElseIf Mid(mCstr(AdicionalSubitemX.name).Trim, 1, 3) = "1/3" Then
                                        AdicionalSubitemX.amount = 0.333
                                    ElseIf Mid(mCstr(AdicionalSubitemX.name).Trim, 1, 3) = "1/4" Then
                                        AdicionalSubitemX.amount = 0.25
                                    ElseIf Mid(mCstr(AdicionalSubitemX.name).Trim, 1, 3) = "1/5" Then
                                        AdicionalSubitemX.amount = 0.2
                                    Else
                                        AdicionalSubitemX.amount = mCdec(RetornaValorFormatado(AdicionalSubitemX.amount, False))

                                    End If
                                Next
                            Next
                            For Each Adicional1X As properties In ItemX.properties
                                If Adicional1X.options Is Nothing Then Continue For
                                Dim Produto As New ProdutoTaltatix
                                QtdeSabores = 0
                                ' Counts the options in this property whose numeric code resolves
                                ' to a product with Vinculo "PIZZAS". The lambda reads Vinculo
                                ' from the Produto object it passed into RetornaProduto, relying
                                ' on that call to load it. A count above one marks the subitems as
                                ' pizza flavors.
                                QtdeSabores = Adicional1X.options.Where(Function(e As options) RetornaSomenteNumero(mCstr(e.customCode)).Length > 0 AndAlso Produto.RetornaProduto(RetornaSomenteNumero(e.customCode), 1, "", 0, "", Produto, False, False).CODIGO > 0 AndAlso Produto.Vinculo.Trim.ToUpper() = "PIZZAS").Count()
                                For Each AdicionalSubitemX As options In Adicional1X.options
                                    ' Fractional amounts round up, so 0.5 yields one subitem and 2
                                    ' yields two, each with quantity 1.
                                    For Quantsub As Integer = 1 To Math.Ceiling(mCdec(AdicionalSubitemX.amount))
                                        Dim SubItemux As New SubItemPadrao
                                        ' The digits of the custom code become the product code
                                        ' when any of the three shape checks accepts it.
                                        If (TemNumeroESomenteNumero(mCstr(AdicionalSubitemX.customCode)) AndAlso RetornaSomenteNumero(AdicionalSubitemX.customCode).Length > 0) Or (TemNumeroESomenteLetraO(mCstr(AdicionalSubitemX.customCode)) AndAlso RetornaSomenteNumero(AdicionalSubitemX.customCode).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(AdicionalSubitemX.customCode)) AndAlso RetornaSomenteNumero(AdicionalSubitemX.customCode).Length > 0) Then
                                            SubItemux.CodigoPDV = RetornaSomenteNumero(mCstr(AdicionalSubitemX.customCode))
                                        Else
                                            SubItemux.CodigoPDV = ""
                                        End If
                                        ' An option coded with a leading P gets a new grouping
                                        ' letter, while other options share their parent unit's
                                        ' letter. For example, parent "A" with option "P12" gives
                                        ' the option "B", and the next unit continues at "C".
                                        If Mid(mCstr(AdicionalSubitemX.customCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(AdicionalSubitemX.customCode)) And RetornaSomenteNumero(mCstr(AdicionalSubitemX.customCode)).Length > 0 Then
                                            UltimoIndiceAgru += 1
                                        End If

                                        SubItemux.IndiceAgru = Chr(UltimoIndiceAgru)
                                        SubItemux.Quantidade = 1
                                        ' With a zero or missing price, including options zeroed
                                        ' in the first pass, PrecoUnitario keeps its default.
                                        If mCdec(RetornaValorFormatado(AdicionalSubitemX.price.value, True)) > 0 Then
                                            SubItemux.PrecoUnitario = mCdec(RetornaValorFormatado(AdicionalSubitemX.price.value, True))
                                        End If
                                        SubItemux.IdVinculo = Sequencia
                                        SubItemux.Nome = mCstr(AdicionalSubitemX.name)
                                        SubItemux.Descricao = mCstr(AdicionalSubitemX.description)
                                        If QtdeSabores > 1 Then
                                            SubItemux.QtdeSabores = QtdeSabores
                                            SubItemux.EhPizza = True
                                        End If
                                        ListaSubitensMontado.Add(SubItemux)
                                    Next
                                Next
                            Next
                            ItemPadraoMontado.ListaSubItens = ListaSubitensMontado
                        End If
                        ListaItensPadraoPedido.Add(ItemPadraoMontado)
                    Next
                Next
                ' The assembled items are aligned first and then turned into MovEntra rows bound
                ' to the customer resolved above. When the order has no items, TMoventra is left
                ' as the caller passed it.
                Dim ItemPadraoTemp As New ItemPadrao
                ItemPadraoTemp.AlinhaRegistrosItensPadrao(ListaItensPadraoPedido, "", False)
                TMoventra = ItemPadraoTemp.GeraRegistrosMoventra(ListaItensPadraoPedido, XEntrega.CLIENTE, True)
            End If
        Catch Err As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes the id to IdPedidoDeliveryDireto on every row of Config and returns True only when at
    ''' least one row changed. Zero affected rows or any exception give False, and the Finally block
    ''' closes the connection in either case.
    ''' </summary>
    Public Function GravaIdOffSet(Id As Integer) As Boolean
        Dim cm2 As New SqlClient.SqlCommand
        Try

            cm2.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)
            cm2.Connection.Open()
            cm2.CommandText = "Update Config Set IdPedidoDeliveryDireto=@IdPedidoDeliveryDireto"

            cm2.Parameters.Clear()
            cm2.Parameters.Add("@IdPedidoDeliveryDireto", SqlDbType.Int).Value = Id
            If cm2.ExecuteNonQuery > 0 Then 'Comando Executado com Sucesso ?
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        Finally
            cm2.Connection.Close()
        End Try
    End Function

End Class
End Namespace
