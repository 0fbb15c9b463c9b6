' Converts one Rappi order into the local delivery header and its item-movement rows.
' RetornaEntregaRappi fills XEntrega with fixed flags, customer identity, dates, totals and
' payment codes. It then finds or inserts the customer to get a client code. Next it walks the
' order items twice: once to count pizza flavours and prefix fraction labels onto subitem names,
' and once to build MovEntra rows that are appended to TMoventra. Fraction prefixes such as "1/2"
' or "1/3" become fractional quantities, and a running quantity total decides when the grouping
' letter INDICEAGRU moves on. Any exception is rethrown carrying only its message.
Namespace Rappi
Public Class Funcoes

    ''' <summary>
    ''' Results reach the caller through the objects passed in, because XEntrega and TMoventra are
    ''' filled in place. No value is returned. Customer lookup and insertion happen before the items
    ''' are processed, since every movement row copies XEntrega.CLIENTE.
    ''' </summary>
    Function RetornaEntregaRappi(ByVal XOrder As Pedido, ByVal XEntrega As Entrega, ByVal TMoventra As List(Of MovEntra), ByVal XCliente As Clientes)

        Try

            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Rappi"
            XEntrega.TipoDelivery = "X"
            ' The platform's order id becomes the delivery order number as a string.
            XEntrega.NumeroPedidoDelivery = mCstr(XOrder.order_detail.order_id)
            XEntrega.BAIRRO = ""
            XEntrega.BAIXA = "N"
            ' Billing information is optional. When it is absent, CELULAR and Endereco keep
            ' whatever values XEntrega already held.
            If XOrder.order_detail.billing_information IsNot Nothing Then
                XEntrega.CELULAR = mCstr(XOrder.order_detail.billing_information.phone)
                XEntrega.Endereco = mCstr(XOrder.order_detail.billing_information.address).Trim
            End If


            XEntrega.Cidade = ""
            ' The comparison is case-insensitive. "delivery" gives "N" (not counter pickup), and
            ' any other value, including an empty one, gives "S". The same assignment is repeated
            ' further down.
            XEntrega.RETIRARBALCAO = IIf(mCstr(XOrder.order_detail.delivery_method).ToUpper = "DELIVERY", "N", "S")
            ' The integration id prefers the customer's full name, then phone, then document. When
            ' customer is Nothing it falls back to the billing name, phone, document, then email.
            ' If every candidate is empty, IdClienteIntegracao keeps its previous value.
            If XOrder.customer IsNot Nothing Then
                If mCstr(XOrder.customer.first_name).Trim.Length > 0 Then
                    ' First and last names are joined with a space and trimmed, so a missing last
                    ' name leaves no trailing space in the id.
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.customer.first_name & " " & XOrder.customer.last_name).Trim
                ElseIf mCstr(XOrder.customer.phone_number).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.customer.phone_number).Trim
                ElseIf mCstr(XOrder.customer.document_number).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.customer.document_number).Trim
                End If
                ' These names are not trimmed. A first name "Ana" with an empty last name is
                ' stored as "Ana " with a trailing space.
                XEntrega.NOMCLIENTE = mCstr(XOrder.customer.first_name) & " " & mCstr(XOrder.customer.last_name)
                XEntrega.Nome = mCstr(XOrder.customer.first_name) & " " & mCstr(XOrder.customer.last_name)
                XEntrega.FONE = mCstr(XOrder.customer.phone_number)
            ElseIf XOrder.order_detail.billing_information IsNot Nothing Then
                If mCstr(XOrder.order_detail.billing_information.name).Trim.Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.order_detail.billing_information.name).Trim
                ElseIf mCstr(XOrder.order_detail.billing_information.phone).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.order_detail.billing_information.phone).Trim
                ElseIf mCstr(XOrder.order_detail.billing_information.document_number).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.order_detail.billing_information.document_number).Trim
                ElseIf mCstr(XOrder.order_detail.billing_information.email).Length > 0 Then
                    XEntrega.IdClienteIntegracao = mCstr(XOrder.order_detail.billing_information.email).Trim
                End If

                XEntrega.NOMCLIENTE = mCstr(XOrder.order_detail.billing_information.name).Trim
                XEntrega.Nome = mCstr(XOrder.order_detail.billing_information.name).Trim
                XEntrega.FONE = mCstr(XOrder.order_detail.billing_information.phone).Trim
            End If

            XEntrega.cpf = ""
            ' created_at is read by position as YYYY-MM-DD...: characters 9-10 give the day, 6-7
            ' the month and 1-4 the year. The result is DD/MM/YYYY, used for both the creation
            ' date and the delivery date.
            If mCstr(XOrder.order_detail.created_at).Length > 0 Then
                XEntrega.DATAC = Mid(XOrder.order_detail.created_at, 9, 2) & "/" & Mid(XOrder.order_detail.created_at, 6, 2) & "/" & Mid(XOrder.order_detail.created_at, 1, 4)
                XEntrega.DATAENTREGA = Mid(XOrder.order_detail.created_at, 9, 2) & "/" & Mid(XOrder.order_detail.created_at, 6, 2) & "/" & Mid(XOrder.order_detail.created_at, 1, 4)
            Else
                ' Without a platform date, the machine's current date is used in the culture's
                ' short format, which need not be DD/MM/YYYY.
                XEntrega.DATAC = Now.ToShortDateString
                XEntrega.DATAENTREGA = Now.ToShortDateString
            End If
            XEntrega.EMPRESA = "W"
            XEntrega.Complement = ""
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Module1.Operador
            ' TimeOfDay.ToString starts with hh:mm:ss, so the first five characters give hh:mm.
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            Dim xformafin1 As String = ""
            Dim xformafin2 As String = ""
            Dim pVoucher As Boolean = False

            XEntrega.OBS = ""
            XEntrega.PorcentTaxa = 0

            XEntrega.RETIRARBALCAO = IIf(mCstr(XOrder.order_detail.delivery_method).ToUpper = "DELIVERY", "N", "S")
            XEntrega.SitCancela = ""

            ' Amounts go through RetornaValorFormatado and then mCdec before being stored.
            ' SUBTOTAL holds the products total before discounts, and TARIFA holds the service
            ' fee.
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_products_without_discount, False))

            XEntrega.TARIFA = mCdec(RetornaValorFormatado(XOrder.order_detail.totals.charges.service_fee, False))
            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = 0
            If XOrder.order_detail.totals IsNot Nothing Then
                ' Only a positive total_other_discounts is added. A zero or negative value leaves
                ' DESCONTO at the 0 set just above.
                If mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_other_discounts, False)) > 0 Then XEntrega.DESCONTO += mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_other_discounts, False))
            End If
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_order, False))


            ' TROCO holds the amount the order says remains to be paid. It is preferred over TOTAL
            ' when the payment text is built below.
            XEntrega.TROCO = mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_to_pay))
            Dim TipoFaturado As String = ""
            If XOrder.order_detail.payment_method IsNot Nothing Then


                ' The trimmed payment method and the amount to pay are sent to
                ' PegaCodigoFinalizadora, whose return value becomes xformafin1. xformafin2,
                ' pVoucher and TipoFaturado are passed in and are read after the call. Both
                ' branches make an identical call.
                xformafin1 = PegaCodigoFinalizadora(Trim(mCstr(XOrder.order_detail.payment_method)), xformafin2, "Rappi", mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_to_pay)), 0, pVoucher, "", TipoFaturado, "")


            Else


                xformafin1 = PegaCodigoFinalizadora(Trim(mCstr(XOrder.order_detail.payment_method)), xformafin2, "Rappi", mCdec(RetornaValorFormatado(XOrder.order_detail.totals.total_to_pay)), 0, pVoucher, "", TipoFaturado, "")

            End If

            ' SITUACAOPGTO is "S" when pVoucher came back True and "N" otherwise.
            XEntrega.SITUACAOPGTO = IIf(pVoucher, "S", "N")

            If XEntrega.TROCO > 0 Then
                ' FORMA is the payment code followed by the amount right-aligned in 8 characters.
                ' Example: TROCO 45.5 formats as "45.50", padding with Space(6) gives 11
                ' characters, and Right(…, 8) keeps "   45.50". FORMACARTAO is appended to, not
                ' replaced.
                XEntrega.FORMA = xformafin1 & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & xformafin2
            ElseIf XEntrega.TOTAL > 0 Then
                XEntrega.FORMA = xformafin1 & Right(Space(6) & Trim(FormatNumber(XEntrega.TOTAL, 2, , , False)), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & xformafin2
            End If

            ' The customer is looked up by the integration id alone. A CODIGO of 0 afterwards
            ' means no match, and a new customer is then built from the delivery fields.
            XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", XEntrega.IdClienteIntegracao)
            If mCint(XCliente.CODIGO, 0) = 0 Then
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                XCliente.CEP = ""
                XCliente.CIDADE = XEntrega.Cidade
                XCliente.CPF = XEntrega.cpf
                XCliente.EMAIL = ""
                XCliente.ENDER = XEntrega.Endereco
                XCliente.ENDERENT = XEntrega.Endereco
                XCliente.NUMERO = ""
                XCliente.ESTADO = ""
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                ' The integration id is stored in IdClienteDeliveryMuch on the new customer and is
                ' also passed to InsereCliente.
                XCliente.IdClienteDeliveryMuch = XEntrega.IdClienteIntegracao
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = ""
                XCliente.RG = ""
                XCliente.SITUACAO = "A"

                Dim xIdCliente As Long
                xIdCliente = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "")

                ' When the insert returns 0 or less, XEntrega.CLIENTE keeps its previous value,
                ' and every movement row then copies that value.
                If xIdCliente > 0 Then
                    XEntrega.CLIENTE = xIdCliente
                End If
            Else
                ' For an existing customer, the stored code and CPF override the blank cpf
                ' assigned earlier.
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
            End If
            ' 65 is the character code of "A". Chr(dElemento) labels each group of rows A, B, C
            ' and so on, and the label advances whenever the running quantity reaches 0.96. It is
            ' not reset between items or units.
            Dim dElemento As Integer = 65
            ' VContMoventra counts the fractional rows inside the current item. It becomes each
            ' row's NUMERO and decides which third gets 0.334.
            Dim VContMoventra As Integer = 0
            Dim vtotMoventra As Double = 0
            Dim TListIdVinculoElemento As New List(Of String)

            If XOrder.order_detail.items IsNot Nothing Then

                ' The first pass only counts pizza flavours per item and relabels subitem names;
                ' it creates no rows.
                For Each Item As items In XOrder.order_detail.items
                    Dim QtdeSabores As Integer = 0
                    If Item.subitems IsNot Nothing Then

                    For Each subitem As subitems In Item.subitems
                        Dim XProd As New ProdutoTaltatix

                        ' A subitem counts as a flavour only when its name has no fraction prefix
                        ' yet and its sku is purely numeric with no letter "O". The product found
                        ' for that sku must also exist and have Vinculo "PIZZAS".
                        If subitem.name.IndexOf("1/2") = -1 AndAlso subitem.name.IndexOf("1/3") = -1 AndAlso subitem.name.IndexOf("1/4") = -1 AndAlso subitem.name.IndexOf("1/5") = -1 AndAlso TemNumeroESomenteNumero(mCstr(subitem.sku).Trim) AndAlso RetornaSomenteNumero(mCstr(subitem.sku)).Length > 0 And mCstr(subitem.sku).ToUpper.IndexOf("O") = -1 Then

                            XProd = XProd.RetornaProduto(mCstr(subitem.sku).Trim, 1)

                            If XProd.CODIGO > 0 AndAlso XProd.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                QtdeSabores += 1
                            End If

                        End If

                    Next
                    End If

                    ' Relabelling happens only for two or more flavours. Each pizza subitem is
                    ' prefixed "1/n " for n from 2 to 5, so three flavours become "1/3 name" each.
                    ' With more than five flavours no prefix is added, but Vinculo is still set.
                    If QtdeSabores > 1 Then
                        For Each subitem As subitems In Item.subitems

                            Dim XProd As New ProdutoTaltatix

                            ' The product lookup is repeated here because the first loop kept no
                            ' per-subitem result.
                            If TemNumeroESomenteNumero(mCstr(subitem.sku).Trim) AndAlso RetornaSomenteNumero(mCstr(subitem.sku)).Length > 0 And mCstr(subitem.sku).ToUpper.IndexOf("O") = -1 Then

                                XProd = XProd.RetornaProduto(mCstr(subitem.sku).Trim, 1)

                                If XProd.CODIGO > 0 AndAlso XProd.Vinculo.Trim.ToUpper = "PIZZAS" Then


                                    If QtdeSabores = 2 Then
                                        subitem.name = "1/2 " & subitem.name
                                    ElseIf QtdeSabores = 3 Then
                                        subitem.name = "1/3 " & subitem.name
                                    ElseIf QtdeSabores = 4 Then
                                        subitem.name = "1/4 " & subitem.name
                                    ElseIf QtdeSabores = 5 Then
                                        subitem.name = "1/5 " & subitem.name
                                    End If

                                    subitem.Vinculo = "PIZZAS"

                                End If

                            End If

                        Next
                    End If


                Next

                ' The second pass builds the movement rows. Each item is processed once per unit
                ' of its quantity, so an item with quantity 2 yields two full sets of rows.
                For Each ItemPedido As items In XOrder.order_detail.items
                    Dim QuantidadeItem As Decimal = mCdec(RetornaValorFormatado(ItemPedido.quantity))

                    ' The Decimal loop runs while i does not exceed the quantity. A quantity of
                    ' 2.5 runs for i = 1 and 2, and a quantity of 0 or less runs no iterations.
                    For i As Decimal = 1 To QuantidadeItem

                        ' The running total and the fraction counter restart for every unit, but
                        ' the group letter carries on from the previous unit.
                        vtotMoventra = 0
                        VContMoventra = 0
                        Dim xcontobs As Integer = 0
                        Dim llXProd As New ProdutoTaltatix
                        If (llXProd.RetornaProduto(CStr(mCint(RetornaSomenteNumero(mCstr(ItemPedido.sku)), 0)), 1).CODIGO > 0) And xcontobs = 0 Then
                            llXProd.NOME = ItemPedido.name
                            llXProd.PVENDA = mCdec(RetornaValorFormatado(ItemPedido.unit_price_without_discount)) / mCdec(RetornaValorFormatado(ItemPedido.quantity))

                        End If
                        ' The item sku is reduced to its digits and converted to an integer, which
                        ' is 0 when there are none, before the lookup. A found product makes the
                        ' item its own row. Otherwise the else branch below turns its subitems
                        ' into priced rows.
                        llXProd = llXProd.RetornaProduto(CStr(mCint(RetornaSomenteNumero(mCstr(ItemPedido.sku)), 0)), 1)

                        If llXProd.CODIGO > 0 Then
                            TListIdVinculoElemento.Add(VContMoventra)
                            Dim v1 As New MovEntra
                            v1.idvinculo = ItemPedido.IdVinculo
                            ' The main row carries the discounted unit price, and VALORREAL
                            ' mirrors it.
                            v1.VALOR = mCdec(RetornaValorFormatado(ItemPedido.unit_price_with_discount))
                            v1.VALORREAL = v1.VALOR

                            v1.PRODUTO = llXProd.CODIGO
                            ' The first five characters of the name, stripped to digits and
                            ' slashes, pick the fraction. Example: "1/2 Mussarela" gives "1/2 M",
                            ' which becomes "1/2" and yields QUANT 0.5. For thirds the first row
                            ' gets 0.334 and later ones 0.333, so three thirds total exactly
                            ' 1.000.
                            If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5))) >= 0 Then

                                If RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5)) = "1/2" Then
                                    v1.QUANT = 0.5
                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5)) = "1/3" Then
                                    If VContMoventra = 0 Then
                                        v1.QUANT = 0.334
                                    Else
                                        v1.QUANT = 0.333
                                    End If
                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5)) = "1/4" Then
                                    v1.QUANT = 0.25
                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5)) = "1/5" Then
                                    v1.QUANT = 0.2
                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ItemPedido.name), 1, 5)) = "3/4" Then
                                    v1.QUANT = 0.75
                                End If
                                VContMoventra += 1
                            Else
                                ' Names without a recognised fraction count as one whole unit.
                                ' Such rows do not advance VContMoventra.
                                v1.QUANT = 1
                            End If

                            ' NUMERO is read after the increment, so a fractional main row gets 1
                            ' and a whole one gets 0.
                            v1.NUMERO = VContMoventra
                            v1.Aplicacao = "I"
                            v1.CLIENTE = XEntrega.CLIENTE
                            v1.DATAC = XEntrega.DATAC
                            v1.EMPRESA = "1"
                            v1.FUNCIONAR = Operador

                            v1.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                            v1.NomeVended = NomeOperador
                            ' The item comment is followed by "/". Subitems that match neither an
                            ' observation nor a product are appended later, each preceded by "\".
                            v1.OBS = mCstr(ItemPedido.comments).Trim & "/"
                            v1.PROCESSADO = "N"
                            v1.CANCELA = ""
                            v1.CODOBS = ""
                            v1.COMBO = ""
                            v1.COZA = mCstr(llXProd.COZINHA)
                            v1.COZB = mCstr(llXProd.COZINHE)
                            v1.DEPART = mCstr(llXProd.DEPART)
                            v1.FISCAL = mCstr(llXProd.FISCAL)
                            v1.GRUPO = ""
                            v1.IMPRA = mCstr(llXProd.IMPRESSO)
                            v1.IMPRB = mCstr(llXProd.IMPRESSE)
                            v1.IMPRESSE = "X"
                            v1.IMPRESSO = "X"
                            v1.impresseWinVideo = "X"
                            v1.impressoWinVideo = "X"
                            v1.MAIOR = llXProd.Maior

                            v1.MAQUINO = VMaquina
                            ' For store codes 761 and 1173 the catalogue product name is printed.
                            ' All other stores use the name sent by the platform.
                            If VCodLoja = 761 Or VCodLoja = 1173 Then
                                v1.NOMEPROD = llXProd.NOME
                            Else
                                v1.NOMEPROD = mCstr(ItemPedido.name)
                            End If

                            v1.TIPO = "0"
                            v1.WINVIDEO = ""
                            v1.DESCRITIVO = ItemPedido.name
                            v1.INDICEAGRU = Chr(dElemento)

                            ' The main row's quantity enters the running total before its subitems
                            ' are added. Example: a whole item (1) followed by a whole subitem (1)
                            ' makes the subitem share letter A, reach 2 (at least 0.96), and move
                            ' the next rows to B.
                            vtotMoventra += v1.QUANT
                            If ItemPedido.subitems IsNot Nothing Then
                                ' The counter restarts so subitem fractions are numbered from zero
                                ' and the first third again gets 0.334.
                                VContMoventra = 0
                                For Each subitem As subitems In ItemPedido.subitems


                                    Dim ProdutoSubItem As New ProdutoTaltatix
                                    Dim objlancadoforitem = New ObsLancada
                                    ' A sku whose letters are exactly "O" and that has more than
                                    ' one digit is treated as an observation code. When ObsLancada
                                    ' finds it, it is attached to the main row with value 0 and
                                    ' the subitem's quantity.
                                    If RetornaSomenteLetra(mCstr(subitem.sku)) = "O" AndAlso RetornaSomenteNumero(mCstr((subitem.sku))).Length > 1 AndAlso objlancadoforitem.RetornaObsLancada(RetornaSomenteNumero(subitem.sku), objlancadoforitem).CodObs > 0 Then
                                        Dim objlancado = New ObsLancada
                                        objlancado.CodObs = objlancadoforitem.CodObs
                                        objlancado.CodProduto = mCint(objlancadoforitem.CodProduto, 0)
                                        objlancado.configFracao = mCstr(objlancadoforitem.configFracao)
                                        objlancado.Descricao = mCstr(subitem.name)
                                        objlancado.DosagemVinculadaObs = mCdec(objlancadoforitem.DosagemVinculadaObs)
                                        objlancado.Quantidade = mCdec(RetornaValorFormatado(subitem.quantity))
                                        objlancado.Valor = 0

                                        v1.ListaObsLancada.Add(objlancado)


                                    ElseIf RetornaSomenteNaoNumero(mCstr((subitem.sku))).Length = 0 And RetornaSomenteNumero(mCstr((subitem.sku))).Length > 0 AndAlso ProdutoSubItem.RetornaProduto(RetornaSomenteNumero(mCstr((subitem.sku))), 1, "", 0, "", ProdutoSubItem, False, False).CODIGO > 0 Then

                                        TListIdVinculoElemento.Add(VContMoventra)
                                        Dim MovSubItem As New MovEntra

                                        MovSubItem.idvinculo = subitem.IdVinculo
                                        MovSubItem.NUMERO = VContMoventra

                                        MovSubItem.VALOR = 0

                                        MovSubItem.VALORREAL = 0

                                        MovSubItem.PRODUTO = ProdutoSubItem.CODIGO
                                        If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5))) >= 0 Then

                                            If RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5)) = "1/2" Then
                                                MovSubItem.QUANT = 0.5
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5)) = "1/3" Then
                                                If VContMoventra = 0 Then
                                                    MovSubItem.QUANT = 0.334
                                                Else
                                                    MovSubItem.QUANT = 0.333
                                                End If
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5)) = "1/4" Then
                                                MovSubItem.QUANT = 0.25
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5)) = "1/5" Then
                                                MovSubItem.QUANT = 0.2
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(subitem.name), 1, 5)) = "3/4" Then
                                                MovSubItem.QUANT = 0.75
                                            End If

                                            VContMoventra += 1
                                        Else
                                            MovSubItem.QUANT = 1
                                        End If

                                        MovSubItem.Aplicacao = "I"
                                        MovSubItem.CLIENTE = XEntrega.CLIENTE
                                        MovSubItem.DATAC = XEntrega.DATAC
                                        MovSubItem.EMPRESA = "1"
                                        MovSubItem.FUNCIONAR = Operador

                                        MovSubItem.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                        MovSubItem.NomeVended = NomeOperador
                                        MovSubItem.PROCESSADO = "N"
                                        MovSubItem.CANCELA = ""
                                        MovSubItem.CODOBS = ""
                                        MovSubItem.COMBO = ""
                                        MovSubItem.COZA = mCstr(ProdutoSubItem.COZINHA)
                                        MovSubItem.COZB = mCstr(ProdutoSubItem.COZINHE)
                                        MovSubItem.COZC = mCstr(ProdutoSubItem.COZINHI)
                                        MovSubItem.DEPART = mCstr(ProdutoSubItem.DEPART)
                                        MovSubItem.FISCAL = mCstr(ProdutoSubItem.FISCAL)
                                        MovSubItem.GRUPO = ""
                                        MovSubItem.IMPRA = mCstr(ProdutoSubItem.IMPRESSO)
                                        MovSubItem.IMPRB = mCstr(ProdutoSubItem.IMPRESSE)
                                        MovSubItem.IMPRC = mCstr(ProdutoSubItem.IMPRESSI)
                                        MovSubItem.IMPRESSE = "X"
                                        MovSubItem.IMPRESSO = "X"
                                        MovSubItem.IMPRESSI = "X"
                                        MovSubItem.impresseWinVideo = "X"
                                        MovSubItem.impressoWinVideo = "X"
                                        ' MAIOR here is taken from the parent item's product, not
                                        ' from the subitem's product.
                                        MovSubItem.MAIOR = llXProd.Maior

                                        MovSubItem.MAQUINO = VMaquina
                                        If VCodLoja = 761 Or VCodLoja = 1173 Then
                                            MovSubItem.NOMEPROD = mCstr(ProdutoSubItem.NOME)
                                        Else
                                            MovSubItem.NOMEPROD = mCstr(subitem.name)
                                        End If


                                        MovSubItem.TIPO = "0"
                                        MovSubItem.WINVIDEO = ""
                                        MovSubItem.DESCRITIVO = subitem.name
                                        MovSubItem.INDICEAGRU = Chr(dElemento)
                                        ' When the running total reaches 0.96 the letter advances
                                        ' and the total resets. Example: 0.334 + 0.333 + 0.333 =
                                        ' 1.000 closes group A, and the next row starts group B.
                                        vtotMoventra += MovSubItem.QUANT
                                        TMoventra.Add(MovSubItem)
                                        If vtotMoventra >= 0.96 Then
                                            dElemento += 1
                                            vtotMoventra = 0
                                        End If

                                    Else

                                        ' Any other subitem becomes text in the main row's
                                        ' observation.
                                        v1.OBS = v1.OBS & "\" & subitem.name.Trim


                                    End If

                                Next

                            End If

                            ' The main row is added after its subitem rows, so in TMoventra those
                            ' rows come before their parent.
                            TMoventra.Add(v1)

                            ' This check closes the group for items without subitems. Example: a
                            ' plain whole item brings the total to 1, and the letter moves from A
                            ' to B.
                            If vtotMoventra >= 0.96 Then
                                dElemento += 1
                                vtotMoventra = 0
                            End If

                        Else
                            ' When the item sku is not a product, each subitem that resolves to a
                            ' product becomes a priced row. obsanterior starts with the item
                            ' comment and collects the names of unmatched subitems, which are then
                            ' passed to the next product row's observation.
                            Dim obsanterior As String = ItemPedido.comments
                            If ItemPedido.subitems IsNot Nothing AndAlso ItemPedido.subitems.Count > 0 Then
                                VContMoventra = 0
                                ' Observation codes seen before a product subitem are held here
                                ' until that product's row is created.
                                Dim TObjLancadonoProduto As New List(Of ObsLancada)
                                For Each subitem As subitems In ItemPedido.subitems
                                    Dim EntrouProdutosSemplu As Boolean = False
                                    Dim ProdutoSubItem As New ProdutoTaltatix
                                    Dim objlancadoforitem = New ObsLancada


                                    ' In this branch any "O" in the sku marks an observation. The
                                    ' description comes from the catalogue, and the value comes
                                    ' from the subitem's discounted price.
                                    If mCstr(subitem.sku).IndexOf("O") >= 0 AndAlso mCstr((subitem.sku)).Length > 1 AndAlso objlancadoforitem.RetornaObsLancada(mCint(RetornaSomenteNumero(mCstr((subitem.sku))), 0), objlancadoforitem).CodObs > 0 Then
                                        Dim objlancado = New ObsLancada
                                        objlancado.CodObs = objlancadoforitem.CodObs
                                        objlancado.CodProduto = mCint(objlancadoforitem.CodProduto, 0)
                                        objlancado.configFracao = mCstr(objlancadoforitem.configFracao)
                                        objlancado.Descricao = mCstr(objlancadoforitem.Descricao)
                                        objlancado.DosagemVinculadaObs = mCdec(objlancadoforitem.DosagemVinculadaObs)
                                        objlancado.Quantidade = mCdec((RetornaValorFormatado(subitem.quantity)))
                                        objlancado.Valor = mCdec(subitem.unit_price_with_discount)
                                        TObjLancadonoProduto.Add(objlancado)

                                    ElseIf RetornaSomenteNumero(mCstr((subitem.sku))).Length > 0 Then

                                        If ProdutoSubItem.RetornaProduto(CStr(mCint(RetornaSomenteNumero(mCstr(subitem.sku)), 0)), 1, "", 0, "", ProdutoSubItem, False, False).CODIGO > 0 Then

                                            Dim MovSubItem As New MovEntra
                                            MovSubItem.idvinculo = subitem.IdVinculo
                                            MovSubItem.NUMERO = VContMoventra

                                            MovSubItem.PRODUTO = ProdutoSubItem.CODIGO
                                            MovSubItem.MAIOR = ProdutoSubItem.Maior
                                            ' The fraction is read from the first three characters
                                            ' of the trimmed name. A name without a recognised
                                            ' fraction takes the subitem's own quantity instead of
                                            ' 1.
                                            If (Mid(mCstr(subitem.name).Trim, 1, 3) = "1/2" Or Mid(mCstr(subitem.name).Trim, 1, 3) = "1/3" Or Mid(mCstr(subitem.name).Trim, 1, 3) = "1/4" Or Mid(mCstr(subitem.name).Trim, 1, 3) = "1/5" Or Mid(mCstr(subitem.name).Trim, 1, 3) = "3/4") Then

                                                If Mid(subitem.name.Trim, 1, 3) = "1/2" Then
                                                    MovSubItem.QUANT = 0.5
                                                ElseIf Mid(subitem.name.Trim, 1, 3) = "1/3" Then
                                                    If VContMoventra = 0 Then
                                                        MovSubItem.QUANT = 0.334
                                                    Else
                                                        MovSubItem.QUANT = 0.333
                                                    End If
                                                ElseIf Mid(subitem.name.Trim, 1, 3) = "1/4" Then
                                                    MovSubItem.QUANT = 0.25
                                                ElseIf Mid(subitem.name.Trim, 1, 3) = "1/5" Then
                                                    MovSubItem.QUANT = 0.2
                                                ElseIf Mid(subitem.name.Trim, 1, 3) = "3/4" Then
                                                    MovSubItem.QUANT = 0.75
                                                End If
                                                VContMoventra += 1
                                            Else
                                                MovSubItem.QUANT = mCdec(RetornaValorFormatado(subitem.quantity))
                                            End If
                                            ' Unlike subitems of a product item, these rows carry
                                            ' the subitem's own discounted price.
                                            MovSubItem.VALOR = mCdec(subitem.unit_price_with_discount)
                                            MovSubItem.VALORREAL = MovSubItem.VALOR
                                            MovSubItem.Aplicacao = "I"
                                            MovSubItem.CLIENTE = XEntrega.CLIENTE
                                            MovSubItem.DATAC = XEntrega.DATAC
                                            MovSubItem.EMPRESA = "1"
                                            MovSubItem.FUNCIONAR = Operador
                                            MovSubItem.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            MovSubItem.NomeVended = NomeOperador

                                            Dim xObs As String = obsanterior
                                            ' Pending observation text goes on this row. "\Vem
                                            ' Buscar" is added when the order is a counter pickup
                                            ' or OBSCLI already contains it.
                                            If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then xObs = xObs & "\Vem Buscar"
                                            MovSubItem.OBS = xObs
                                            MovSubItem.PROCESSADO = "N"
                                            MovSubItem.CANCELA = ""
                                            MovSubItem.CODOBS = ""
                                            MovSubItem.COMBO = ""
                                            MovSubItem.COZA = mCstr(ProdutoSubItem.COZINHA)
                                            MovSubItem.COZB = mCstr(ProdutoSubItem.COZINHE)
                                            MovSubItem.COZC = mCstr(ProdutoSubItem.COZINHI)
                                            MovSubItem.DEPART = mCstr(ProdutoSubItem.DEPART)
                                            MovSubItem.FISCAL = mCstr(ProdutoSubItem.FISCAL)
                                            MovSubItem.GRUPO = ""
                                            MovSubItem.IMPRA = mCstr(ProdutoSubItem.IMPRESSO)
                                            MovSubItem.IMPRB = mCstr(ProdutoSubItem.IMPRESSE)
                                            MovSubItem.IMPRC = mCstr(ProdutoSubItem.IMPRESSI)
                                            MovSubItem.IMPRESSE = "X"
                                            MovSubItem.IMPRESSO = "X"
                                            MovSubItem.IMPRESSI = "X"
                                            MovSubItem.impresseWinVideo = "X"
                                            MovSubItem.impressoWinVideo = "X"
                                            MovSubItem.MAIOR = ProdutoSubItem.Maior

                                            MovSubItem.MAQUINO = VMaquina
                                            If VCodLoja = 761 Or VCodLoja = 1173 Then
                                                MovSubItem.NOMEPROD = mCstr(ProdutoSubItem.NOME)
                                            Else
                                                MovSubItem.NOMEPROD = mCstr(subitem.name)
                                            End If

                                            MovSubItem.TIPO = "0"
                                            MovSubItem.WINVIDEO = ""
                                            MovSubItem.DESCRITIVO = mCstr(subitem.name)
                                            ' This branch never adds to the running total or
                                            ' advances dElemento. All its rows therefore carry the
                                            ' letter left by earlier items.
                                            MovSubItem.INDICEAGRU = Chr(dElemento)
                                            MovSubItem.VALOBS = 0
                                            ' InserirListaObsLancada True marks a row whose
                                            ' observations are still pending. When observations
                                            ' were collected before this row, the row gets its own
                                            ' copy of the list, the flag is cleared, and the
                                            ' shared list is emptied for the next product.
                                            MovSubItem.InserirListaObsLancada = True
                                            If TObjLancadonoProduto.Count > 0 Then
                                                MovSubItem.ListaObsLancada = New List(Of ObsLancada)(TObjLancadonoProduto)
                                                MovSubItem.InserirListaObsLancada = False
                                                TObjLancadonoProduto.Clear()
                                            End If
                                            TMoventra.Add(MovSubItem)
                                            ' The collected text is used only once, so the next
                                            ' product row starts with an empty observation.
                                            obsanterior = ""
                                            EntrouProdutosSemplu = True
                                        Else
                                            ' A numeric sku that does not resolve to a product is
                                            ' kept as observation text, ending with "\".
                                            obsanterior = obsanterior & subitem.name & "\"
                                        End If
                                    Else
                                        obsanterior = obsanterior & subitem.name & "\"
                                    End If

                                    If TObjLancadonoProduto.Count > 0 And EntrouProdutosSemplu Then
                                        For Each xMoventra As MovEntra In TMoventra
                                            If xMoventra.InserirListaObsLancada Then
                                                xMoventra.ListaObsLancada = TObjLancadonoProduto
                                                xMoventra.InserirListaObsLancada = False
                                            End If

                                        Next
                                    End If

                                Next
                            End If


                        End If

                    Next
                Next


            End If

        Catch ex As Exception
            ' Only the message is kept. The original exception type and stack trace are not passed
            ' on to the caller.
            Throw New Exception(ex.Message)
        End Try

    End Function


End Class
End Namespace
