Namespace Wabiz
''' <summary>
''' Converts Wabiz platform orders into the point-of-sale delivery record and sale lines.
''' </summary>
Public Class Funcoes
    ''' <summary>
    ''' Fills XEntrega with the delivery header and appends the order's sale lines to TMoventra.
    ''' TMoventra is not cleared, so any lines it already holds are included in the grouping passes.
    ''' Operador, NomeOperador and VMaquina must be set before the call. Any exception ends the
    ''' conversion silently and leaves both arguments filled only up to that point.
    ''' </summary>
    Public Function RetornaEntregaWabiz(Ped As Pedido, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra))
        ' The header is filled first, then the customer is looked up or inserted, and only then
        ' are the sale lines built. This order matters because every line copies XEntrega.CLIENTE
        ' and XEntrega.DATAC, and each line's pickup suffix depends on OBSCLI and RETIRARBALCAO
        ' already being set.
        Try
            ' XCodigoFinalizadora is the payment code that starts FORMA. Both address branches
            ' below set it from PegaCodigoFinalizadora, so it is empty only if that call returns
            ' an empty value.
            Dim XCodigoFinalizadora As String = ""
            Dim XCodigoFinalizadoraCartao As String = ""
            ' CEP, ESTADO and RefEndereco are assigned in both address branches and are read only
            ' when a new customer record is built further down.
            Dim CEP As String
            Dim ESTADO As String
            Dim RefEndereco As String
            Dim IsCartao As Boolean = False
            ' Aplicacao "I" is also written on every sale line created below, so the header and
            ' its lines carry the same value.
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Wabiz"
            ' The service type is copied here as received. The tests on it below differ: the
            ' address branch compares with "pickup" exactly, while RETIRARBALCAO compares the
            ' trimmed, upper-cased value with "PICKUP".
            XEntrega.TipoDelivery = mCstr(Ped.service.type)

            ' formaPagamento is the platform's external payment code. It is passed unchanged to
            ' PegaCodigoFinalizadora in both address branches, so the resolved payment code does
            ' not depend on whether the order is a pickup.
            Dim formaPagamento As String = ""

            ' The payment code is taken from service.payment first, then from
            ' service.delivery.payment. It stays empty when neither has one.
            If Ped.service IsNot Nothing AndAlso Ped.service.payment IsNot Nothing AndAlso mCstr(Ped.service.payment.externalCode).Length > 0 Then
                formaPagamento = mCstr(Ped.service.payment.externalCode)
            ElseIf Ped.service IsNot Nothing AndAlso Ped.service.delivery IsNot Nothing AndAlso Ped.service.delivery.payment IsNot Nothing AndAlso mCstr(Ped.service.delivery.payment.externalCode).Length > 0 Then
                formaPagamento = mCstr(Ped.service.delivery.payment.externalCode)
            End If

            ' The delivery branch needs a service object, a delivery object and a type that is not
            ' exactly "pickup". Because the test is case-sensitive, an order typed "Pickup" that
            ' has delivery data takes this branch, yet RETIRARBALCAO later becomes "S" for it.
            If Ped.service IsNot Nothing AndAlso Ped.service.delivery IsNot Nothing AndAlso mCstr(Ped.service.type) <> "pickup" Then
                XEntrega.BAIRRO = mCstr(Ped.service.delivery.region)
                XEntrega.Cidade = mCstr(Ped.service.delivery.city)
                ' Endereco joins the street, number and complement, and drops the separator when a
                ' part is empty. For example, "Rua A", "10" and "B" give "Rua A ,10 - B". With an
                ' empty number the result is "Rua A - B".
                XEntrega.Endereco = mCstr(Ped.service.delivery.address) + IIf(mCstr(Ped.service.delivery.number).Length > 0, " ," + Ped.service.delivery.number, "") + IIf(mCstr(Ped.service.delivery.compl).Length > 0, " - " + Ped.service.delivery.compl, "")
                ' Here OBSCLI holds the reference point. Later lines look for "Vem Buscar" inside
                ' OBSCLI, so a reference point that contains that text also adds the pickup suffix
                ' to every line.
                XEntrega.OBSCLI = mCstr(Ped.service.delivery.referencePoint)
                XEntrega.BAIRRO = mCstr(Ped.service.delivery.region)
                ' XCodigoFinalizadoraCartao is only set through this call, and it ends up in
                ' FORMACARTAO.
                XCodigoFinalizadora = PegaCodigoFinalizadora(formaPagamento, XCodigoFinalizadoraCartao, "Wabiz", 0, 0, IsCartao, "", "", "", False)
                ' A missing tax object means no delivery fee. The fee is later subtracted from
                ' SUBTOTAL, so it directly lowers the stored subtotal.
                If Ped.service.delivery.tax IsNot Nothing Then
                    ' The tax string is rewritten before conversion. Commas are dropped and the
                    ' dot becomes a comma, so "1,234.56" becomes "1234,56", the form read by a
                    ' comma-decimal culture.
                    XEntrega.TARIFA = mCdec(Ped.service.delivery.tax.Replace(",", "").Replace(".", ","))
                Else
                    XEntrega.TARIFA = 0
                End If

                ' When the delivery payment object exists, its value string is converted with the
                ' same comma/dot rewrite as the tax. For example, "50.00" becomes "50,00", and so
                ' a change of 50 that selects the change form of FORMA.
                If Ped.service.delivery.payment IsNot Nothing Then
                    ' The change amount comes from the delivery payment value. A non-zero change
                    ' decides which amount goes into FORMA below.
                    XEntrega.TROCO = mCdec(Ped.service.delivery.payment.value.Replace(",", "").Replace(".", ","))
                Else
                    XEntrega.TROCO = 0
                End If

                ' CEP, state and reference point are kept only for a possible new customer record.
                ' RefEndereco ends up as that customer's OBSCLI.
                CEP = mCstr(Ped.service.delivery.postalCode)
                ESTADO = mCstr(Ped.service.delivery.state)
                RefEndereco = mCstr(Ped.service.delivery.referencePoint)
                ' For deliveries the header observation is the order note alone. The pickup branch
                ' prefixes "Vem Buscar\" to it instead.
                XEntrega.OBS = mCstr(Ped.obs)
            Else
                ' The pickup branch blanks every address field. A customer inserted from a pickup
                ' order therefore gets an empty neighbourhood, city, address, CEP and state.
                XEntrega.BAIRRO = ""
                XEntrega.Cidade = ""
                XEntrega.Endereco = ""
                XEntrega.OBSCLI = "Vem Buscar"
                ' The PegaCodigoFinalizadora call below replaces this "01" with its own result.
                XCodigoFinalizadora = "01"
                XEntrega.TARIFA = 0
                ' A pickup order has TARIFA 0, so SUBTOTAL becomes total plus discounts. It also
                ' has TROCO 0, so FORMA is built from the order total rather than from a change
                ' amount.
                XEntrega.TROCO = 0
                CEP = ""
                ESTADO = ""
                RefEndereco = ""
                ' The "Vem Buscar" text written to OBSCLI above doubles as the pickup flag. Every
                ' sale line later checks OBSCLI for it and appends "\Vem Buscar" to its own
                ' observation.
                XEntrega.OBS = "Vem Buscar\" + mCstr(Ped.obs)
                ' Same arguments as the delivery branch, so XCodigoFinalizadoraCartao and IsCartao
                ' are filled the same way for pickups.
                XCodigoFinalizadora = PegaCodigoFinalizadora(formaPagamento, XCodigoFinalizadoraCartao, "Wabiz", 0, 0, IsCartao, "", "", "", False)
                XEntrega.TROCO = 0
            End If
            ' BAIXA, Expedido, FIADO and IMPRESSO are written as "N" unconditionally for every
            ' delivery converted here.
            XEntrega.BAIXA = "N"

            ' CELULAR applies mCstr to the whole joined string, while FONE below applies it to
            ' each part. For example, code "11" and number "99999-0000" give "11 99999-0000" in
            ' both fields.
            XEntrega.CELULAR = mCstr(Ped.customer.phoneCode + " " + Ped.customer.phoneNumber)


            ' The document is reduced with RetornaSomenteNumero and trimmed. An empty result skips
            ' validation and leaves cpf empty, so the customer key then falls back to e-mail,
            ' phone or name.
            XEntrega.cpf = mCstr(RetornaSomenteNumero(Ped.customer.document)).Trim
            If XEntrega.cpf.Length > 0 Then
                ' The document is checked as a CPF when it has 11 digits and as a CNPJ when it has
                ' 14. A document that fails the check is cleared, so it is not used for the
                ' customer lookup.
                If CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False), "", "", "") = False Then
                    XEntrega.cpf = ""
                End If
            End If


            ' The e-mail is the second choice of customer key, used only when no valid document
            ' remains in cpf.
            XEntrega.EMAIL = mCstr(Ped.customer.email)

            ' A non-empty order date string is copied to both the creation and delivery dates.
            If mCstr(Ped.dateTime).Length > 0 Then
                XEntrega.DATAC = mCstr(Ped.dateTime)
                XEntrega.DATAENTREGA = mCstr(Ped.dateTime)
            Else
                ' Now.Date has no time part. The clock time is kept separately in HORA.
                XEntrega.DATAC = Now.Date
                XEntrega.DATAENTREGA = Now.Date
            End If
            ' The header is written with EMPRESA "W", while every sale line created below is
            ' written with EMPRESA "1".
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"

            ' FONE is the third choice of customer key. When both parts are empty it is a single
            ' space, and the key selection trims it, so it does not count.
            XEntrega.FONE = mCstr(Ped.customer.phoneCode) + " " + mCstr(Ped.customer.phoneNumber)

            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            ' Operador comes from outside this method. The same value is written to FUNCIONAR on
            ' every sale line.
            XEntrega.FUNCIONARI = Operador
            ' HORA keeps the first 5 characters of the time of day, "hh:mm". For example, 14:05:33
            ' gives "14:05".
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            ' The same customer name fills both fields. NOMCLIENTE becomes a new customer's NOME,
            ' and Nome is the last-choice customer key.
            XEntrega.NOMCLIENTE = mCstr(Ped.customer.name)
            XEntrega.Nome = mCstr(Ped.customer.name)
            ' A change above zero can only come from the delivery branch, because the pickup
            ' branch forces TROCO to 0.
            If XEntrega.TROCO > 0 Then
                ' FORMA is the payment code followed by an amount right-aligned in 8 characters.
                ' For example, code "01" and change 50 give "01" + "   50,00" (decimal separator
                ' per culture). Right keeps only the last 8 characters, so a longer formatted
                ' amount loses its leading digits. Without change, the order total is used
                ' instead.
                XEntrega.FORMA = XCodigoFinalizadora + Right(Space(6) + FormatNumber(XEntrega.TROCO, 2), 8)
            Else
                If Ped.total IsNot Nothing Then
                    ' On the total path the amount is not passed through FormatNumber, so its
                    ' digits follow the decimal's default string form before being right-aligned
                    ' in 8 characters after the payment code.
                    XEntrega.FORMA = XCodigoFinalizadora + Right(Space(6) + Trim(mCdec(RetornaValorFormatado(Ped.total, False))), 8)
                Else
                    ' With neither change nor total, FORMA is empty, so no payment code is
                    ' recorded in it either.
                    XEntrega.FORMA = ""
                End If
            End If
            ' FORMACARTAO receives whatever PegaCodigoFinalizadora left in
            ' XCodigoFinalizadoraCartao, and stays empty if the call did not set it.
            XEntrega.FORMACARTAO = XCodigoFinalizadoraCartao
            XEntrega.PorcentTaxa = 0
            ' Unlike the address test above, this check trims and ignores case.
            XEntrega.RETIRARBALCAO = IIf(mCstr(Ped.service.type).Trim.ToUpper = "PICKUP", "S", "N")
            XEntrega.SitCancela = ""
            ' Presence is tested on the trimmed type, but the comparison with "4" to "7" uses the
            ' untrimmed value. A padded value such as " 4" therefore counts as present but gives
            ' "N".
            If Ped.service IsNot Nothing AndAlso Ped.service.payment IsNot Nothing AndAlso mCstr(Ped.service.payment.type).Trim.Length > 0 Then
                ' When present, the service payment type takes precedence over the delivery
                ' payment type, the same order used for the payment code above. Types "4" to "7"
                ' mark the order as paid ("S").
                XEntrega.SITUACAOPGTO = IIf(mCstr(Ped.service.payment.type) = "4" Or mCstr(Ped.service.payment.type) = "5" Or mCstr(Ped.service.payment.type) = "6" Or mCstr(Ped.service.payment.type) = "7", "S", "N")
            ElseIf Ped.service IsNot Nothing AndAlso Ped.service.delivery IsNot Nothing AndAlso Ped.service.delivery.payment IsNot Nothing AndAlso mCstr(Ped.service.delivery.payment.type).Trim.Length > 0 Then
                ' The same four paid types are checked on the delivery payment, which is used only
                ' when the service payment has no type.
                XEntrega.SITUACAOPGTO = IIf(mCstr(Ped.service.delivery.payment.type) = "4" Or mCstr(Ped.service.delivery.payment.type) = "5" Or mCstr(Ped.service.delivery.payment.type) = "6" Or mCstr(Ped.service.delivery.payment.type) = "7", "S", "N")
            Else
                ' Without a payment type, the paid flag follows IsCartao. Apart from its starting
                ' value of False, IsCartao is only set through the PegaCodigoFinalizadora calls.
                XEntrega.SITUACAOPGTO = IIf(IsCartao = True, "S", "N")
            End If

            ' The total is read through RetornaValorFormatado and mCdec, the same way as TOTAL
            ' below, so SUBTOTAL and TOTAL start from the same number.
            If Ped.total IsNot Nothing Then
                ' Subtotal is the order total plus discounts minus the delivery fee. For example,
                ' total 55, discount 5 and fee 8 give 52. A negative result is clamped to zero
                ' below.
                XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(Ped.total, False)) + mCdec(RetornaValorFormatado(Ped.discounts, False)) - XEntrega.TARIFA

            Else
                XEntrega.SUBTOTAL = 0
            End If
            ' For example, total 5 with no discount and fee 8 gives -3, which is stored as 0. A
            ' zero subtotal then also cancels the discount below.
            If XEntrega.SUBTOTAL < 0 Then
                XEntrega.SUBTOTAL = 0
            End If
            ' TIPO "0" matches the TIPO written on every sale line.
            XEntrega.TIPO = "0"

            ' DESCONTO is the same discount amount that was added into SUBTOTAL above.
            If Ped.discounts IsNot Nothing Then
                XEntrega.DESCONTO = mCdec(RetornaValorFormatado(Ped.discounts, False))
            Else
                XEntrega.DESCONTO = 0
            End If
            ' A discount is never recorded against a zero subtotal.
            If XEntrega.SUBTOTAL = 0 And XEntrega.DESCONTO > 0 Then
                XEntrega.DESCONTO = 0
            End If
            If Ped.total IsNot Nothing Then
                ' TOTAL keeps the platform total unchanged. Without clamping, TOTAL equals
                ' SUBTOTAL minus DESCONTO plus TARIFA. For example, 52 - 5 + 8 = 55.
                XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.total, False))
            Else
                XEntrega.TOTAL = 0
            End If

            ' The platform order number is kept as text.
            XEntrega.NumeroPedidoDelivery = mCstr(Ped.orderNumber)
            ' When document, e-mail, phone and name are all empty, the key stays empty and the
            ' lookup below runs with that empty key.
            Dim IdClienteWabiz As String = ""
            ' The customer key is chosen in this order: valid document, then e-mail, then phone,
            ' then the first 30 characters of the name. The lookup and the new customer record
            ' both use the same key.
            If XEntrega.cpf.Length > 0 Then
                IdClienteWabiz = XEntrega.cpf
            ElseIf XEntrega.EMAIL.Length > 0 Then
                IdClienteWabiz = XEntrega.EMAIL
            ElseIf XEntrega.FONE.Trim.Length > 0 Then
                IdClienteWabiz = XEntrega.FONE
            ElseIf XEntrega.Nome.Length > 0 Then
                ' The name is trimmed and cut to 30 characters. For example, a 40-character name
                ' keeps only its first 30 characters as the key.
                IdClienteWabiz = Mid(XEntrega.Nome.Trim, 1, 30)
            End If


            ' A fresh Clientes instance is used only to call RetornaCliente, whose result replaces
            ' it. If nothing matches, the same returned object is filled and inserted below.
            Dim RetClien As New Clientes
            ' The customer key is passed as the fifth argument, and every other filter is zero or
            ' empty.
            RetClien = RetClien.RetornaCliente(0, 0, 0, 0, IdClienteWabiz, "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            ' A code of zero means no customer matched the key, so a new one is inserted from the
            ' order data. If the insert returns zero or less, CLIENTE keeps its previous value.
            If mCint(RetClien.CODIGO, 0) = 0 Then
                ' The new customer copies fields from the header built above. Those fields must
                ' therefore be set before this point, and for pickups they are empty.
                RetClien.BAIRRO = XEntrega.BAIRRO
                RetClien.CELULAR = XEntrega.CELULAR
                RetClien.CEP = CEP
                RetClien.CIDADE = XEntrega.Cidade
                ' The new customer stores the document as received, including non-digits. This
                ' happens even when the validation above cleared XEntrega.cpf.
                RetClien.CPF = Ped.customer.document
                RetClien.EMAIL = mCstr(Ped.customer.email)
                RetClien.ENDER = XEntrega.Endereco
                RetClien.ENDERENT = XEntrega.Endereco
                RetClien.ESTADO = ESTADO
                RetClien.FIDELIZACAO = 0
                RetClien.FIDELIZADO = "N"
                ' The same key used for the lookup is stored on the new record.
                RetClien.IdClienteWabiz = IdClienteWabiz
                RetClien.FONE = XEntrega.FONE
                RetClien.NOME = XEntrega.NOMCLIENTE
                RetClien.OBSCLI = RefEndereco
                RetClien.RG = ""
                RetClien.SITUACAO = "A"
                ' InsereCliente receives the filled record and its raw document. Only a positive
                ' result is taken as the new customer code.
                Dim RET As Long = RetClien.InsereCliente(RetClien, 0, 0, 0, 0, RetClien.CPF, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                If RET > 0 Then
                    XEntrega.CLIENTE = RET
                End If
            Else
                ' The lines built below copy XEntrega.CLIENTE, so the customer must be resolved
                ' before the items loop starts.
                XEntrega.CLIENTE = RetClien.CODIGO
                ' For an existing customer, the delivery takes the stored document, replacing the
                ' one derived from the order.
                XEntrega.cpf = RetClien.CPF
            End If

            'INCLUI OS ITENS
            Dim idvinculo As Integer
            ' Group letters start at Chr(65), "A", and advance by one for each completed pizza.
            Dim CODASC As Integer = 65
            ' ITENS is not changed after this line, so every sale line created here gets NUMERO 0.
            Dim ITENS As Integer = 0
            Dim TObs As New List(Of String)
            ' TotInsePizza is reset to zero for each product and is only added to in the
            ' single-part branch.
            Dim TotInsePizza As Double = 0
            ' IniGrupo is the first TMoventra index not yet grouped. It starts at 0, so the first
            ' grouping pass also covers lines the caller passed in.
            Dim IniGrupo As Integer = 0
            ' Without items no lines are added and no grouping pass runs, but the header and
            ' customer are already complete.
            If Ped.items IsNot Nothing Then
                For Each IT In Ped.items
                    ' Each product becomes one or more sale lines. Grouping waits until every
                    ' product of the current order item has been added.
                    For Each ITMn In IT.products
                        TotInsePizza = 0
                        ' TObspizza collects option text that belongs to the whole pizza rather
                        ' than to one flavour. It is cleared again at the start of each unit, so
                        ' each unit gets only its own text.
                        Dim TObspizza As String = ""
                        ' HaAdd is set at the start of each option group and cleared after that
                        ' group's first option, so only the first option is preceded by the group
                        ' name.
                        Dim HaAdd As Boolean = False
                        ' Multi-part handling needs more than one part and a positive quantity.
                        ' Each flavour is recorded as a fraction of one pizza.
                        If ITMn.parts IsNot Nothing AndAlso ITMn.parts.Count > 1 AndAlso mCint(ITMn.qty, 0) > 0 Then
                            ' SHARE is only compared with 0.333 below. The other values chosen
                            ' here do not set QUANT.
                            Dim SHARE As Double = 0
                            Dim TCstPiz As Integer = 0
                            ' First pass: counts the parts whose product exists and is linked to
                            ' "PIZZAS". The price handling below only runs when at least one such
                            ' flavour is found.
                            For Each ITPart In ITMn.parts
                                ' A part whose code has no digits is skipped in this pass and in
                                ' the two passes that follow.
                                If RetornaSomenteNumero(mCstr(ITPart.externalCode)).Trim.Length > 0 Then
                                    Dim ProdutoTaltatix As New ProdutoTaltatix
                                    Dim Cod As String = RetornaSomenteNumero(ITPart.externalCode)
                                    ' This lookup passes only the digit part of the code, with no
                                    ' name or price. The line-building pass later passes the full
                                    ' code, name and price.
                                    ProdutoTaltaTix = ProdutoTaltatix.RetornaProduto(Cod, 1, "", 0, "", Nothing, False, False)
                                    ' The part counts only when the product exists and its Vinculo
                                    ' equals "PIZZAS" in any letter case.
                                    If ProdutoTaltaTix.CODIGO > 0 And ProdutoTaltaTix.Vinculo.ToUpper = "PIZZAS" Then
                                        TCstPiz += 1
                                    End If
                                End If
                            Next

                            'pega quantos pedaços de pizza
                            If TCstPiz = 1 Then
                                SHARE = 1
                            ElseIf TCstPiz = 2 Then
                                SHARE = 0.5
                            ElseIf TCstPiz = 3 Then
                                SHARE = 0.333
                            ElseIf TCstPiz = 4 Then
                                SHARE = 0.25
                            ElseIf TCstPiz = 5 Then
                                SHARE = 0.2
                            ElseIf TCstPiz = 6 Then
                                SHARE = 0.75
                            End If
                            ' Without any pizza flavour, part and option prices are left as
                            ' received, and the line-building pass reads them directly.
                            If TCstPiz >= 1 Then
                                ' Second pass: each pizza flavour takes the whole item price, and
                                ' any other part gets "0". Every option price on every part is
                                ' zeroed, so extras add nothing on top of the item price copied to
                                ' each flavour. The fractional QUANT then spreads the price. For
                                ' example, an item priced 60 split in two gives two lines of VALOR
                                ' 60 with QUANT 0.5.
                                For Each ITPart In ITMn.parts
                                    If RetornaSomenteNumero(mCstr(ITPart.externalCode)).Trim.Length > 0 Then
                                        Dim ProdutoTaltatix As New ProdutoTaltatix
                                        'SE PARA AO ITEM PRINCIPAL
                                        Dim Cod As String = RetornaSomenteNumero(ITPart.externalCode)
                                        ProdutoTaltaTix = ProdutoTaltatix.RetornaProduto(Cod, 1, "", 0, "", Nothing, False, False)
                                        If ProdutoTaltaTix.CODIGO > 0 And ProdutoTaltaTix.Vinculo.ToUpper = "PIZZAS" Then
                                            ' These assignments change the order objects
                                            ' themselves, so the line-building pass below reads
                                            ' the rewritten prices. For example, an item priced
                                            ' "60" sets "60" on each flavour part.
                                            ITPart.price = ITMn.price
                                        Else
                                            ' A non-pizza part gets "0", so its line later falls
                                            ' back to the item price. For example, a drink part in
                                            ' an item priced 60 also gets VALOR 60.
                                            ITPart.price = "0"
                                        End If

                                        ' Additional option prices are zeroed here only when at
                                        ' least one pizza flavour was found.
                                        If ITPart.customization IsNot Nothing Then
                                            If ITPart.customization.additionals IsNot Nothing Then
                                                For Each ADV In ITPart.customization.additionals
                                                    If ADV.options IsNot Nothing Then
                                                        For Each OPT In ADV.options
                                                            OPT.price = "0"
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        End If

                                        ' Option prices in the "others" groups are zeroed the same
                                        ' way.
                                        If ITPart.customization IsNot Nothing Then
                                            If ITPart.customization.others IsNot Nothing Then
                                                For Each ADV In ITPart.customization.others
                                                    If ADV.options IsNot Nothing Then
                                                        For Each OPT In ADV.options
                                                            OPT.price = "0"
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        End If

                                        ' Edge option prices are zeroed as well, so an edge adds
                                        ' nothing to a flavour line's value.
                                        If ITPart.customization IsNot Nothing Then
                                            If ITPart.customization.edge IsNot Nothing Then
                                                If ITPart.customization.edge.options IsNot Nothing Then
                                                    For Each OPT In ITPart.customization.edge.options
                                                        OPT.price = "0"
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                Next


                            End If


                            ' Each unit of the quantity produces its own set of flavour lines. For
                            ' example, qty 2 of a half-and-half pizza gives four lines of QUANT
                            ' 0.5.
                            For I As Integer = 1 To ITMn.qty
                                ' EhPrin marks the first flavour line of the current unit. It
                                ' decides which third receives 0.334.
                                Dim EhPrin As Boolean = True
                                ' IniUnidade records where this unit's lines begin in TMoventra,
                                ' so the observation pass after the parts loop only touches this
                                ' unit.
                                Dim IniUnidade As Integer = TMoventra.Count
                                TObspizza = ""
                                For Each ITPart In ITMn.parts
                                    ' This pass first tests the raw code length, and the inner
                                    ' test then requires digits. A code with no digits adds no
                                    ' line, but it still counts in parts.Count for QUANT.
                                    If mCstr(ITPart.externalCode).Length > 0 Then
                                        Dim ProdutoTaltatix As New ProdutoTaltatix
                                        'SE PARA AO ITEM PRINCIPAL

                                        If RetornaSomenteNumero(mCstr(ITPart.externalCode)).Length > 0 Then
                                            ' This lookup passes the full code, the part name and
                                            ' the price rewritten from "30.00" to "30,00".
                                            ProdutoTaltaTix = ProdutoTaltatix.RetornaProduto(ITPart.externalCode, 1, mCstr(ITPart.name), mCdec(ITPart.price.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)
                                            ' A part with no matching product adds no line, yet it
                                            ' still lowers the fraction given to the other parts.
                                            If ProdutoTaltaTix.CODIGO > 0 Then

                                                Dim ITMov As New MovEntra
                                                ' Every line from this order item, across all its
                                                ' units and extras, carries the same idvinculo.
                                                ITMov.idvinculo = idvinculo
                                                ITMov.NUMERO = ITENS
                                                ' Line value falls back from the part price to the
                                                ' item price and then to zero. Only amounts above
                                                ' zero are accepted.
                                                If mCdec(RetornaValorFormatado(ITPart.price, False)) > 0 Then
                                                    ITMov.VALOR = mCdec(RetornaValorFormatado(ITPart.price, False))
                                                    ITMov.VALORREAL = ITMov.VALOR
                                                ElseIf mCdec(RetornaValorFormatado(ITMn.price, False)) > 0 Then
                                                    ITMov.VALOR = mCdec(RetornaValorFormatado(ITMn.price, False))
                                                    ITMov.VALORREAL = ITMov.VALOR
                                                Else
                                                    ITMov.VALOR = 0
                                                    ITMov.VALORREAL = 0
                                                End If
                                                ' PRODUTO is the resolved product code, not the
                                                ' platform's external code.
                                                ITMov.PRODUTO = ProdutoTaltaTix.CODIGO
                                                ' Thirds are split as 0.334 for the first flavour of
                                                ' each unit and 0.333 for the others, so the three
                                                ' lines add up to exactly 1.000. EhPrin is reset for
                                                ' every unit, so each pizza gets its own 0.334.
                                                If SHARE = 0.333 Then
                                                    If EhPrin = True Then
                                                        EhPrin = False
                                                        ITMov.QUANT = CDec(0.334)
                                                    Else
                                                        ITMov.QUANT = CDec(0.333)
                                                    End If
                                                Else
                                                    ' The fraction is 1 over the number of parts, not
                                                    ' over the pizza flavours counted above, so
                                                    ' non-pizza parts also take a share. For example, 2
                                                    ' parts give 0.5 and 4 parts give 0.25. With 3
                                                    ' parts, 1/3 falls inside the 0.333–0.334 range and
                                                    ' is replaced below.
                                                    ITMov.QUANT = mCdec(1 / ITMn.parts.Count)
                                                    If ITMov.QUANT >= 0.333 And ITMov.QUANT <= 0.334 Then
                                                        If EhPrin = True Then
                                                            EhPrin = False
                                                            ITMov.QUANT = CDec(0.334)
                                                        Else
                                                            ITMov.QUANT = CDec(0.333)
                                                        End If
                                                    End If
                                                End If
                                                ' Every line copies the header's customer and
                                                ' creation date, so those two must already hold
                                                ' their final values.
                                                ITMov.Aplicacao = "I"
                                                ITMov.CLIENTE = XEntrega.CLIENTE
                                                ITMov.DATAC = XEntrega.DATAC
                                                ITMov.EMPRESA = "1"
                                                ITMov.FUNCIONAR = Operador
                                                ' HORA is read again for each line, so a line can
                                                ' differ from the header's HORA when the minute
                                                ' turns during the conversion.
                                                ITMov.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                ITMov.NomeVended = NomeOperador
                                                ' OBS starts with the part's own note.
                                                ' acceptPartition option text and, later, TObspizza
                                                ' are appended after it.
                                                ITMov.OBS = mCstr(ITPart.obs)
                                                ' The pickup suffix is added when either the OBSCLI
                                                ' text or the RETIRARBALCAO flag marks a pickup
                                                ' order.
                                                If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                    ITMov.OBS += "\Vem Buscar"
                                                End If
                                                ITMov.PROCESSADO = "N"
                                                ITMov.CANCELA = ""
                                                ITMov.CODOBS = ""
                                                ITMov.COMBO = ""
                                                ' ProdutoTaltatix and ProdutoTaltaTix are the same
                                                ' variable because VB names ignore case. The kitchen
                                                ' and print fields therefore come from the product
                                                ' found just above.
                                                ITMov.COZA = mCstr(ProdutoTaltatix.COZINHA)
                                                ITMov.COZB = mCstr(ProdutoTaltatix.COZINHE)
                                                ITMov.COZC = mCstr(ProdutoTaltatix.COZINHI)
                                                ITMov.DEPART = mCstr(ProdutoTaltatix.DEPART)
                                                ITMov.FISCAL = mCstr(ProdutoTaltatix.FISCAL)
                                                ITMov.GRUPO = ""
                                                ITMov.IMPRA = mCstr(ProdutoTaltatix.IMPRESSO)
                                                ITMov.IMPRB = mCstr(ProdutoTaltatix.IMPRESSE)
                                                ITMov.IMPRC = mCstr(ProdutoTaltatix.IMPRESSI)
                                                ' All five print markers start as "X" on every line
                                                ' built in this method.
                                                ITMov.IMPRESSE = "X"
                                                ITMov.IMPRESSO = "X"
                                                ITMov.IMPRESSI = "X"
                                                ITMov.impresseWinVideo = "X"
                                                ITMov.impressoWinVideo = "X"
                                                ITMov.MAIOR = ProdutoTaltatix.Maior
                                                ' The platform's partition price mode overrides the
                                                ' product's MAIOR flag on fractional lines.
                                                ' PROPORTIONAL forces "N" and HIGHEST forces "S".
                                                ' VB's And does not short-circuit, so
                                                ' Ped.priceRules.partitionPriceMode is read for
                                                ' every line. If it is Nothing, an exception ends
                                                ' the conversion in the Catch.
                                                If ITMov.MAIOR = "S" And ITMov.QUANT > 0 And ITMov.QUANT < 1 And Ped.priceRules.partitionPriceMode.ToUpper = "PROPORTIONAL" Then
                                                    ITMov.MAIOR = "N"
                                                End If
                                                ' Whole lines, with QUANT 1 or more, keep the
                                                ' product's MAIOR in both tests. Only fractional
                                                ' lines are forced by the price mode.
                                                If ITMov.MAIOR = "N" And ITMov.QUANT > 0 And ITMov.QUANT < 1 And Ped.priceRules.partitionPriceMode.ToUpper = "HIGHEST" Then
                                                    ITMov.MAIOR = "S"
                                                End If
                                                ' VMaquina, like Operador and NomeOperador, comes
                                                ' from outside this method.
                                                ITMov.MAQUINO = VMaquina
                                                ITMov.NOMEPROD = mCstr(ProdutoTaltatix.NOME)
                                                ITMov.TIPO = "0"
                                                ITMov.WINVIDEO = ""
                                                ITMov.DESCRITIVO = ProdutoTaltatix.NOME
                                                ' This group letter is provisional. The grouping
                                                ' pass after the products loop rewrites INDICEAGRU
                                                ' on every line of this order item.
                                                ITMov.INDICEAGRU = Chr(CODASC)

                                                ' TSubItens holds the extra-product lines of this
                                                ' flavour until the main line has been added.
                                                Dim TSubItens As New List(Of MovEntra)


                                                ' Additional groups come first, then "others", then
                                                ' the edge. Their text is appended to OBS or
                                                ' TObspizza in that order.
                                                If ITPart.customization IsNot Nothing Then
                                                    If ITPart.customization.additionals IsNot Nothing Then
                                                        For Each ADV In ITPart.customization.additionals
                                                            HaAdd = True
                                                            If ADV.options IsNot Nothing Then
                                                                For Each OPT In ADV.options
                                                                    Dim ProdutoTaltatixOpt As New ProdutoTaltatix
                                                                    ' Options whose code has digits and matches a
                                                                    ' product become their own sale lines with QUANT 1.
                                                                    ' They get a value only when the option price is
                                                                    ' above zero, and the pizza price zeroing above sets
                                                                    ' it to zero when a flavour was found.
                                                                    If mCstr(RetornaSomenteNumero(OPT.externalCode)).Trim.Length > 0 Then
                                                                        ' Options are looked up by the digits of their code,
                                                                        ' and their price goes to mCdec without the
                                                                        ' comma/dot rewrite used for part prices.
                                                                        ProdutoTaltatixOpt = ProdutoTaltatixOpt.RetornaProduto(RetornaSomenteNumero(OPT.externalCode), 1, OPT.name, mCdec(OPT.price), "", Nothing, False, False)
                                                                    End If
                                                                    ' When the option code has no digits, no lookup runs
                                                                    ' and the test sees the freshly created instance.
                                                                    If ProdutoTaltatixOpt.CODIGO > 0 Then
                                                                        Dim ITMovOpt As New MovEntra
                                                                        ITMovOpt.idvinculo = idvinculo
                                                                        ITMovOpt.NUMERO = ITENS
                                                                        ' When the option price is not above zero, VALOR and
                                                                        ' VALORREAL are left unassigned on the extra line.
                                                                        If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                            ITMovOpt.VALOR = mCdec(RetornaValorFormatado(OPT.price, False))
                                                                            ITMovOpt.VALORREAL = ITMovOpt.VALOR
                                                                        End If
                                                                        ITMovOpt.PRODUTO = ProdutoTaltatixOpt.CODIGO
                                                                        ' The flavour line was added first, so the group's
                                                                        ' running share is already above zero when this
                                                                        ' QUANT 1 line is grouped. Such an extra adds
                                                                        ' nothing, except after a group has just closed.
                                                                        ITMovOpt.QUANT = 1
                                                                        ITMovOpt.Aplicacao = "I"
                                                                        ITMovOpt.CLIENTE = XEntrega.CLIENTE
                                                                        ITMovOpt.DATAC = XEntrega.DATAC
                                                                        ITMovOpt.EMPRESA = "1"
                                                                        ITMovOpt.FUNCIONAR = Operador
                                                                        ITMovOpt.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                                        ITMovOpt.NomeVended = NomeOperador
                                                                        ' Additional and "others" extra lines start with an
                                                                        ' empty OBS, while edge extra lines start with the
                                                                        ' part's note.
                                                                        ITMovOpt.OBS = ""
                                                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                                            ITMovOpt.OBS += "\Vem Buscar"
                                                                        End If
                                                                        ITMovOpt.PROCESSADO = "N"
                                                                        ' The "X" in CANCELA is a temporary marker for
                                                                        ' extra-product lines. It keeps the observation pass
                                                                        ' after the flavour loop from appending the pizza's
                                                                        ' shared observation to them, and that pass then
                                                                        ' clears it.
                                                                        ITMovOpt.CANCELA = "X"
                                                                        ITMovOpt.CODOBS = ""
                                                                        ITMovOpt.COMBO = ""
                                                                        ITMovOpt.COZA = mCstr(ProdutoTaltatixOpt.COZINHA)
                                                                        ITMovOpt.COZB = mCstr(ProdutoTaltatixOpt.COZINHE)
                                                                        ITMovOpt.COZC = mCstr(ProdutoTaltatixOpt.COZINHI)
                                                                        ITMovOpt.DEPART = mCstr(ProdutoTaltatixOpt.DEPART)
                                                                        ITMovOpt.FISCAL = mCstr(ProdutoTaltatixOpt.FISCAL)
                                                                        ITMovOpt.GRUPO = ""
                                                                        ITMovOpt.IMPRA = mCstr(ProdutoTaltatixOpt.IMPRESSO)
                                                                        ITMovOpt.IMPRB = mCstr(ProdutoTaltatixOpt.IMPRESSE)
                                                                        ITMovOpt.IMPRC = mCstr(ProdutoTaltatixOpt.IMPRESSI)
                                                                        ITMovOpt.IMPRESSE = "X"
                                                                        ITMovOpt.IMPRESSO = "X"
                                                                        ITMovOpt.IMPRESSI = "X"
                                                                        ITMovOpt.impresseWinVideo = "X"
                                                                        ITMovOpt.impressoWinVideo = "X"
                                                                        ' MAIOR ends as "N" on every extra line, whatever
                                                                        ' the product's setting.
                                                                        ITMovOpt.MAIOR = ProdutoTaltaTix.Maior
                                                                        ITMovOpt.MAIOR = "N"
                                                                        ITMovOpt.MAQUINO = VMaquina
                                                                        ITMovOpt.NOMEPROD = mCstr(ProdutoTaltatixOpt.NOME)
                                                                        ITMovOpt.TIPO = "0"
                                                                        ITMovOpt.WINVIDEO = ""
                                                                        ITMovOpt.DESCRITIVO = ProdutoTaltatixOpt.NOME
                                                                        ITMovOpt.INDICEAGRU = Chr(CODASC)
                                                                        TSubItens.Add(ITMovOpt)

                                                                    Else
                                                                        ' An option with no matching product becomes text,
                                                                        ' not a line. With acceptPartition it is written on
                                                                        ' this flavour's own observation. Otherwise it goes
                                                                        ' into TObspizza, which is shared by every flavour
                                                                        ' line of the pizza. Its price, if above zero, is
                                                                        ' added to this line's VALOR in every branch.
                                                                        If mBool(OPT.acceptPartition) Then
                                                                            If HaAdd Then
                                                                                ' The group name is written only before the group's
                                                                                ' first option.
                                                                                ITMov.OBS += "\" + mCstr(ADV.name)
                                                                            End If
                                                                            ITMov.OBS += "\" + mCstr(OPT.name)
                                                                            If OPT.price IsNot Nothing Then
                                                                                If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                    If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                        ' Non-edge option prices are added in full whatever
                                                                                        ' the QUANT. For example, an option of 6 on a half
                                                                                        ' line of 60 gives 66, and 66 × 0.5 = 33.
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    ElseIf ITMov.QUANT >= 1 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    Else
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    End If
                                                                                    ITMov.VALORREAL = ITMov.VALOR
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            If HaAdd Then
                                                                                TObspizza += "\" + mCstr(ADV.name)
                                                                            End If
                                                                            ' Options without acceptPartition go into TObspizza,
                                                                            ' which is added later to every flavour line of this
                                                                            ' unit.
                                                                            TObspizza += "\" + mCstr(OPT.name)
                                                                            If OPT.price IsNot Nothing Then
                                                                                If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                    If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    ElseIf ITMov.QUANT >= 1 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    Else
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    End If
                                                                                    ITMov.VALORREAL = ITMov.VALOR
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    ' HaAdd is cleared after the first option, so the
                                                                    ' group name is written only once before its
                                                                    ' options. For example, group "Extras" with "Bacon"
                                                                    ' and "Milho" gives "\Extras\Bacon\Milho".
                                                                    HaAdd = False
                                                                Next
                                                            End If
                                                        Next
                                                    End If
                                                End If


                                                If ITPart.customization IsNot Nothing Then
                                                    If ITPart.customization.others IsNot Nothing Then
                                                        ' "Others" groups follow exactly the same rules as
                                                        ' additional groups: matched options become extra
                                                        ' lines, and unmatched options become text plus
                                                        ' price.
                                                        For Each ADV In ITPart.customization.others
                                                            HaAdd = True
                                                            If ADV.options IsNot Nothing Then
                                                                For Each OPT In ADV.options
                                                                    Dim ProdutoTaltatixOpt As New ProdutoTaltatix
                                                                    If mCstr(RetornaSomenteNumero(OPT.externalCode)).Trim.Length > 0 Then
                                                                        ProdutoTaltatixOpt = ProdutoTaltatixOpt.RetornaProduto(RetornaSomenteNumero(OPT.externalCode), 1, OPT.name, mCdec(OPT.price), "", Nothing, False, False)
                                                                    End If
                                                                    If ProdutoTaltatixOpt.CODIGO > 0 Then
                                                                        Dim ITMovOpt As New MovEntra
                                                                        ITMovOpt.idvinculo = idvinculo
                                                                        ITMovOpt.NUMERO = ITENS
                                                                        If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                            ITMovOpt.VALOR = mCdec(RetornaValorFormatado(OPT.price, False))
                                                                            ITMovOpt.VALORREAL = ITMovOpt.VALOR
                                                                        End If
                                                                        ITMovOpt.PRODUTO = ProdutoTaltatixOpt.CODIGO
                                                                        ITMovOpt.QUANT = 1
                                                                        ITMovOpt.Aplicacao = "I"
                                                                        ITMovOpt.CLIENTE = XEntrega.CLIENTE
                                                                        ITMovOpt.DATAC = XEntrega.DATAC
                                                                        ITMovOpt.EMPRESA = "1"
                                                                        ITMovOpt.FUNCIONAR = Operador
                                                                        ITMovOpt.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                                        ITMovOpt.NomeVended = NomeOperador
                                                                        ITMovOpt.OBS = ""
                                                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                                            ITMovOpt.OBS += "\Vem Buscar"
                                                                        End If
                                                                        ITMovOpt.PROCESSADO = "N"
                                                                        ITMovOpt.CANCELA = "X"
                                                                        ITMovOpt.CODOBS = ""
                                                                        ITMovOpt.COMBO = ""
                                                                        ITMovOpt.COZA = mCstr(ProdutoTaltatixOpt.COZINHA)
                                                                        ITMovOpt.COZB = mCstr(ProdutoTaltatixOpt.COZINHE)
                                                                        ITMovOpt.COZC = mCstr(ProdutoTaltatixOpt.COZINHI)
                                                                        ITMovOpt.DEPART = mCstr(ProdutoTaltatixOpt.DEPART)
                                                                        ITMovOpt.FISCAL = mCstr(ProdutoTaltatixOpt.FISCAL)
                                                                        ITMovOpt.GRUPO = ""
                                                                        ITMovOpt.IMPRA = mCstr(ProdutoTaltatixOpt.IMPRESSO)
                                                                        ITMovOpt.IMPRB = mCstr(ProdutoTaltatixOpt.IMPRESSE)
                                                                        ITMovOpt.IMPRC = mCstr(ProdutoTaltatixOpt.IMPRESSI)
                                                                        ITMovOpt.IMPRESSE = "X"
                                                                        ITMovOpt.IMPRESSO = "X"
                                                                        ITMovOpt.IMPRESSI = "X"
                                                                        ITMovOpt.impresseWinVideo = "X"
                                                                        ITMovOpt.impressoWinVideo = "X"
                                                                        ITMovOpt.MAIOR = ProdutoTaltaTix.Maior
                                                                        ITMovOpt.MAIOR = "N"
                                                                        ITMovOpt.MAQUINO = VMaquina
                                                                        ITMovOpt.NOMEPROD = mCstr(ProdutoTaltatixOpt.NOME)
                                                                        ITMovOpt.TIPO = "0"
                                                                        ITMovOpt.WINVIDEO = ""
                                                                        ITMovOpt.DESCRITIVO = ProdutoTaltatixOpt.NOME
                                                                        ITMovOpt.INDICEAGRU = Chr(CODASC)
                                                                        TSubItens.Add(ITMovOpt)

                                                                    Else
                                                                        If mBool(OPT.acceptPartition) Then
                                                                            If HaAdd Then
                                                                                ITMov.OBS += "\" + mCstr(ADV.name)
                                                                            End If
                                                                            ITMov.OBS += "\" + mCstr(OPT.name)
                                                                            If OPT.price IsNot Nothing Then
                                                                                If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                    If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    ElseIf ITMov.QUANT >= 1 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    Else
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    End If
                                                                                    ITMov.VALORREAL = ITMov.VALOR
                                                                                End If
                                                                            End If
                                                                        Else
                                                                            If HaAdd Then
                                                                                TObspizza += "\" + mCstr(ADV.name)
                                                                            End If
                                                                            TObspizza += "\" + mCstr(OPT.name)
                                                                            If OPT.price IsNot Nothing Then
                                                                                If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                    If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    ElseIf ITMov.QUANT >= 1 Then
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    Else
                                                                                        ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                    End If
                                                                                    ITMov.VALORREAL = ITMov.VALOR
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    HaAdd = False
                                                                Next
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                                If ITPart.customization IsNot Nothing Then
                                                    If ITPart.customization.edge IsNot Nothing Then
                                                        ' The edge is a single group, so HaAdd is set once
                                                        ' and its name precedes only the first edge option.
                                                        HaAdd = True
                                                        If ITPart.customization.edge.options IsNot Nothing Then
                                                            For Each OPT In ITPart.customization.edge.options
                                                                Dim ProdutoTaltatixOpt As New ProdutoTaltatix
                                                                If mCstr(RetornaSomenteNumero(OPT.externalCode)).Trim.Length > 0 Then
                                                                    ProdutoTaltatixOpt = ProdutoTaltatixOpt.RetornaProduto(RetornaSomenteNumero(OPT.externalCode), 1, OPT.name, mCdec(OPT.price), "", Nothing, False, False)
                                                                End If
                                                                If ProdutoTaltatixOpt.CODIGO > 0 Then
                                                                    Dim ITMovOpt As New MovEntra
                                                                    ITMovOpt.idvinculo = idvinculo
                                                                    ITMovOpt.NUMERO = ITENS
                                                                    If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                        ITMovOpt.VALOR = mCdec(RetornaValorFormatado(OPT.price, False))
                                                                        ITMovOpt.VALORREAL = ITMovOpt.VALOR
                                                                    End If
                                                                    ITMovOpt.PRODUTO = ProdutoTaltatixOpt.CODIGO
                                                                    ITMovOpt.QUANT = 1
                                                                    ITMovOpt.Aplicacao = "I"
                                                                    ITMovOpt.CLIENTE = XEntrega.CLIENTE
                                                                    ITMovOpt.DATAC = XEntrega.DATAC
                                                                    ITMovOpt.EMPRESA = "1"
                                                                    ITMovOpt.FUNCIONAR = Operador
                                                                    ITMovOpt.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                                    ITMovOpt.NomeVended = NomeOperador
                                                                    ' Edge extra lines copy the part's note before the
                                                                    ' pickup suffix.
                                                                    ITMovOpt.OBS = mCstr(ITPart.obs)
                                                                    If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                                        ITMovOpt.OBS += "\Vem Buscar"
                                                                    End If
                                                                    ITMovOpt.PROCESSADO = "N"
                                                                    ITMovOpt.CANCELA = "X"
                                                                    ITMovOpt.CODOBS = ""
                                                                    ITMovOpt.COMBO = ""
                                                                    ITMovOpt.COZA = mCstr(ProdutoTaltatixOpt.COZINHA)
                                                                    ITMovOpt.COZB = mCstr(ProdutoTaltatixOpt.COZINHE)
                                                                    ITMovOpt.COZC = mCstr(ProdutoTaltatixOpt.COZINHI)
                                                                    ITMovOpt.DEPART = mCstr(ProdutoTaltatixOpt.DEPART)
                                                                    ITMovOpt.FISCAL = mCstr(ProdutoTaltatixOpt.FISCAL)
                                                                    ITMovOpt.GRUPO = ""
                                                                    ITMovOpt.IMPRA = mCstr(ProdutoTaltatixOpt.IMPRESSO)
                                                                    ITMovOpt.IMPRB = mCstr(ProdutoTaltatixOpt.IMPRESSE)
                                                                    ITMovOpt.IMPRC = mCstr(ProdutoTaltatixOpt.IMPRESSI)
                                                                    ITMovOpt.IMPRESSE = "X"
                                                                    ITMovOpt.IMPRESSO = "X"
                                                                    ITMovOpt.IMPRESSI = "X"
                                                                    ITMovOpt.impresseWinVideo = "X"
                                                                    ITMovOpt.impressoWinVideo = "X"
                                                                    ITMovOpt.MAIOR = ProdutoTaltaTix.Maior
                                                                    ITMovOpt.MAIOR = "N"
                                                                    ITMovOpt.MAQUINO = VMaquina
                                                                    ITMovOpt.NOMEPROD = mCstr(ProdutoTaltatixOpt.NOME)
                                                                    ITMovOpt.TIPO = "0"
                                                                    ITMovOpt.WINVIDEO = ""
                                                                    ITMovOpt.DESCRITIVO = ProdutoTaltatixOpt.NOME
                                                                    ITMovOpt.INDICEAGRU = Chr(CODASC)
                                                                    TSubItens.Add(ITMovOpt)

                                                                Else
                                                                    If mBool(OPT.acceptPartition) Then
                                                                        If HaAdd Then
                                                                            ' The edge name, rather than an option group name,
                                                                            ' precedes the first edge option.
                                                                            ITMov.OBS += "\" + mCstr(ITPart.customization.edge.name)
                                                                        End If
                                                                        ITMov.OBS += "\" + mCstr(OPT.name)
                                                                        If OPT.price IsNot Nothing Then
                                                                            If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                ' Edge prices are scaled by the fraction. On a
                                                                                ' fractional line the price is divided by QUANT, so
                                                                                ' the line's VALOR × QUANT still includes the full
                                                                                ' edge price. For example, an edge of 10 on a half
                                                                                ' line adds 20. VALOR 60 + 20 = 80, and 80 × 0.5 =
                                                                                ' 40 = 30 + 10. On whole lines the price is
                                                                                ' multiplied by QUANT instead.
                                                                                If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False)) / ITMov.QUANT
                                                                                ElseIf ITMov.QUANT >= 1 Then
                                                                                    ' On a whole line the edge price is multiplied by
                                                                                    ' QUANT. For example, QUANT 1 and an edge of 10 add
                                                                                    ' 10.
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False)) * ITMov.QUANT
                                                                                Else
                                                                                    ' Fractions outside the listed values add the edge
                                                                                    ' price unchanged. For example, 1/6 from six parts
                                                                                    ' is such a fraction.
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                End If
                                                                                ITMov.VALORREAL = ITMov.VALOR
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        If HaAdd Then
                                                                            ' Without acceptPartition, the edge name and option
                                                                            ' go into the text shared by every flavour line of
                                                                            ' the unit.
                                                                            TObspizza += "\" + mCstr(ITPart.customization.edge.name)
                                                                        End If
                                                                        TObspizza += "\" + mCstr(OPT.name)
                                                                        If OPT.price IsNot Nothing Then
                                                                            If mCdec(RetornaValorFormatado(OPT.price, False)) > 0 Then
                                                                                If ITMov.QUANT = 0.5 Or ITMov.QUANT = 0.333 Or ITMov.QUANT = 0.334 Or ITMov.QUANT = 0.25 Or ITMov.QUANT = 0.20 Then
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False)) / ITMov.QUANT
                                                                                ElseIf ITMov.QUANT >= 1 Then
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False)) * ITMov.QUANT
                                                                                Else
                                                                                    ITMov.VALOR += mCdec(RetornaValorFormatado(OPT.price, False))
                                                                                End If
                                                                                ITMov.VALORREAL = ITMov.VALOR
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' Clearing HaAdd after each option keeps the edge
                                                                ' name from being repeated.
                                                                HaAdd = False
                                                            Next
                                                        End If
                                                    End If
                                                End If
                                                ' The main line is added before its extras, so
                                                ' extras always follow their flavour in TMoventra.
                                                ' The grouping pass depends on that order.
                                                TMoventra.Add(ITMov)

                                                ' Extras are appended in the order they were built:
                                                ' additionals, then "others", then edge.
                                                If TSubItens IsNot Nothing AndAlso TSubItens.Count > 0 Then
                                                    For Each ITEXTRAS In TSubItens
                                                        TMoventra.Add(ITEXTRAS)
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If
                                Next

                                ' Appends the shared pizza observation to the main lines of the
                                ' current unit only. Extra lines are told apart by the temporary
                                ' CANCELA value "X". CANCELA is then reset to "" on every line of the
                                ' unit, so "X" never leaves this method.
                                For I2 As Integer = IniUnidade To TMoventra.Count - 1
                                    ' Every line of the unit has the current CODASC letter,
                                    ' because CODASC changes only in the grouping pass.
                                    If TMoventra(I2).INDICEAGRU = Chr(CODASC) And TMoventra(I2).CANCELA <> "X" Then
                                        TMoventra(I2).OBS += TObspizza
                                    End If
                                    TMoventra(I2).CANCELA = ""
                                Next
                            Next
                        ElseIf ITMn.parts.Count > 0 AndAlso mCstr(ITMn.parts(0).externalCode).Length > 0 Then

                            Dim ProdutoTaltatix As New ProdutoTaltatix
                            'SE PARA AO ITEM PRINCIPAL

                            If RetornaSomenteNumero(mCstr(ITMn.parts(0).externalCode)).Length > 0 Then
                                ' This lookup passes the full code, name and rewritten price, the
                                ' same way the multi-part line pass does.
                                ProdutoTaltaTix = ProdutoTaltatix.RetornaProduto(ITMn.parts(0).externalCode, 1, mCstr(ITMn.parts(0).name), mCdec(ITMn.parts(0).price.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)
                                If ProdutoTaltaTix.CODIGO > 0 Then

                                    Dim ITMov As New MovEntra
                                    ITMov.idvinculo = idvinculo
                                    ITMov.NUMERO = ITENS
                                    ' VALOR is the item price as received, with no fallback and no
                                    ' check that it is above zero.
                                    ITMov.VALOR = mCdec(RetornaValorFormatado(ITMn.price, False))
                                    ITMov.VALORREAL = ITMov.VALOR
                                    ITMov.PRODUTO = ProdutoTaltaTix.CODIGO
                                    ' Single-part products keep the platform quantity and item
                                    ' price as they are. Their extras only add text to OBS and
                                    ' amounts to TotInsePizza; no extra lines are created.
                                    ITMov.QUANT = mCdec(RetornaValorFormatado(ITMn.qty, False))
                                    ITMov.Aplicacao = "I"
                                    ITMov.CLIENTE = XEntrega.CLIENTE
                                    ITMov.DATAC = XEntrega.DATAC
                                    ITMov.EMPRESA = "1"
                                    ITMov.FUNCIONAR = Operador
                                    ITMov.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                    ITMov.NomeVended = NomeOperador
                                    ' The pickup suffix is appended before any option text. For
                                    ' example, a note followed by one additional gives "note\Vem
                                    ' Buscar\Extras\Bacon".
                                    ITMov.OBS = mCstr(ITMn.parts(0).obs)
                                    If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                        ITMov.OBS += "\Vem Buscar"
                                    End If
                                    ITMov.PROCESSADO = "N"
                                    ITMov.CANCELA = ""
                                    ITMov.CODOBS = ""
                                    ITMov.COMBO = ""
                                    ITMov.COZA = mCstr(ProdutoTaltatix.COZINHA)
                                    ITMov.COZB = mCstr(ProdutoTaltatix.COZINHE)
                                    ITMov.COZC = mCstr(ProdutoTaltatix.COZINHI)
                                    ITMov.DEPART = mCstr(ProdutoTaltatix.DEPART)
                                    ITMov.FISCAL = mCstr(ProdutoTaltatix.FISCAL)
                                    ITMov.GRUPO = ""
                                    ITMov.IMPRA = mCstr(ProdutoTaltatix.IMPRESSO)
                                    ITMov.IMPRB = mCstr(ProdutoTaltatix.IMPRESSE)
                                    ITMov.IMPRC = mCstr(ProdutoTaltatix.IMPRESSI)
                                    ITMov.IMPRESSE = "X"
                                    ITMov.IMPRESSO = "X"
                                    ITMov.IMPRESSI = "X"
                                    ITMov.impresseWinVideo = "X"
                                    ITMov.impressoWinVideo = "X"
                                    ITMov.MAIOR = ProdutoTaltatix.Maior
                                    ITMov.MAQUINO = VMaquina
                                    ITMov.NOMEPROD = mCstr(ProdutoTaltatix.NOME)
                                    ITMov.TIPO = "0"
                                    ITMov.WINVIDEO = ""
                                    ITMov.DESCRITIVO = ProdutoTaltatix.NOME
                                    ' The letter is provisional here too. In the grouping pass a
                                    ' whole single-part line that starts a group closes it at
                                    ' once, so it gets a letter of its own.
                                    ITMov.INDICEAGRU = Chr(CODASC)


                                    If ITMn.parts(0).customization IsNot Nothing Then
                                        If ITMn.parts(0).customization.additionals IsNot Nothing Then
                                            For Each ADV In ITMn.parts(0).customization.additionals
                                                ' Unlike the multi-part branch, every group name is
                                                ' written, followed by each of its option names.
                                                ITMov.OBS += "\" + mCstr(ADV.name)
                                                If ADV.options IsNot Nothing Then
                                                    For Each OPT In ADV.options
                                                        ITMov.OBS += "\" + OPT.name
                                                        If OPT.price IsNot Nothing Then
                                                            ' Option prices here only accumulate in
                                                            ' TotInsePizza. The line's VALOR stays the item
                                                            ' price.
                                                            TotInsePizza += mCdec(RetornaValorFormatado(OPT.price, False))
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    End If


                                    If ITMn.parts(0).customization IsNot Nothing Then
                                        If ITMn.parts(0).customization.others IsNot Nothing Then
                                            For Each ADV In ITMn.parts(0).customization.others
                                                ITMov.OBS += "\" + mCstr(ADV.name)
                                                If ADV.options IsNot Nothing Then
                                                    For Each OPT In ADV.options
                                                        ITMov.OBS += "\" + OPT.name
                                                        If OPT.price IsNot Nothing Then
                                                            TotInsePizza += mCdec(RetornaValorFormatado(OPT.price, False))
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    End If

                                    If ITMn.parts(0).customization IsNot Nothing Then
                                        If ITMn.parts(0).customization.edge IsNot Nothing Then
                                            ' The edge name is written whenever an edge object
                                            ' exists, even when it has no options.
                                            ITMov.OBS += "\" + mCstr(ITMn.parts(0).customization.edge.name)
                                            If ITMn.parts(0).customization.edge.options IsNot Nothing Then
                                                For Each OPT In ITMn.parts(0).customization.edge.options
                                                    ITMov.OBS += "\" + OPT.name
                                                    If OPT.price IsNot Nothing Then
                                                        TotInsePizza += mCdec(RetornaValorFormatado(OPT.price, False))
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                    ' A single-part product yields exactly one line, with no
                                    ' extra-product lines.
                                    TMoventra.Add(ITMov)
                                End If
                            End If
                        End If
                    Next
                    ' Regroups the lines added since the previous pass (on the first pass, every
                    ' line collected so far) into pizza groups after each order
                    ' item. Lines are walked in order and each takes the current letter; their
                    ' QUANT values are summed, and once the sum reaches 0.96 the next line starts
                    ' a new letter. For example, halves 0.5 + 0.5 = 1.0 close group "A". Thirds
                    ' 0.334 + 0.333 + 0.333 = 1.0 close it as well. The 0.96 threshold, not 1,
                    ' lets a whole pizza close its group even if its fractions sum slightly below
                    ' 1. A whole-quantity line inside an open group, such as an extra, adds
                    ' nothing, so it stays in that group.
                    If TMoventra IsNot Nothing Then
                        Dim SHARE As Double = 0
                        ' Only lines added since the previous pass are regrouped. Earlier items
                        ' keep the letters they already received.
                        For Each ITV In TMoventra.GetRange(IniGrupo, TMoventra.Count - IniGrupo)
                            ITV.INDICEAGRU = Chr(CODASC)
                            ' A line that starts a group always counts, even with QUANT 1 or more.
                            ' The last flavour's extras arrive after its group has closed, so each
                            ' one starts and closes a one-line group with the next letter.
                            If SHARE = 0 Or ITV.QUANT < 1 Then
                                SHARE += ITV.QUANT
                            End If
                            If SHARE >= 0.96 Then
                                CODASC += 1
                                SHARE = 0
                            End If
                        Next
                        ' Moving IniGrupo to the end keeps the next item's pass from touching this
                        ' item's lines.
                        IniGrupo = TMoventra.Count
                    End If
                    ' idvinculo ties together all lines produced from one order item, including
                    ' every unit and extra. It changes only after the item is finished.
                    idvinculo += 1
                Next
            End If
        Catch ex As Exception
        End Try

    End Function

End Class
End Namespace
