' Turns one Uber Eats order (Ped) into a delivery header, written into XEntrega, and sale rows,
' appended to TMoventra; both are passed by reference. The order type picks the branch that fills
' address, total, fee, payment code and discount. Shared fields, the payment text and the customer
' link follow. The customer is looked up by full name and inserted when the lookup returns code 0.
' The cart loop then emits rows: one row for a known product whose modifiers hold no pizza
' flavour, otherwise one row per known modifier product, with flavours splitting the quantity.
Namespace UberEats
''' <summary>
''' Holds the Uber Eats conversion routine; the header and rows it fills also read the shared values
''' Operador, NomeOperador, VMaquina and VErroDesc.
''' </summary>
Public Class Funcoes

    ''' <summary>
    ''' Returns nothing itself; its results are the fields written into XEntrega and the rows added
    ''' to TMoventra. XEntrega must come in already built, because OBS, OBSCLI, cpf and EMAIL are
    ''' read with Trim, IndexOf or Length, and on some paths nothing here assigns them first.
    ''' Amounts arrive as formatted_amount strings and become numbers through RetornaValorFormatado
    ''' and mCdec. Any exception inside is caught and rethrown with VErroDesc appended.
    ''' </summary>
    Public Function RetornaEntregaUberEats(Ped As Order, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra))

        ' Fin receives the payment code from PegaCodigoFinalizadora and becomes the prefix of
        ' FORMA; FINNFE goes into that same call and ends up in FORMACARTAO.
        Dim Fin As String = ""
        Dim FINNFE As String = ""


        Dim Fone As String = ""
        ' VaPAGO starts False and is handed to PegaCodigoFinalizadora; SITUACAOPGTO becomes "S"
        ' only when it is True at the end.
        Dim VaPAGO As Boolean = False
        ' DescontoItens is passed to the payment lookup for non-pickup orders; only a positive
        ' value left there becomes XEntrega.DESCONTO.
        Dim DescontoItens As Double = 0

        Try

            'UBER EATS
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "UberEats"
            ' TipoDelivery keeps the raw order type; the same string drives every branch below and
            ' also RETIRARBALCAO.
            XEntrega.TipoDelivery = mCstr(Ped.type)

            ' TROCO stays 0 unless a cash amount due is found; a non-zero TROCO later switches how
            ' FORMA is built.
            XEntrega.TROCO = 0

            '''' ************************* Valores ******************************************************
            If Ped.payment.charges.sub_total IsNot Nothing Then
                ' The formatted amount is normalised by RetornaValorFormatado, trimmed, then
                ' converted by mCdec; a missing sub_total gives 0.
                XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(Ped.payment.charges.sub_total.formatted_amount.ToString, False).Trim)
            Else
                XEntrega.SUBTOTAL = 0
            End If

            '''' ************************* Valores ******************************************************
            XEntrega.TARIFA = 0

            '''' ************************* Dados de Entrega *********************************************
            XEntrega.TIPO = "0"

            '''' ********************************** Define Tipo de Delivery ************************************
            '''' Avalia o formato que o cliente enviou
            If mCstr(Ped.type) <> "PICK_UP" Then

                ' Uber carries the order, so no customer address is kept: BAIRRO holds the store
                ' id and name, and Endereco holds the Uber order id and the external reference id,
                ' joined by "   -   ".
                If mCstr(Ped.type) = "DELIVERY_BY_UBER" Then
                    '''' ********************************** Tipo Delivery pela Uber ************************************

                    'Grava o local do Restaurante que que o Cliente pediu
                    XEntrega.BAIRRO = " Loja: " & mCstr(Ped.Store.id) & "   -   " & mCstr(Ped.Store.name)
                    XEntrega.Cidade = ""
                    XEntrega.Endereco = "Entrega por UberEats " & Ped.id & "   -   " & Ped.external_reference_id
                    XEntrega.OBSCLI = ""
                    XEntrega.UF = ""
                    XEntrega.CEP = ""
                    XEntrega.FONE = ""

                    If Ped.payment.charges.total IsNot Nothing Then
                        XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.ToString, False).Trim)
                    Else
                        XEntrega.TOTAL = 0
                    End If
                    ' TARIFA is only overwritten when total_fee exists; otherwise the 0 set above
                    ' stays.
                    If Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.total_fee IsNot Nothing Then
                        XEntrega.TARIFA = mCdec(RetornaValorFormatado(Ped.payment.charges.total_fee.formatted_amount.Trim, False))
                    End If
                ElseIf mCstr(Ped.type) = "DELIVERY_BY_RESTAURANT" AndAlso mCstr(Ped.eater.delivery.location.google_place_id).Length > 0 AndAlso Ped.eater.delivery.location IsNot Nothing AndAlso mCstr(Ped.eater.delivery.location.type).ToUpper = "GOOGLE_PLACE" Then

                    ' Restaurant delivery with a Google place id whose location type is
                    ' GOOGLE_PLACE: the address comes from the place lookup. A place id with any
                    ' other location type matches neither this case nor the empty-id case below,
                    ' so no address is written for it.
                    If Ped.payment.charges.total IsNot Nothing Then
                        XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.ToString, False).Trim)
                    Else
                        XEntrega.TOTAL = 0
                    End If
                    If Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.total_fee IsNot Nothing Then
                        XEntrega.TARIFA = mCdec(RetornaValorFormatado(Ped.payment.charges.total_fee.formatted_amount.Trim, False))

                    End If

                    Dim PegaEndereco As Integracao.GoogleAPILocalizacao.Endereco = New GoogleAPILocalizacao.Endereco


                    ' PegaEnderecoGoogleAPI resolves the place id. When it returns Nothing, every
                    ' address, note and phone field keeps its incoming value, while TOTAL and
                    ' TARIFA are already set above.
                    PegaEndereco = PegaEnderecoGoogleAPI(Ped.eater.delivery.location.google_place_id)


                    If Not PegaEndereco Is Nothing Then
                        XEntrega.BAIRRO = mCstr(PegaEndereco.Bairro)
                        XEntrega.Cidade = mCstr(PegaEndereco.Cidade)
                        ' Endereco joins street and number with " -  "; the unit number goes to
                        ' Complement, not into Endereco.
                        XEntrega.Endereco = mCstr(PegaEndereco.Rua).Trim & " -  " & mCstr(PegaEndereco.Numero).Trim
                        XEntrega.Complement = Ped.eater.delivery.location.unit_number
                        XEntrega.OBSCLI = mCstr(Ped.eater.delivery.notes)
                        XEntrega.UF = mCstr(PegaEndereco.UF)
                        XEntrega.CEP = mCstr(PegaEndereco.CEP)
                        XEntrega.FONE = mCstr(Ped.eater.phone)
                    End If

                ElseIf mCstr(Ped.type) = "DELIVERY_BY_RESTAURANT" AndAlso mCstr(Ped.eater.delivery.location.google_place_id).Length = 0 Then
                    ' With no place id, the address comes from the free-text street_address,
                    ' prefixed by the location type and followed by " - " and the unit number.
                    ' BAIRRO, Cidade, CEP and UF stay empty because no structured parts are
                    ' available.
                    XEntrega.BAIRRO = ""
                    XEntrega.Cidade = ""
                    XEntrega.Endereco = mCstr(Ped.eater.delivery.location.type) & " " & mCstr(Ped.eater.delivery.location.street_address) & " - " & mCstr(Ped.eater.delivery.location.unit_number)
                    XEntrega.OBSCLI = mCstr(Ped.eater.delivery.notes)
                    XEntrega.CEP = ""
                    XEntrega.UF = ""
                    XEntrega.FONE = mCstr(Ped.eater.phone)

                    If Ped.payment.charges.total IsNot Nothing Then
                        XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.ToString, False).Trim)
                    Else
                        XEntrega.TOTAL = 0
                    End If
                    If Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.total_fee IsNot Nothing Then
                        XEntrega.TARIFA = mCdec(RetornaValorFormatado(Ped.payment.charges.total_fee.formatted_amount.Trim, False))
                    End If
                End If
                ' Fin and DescontoItens are reset before the payment lookup, so every delivery
                ' branch above reaches it from the same state.
                Fin = ""
                DescontoItens = 0
                '''' *********************** Dados do Pagamento ***************************************************
                'Grava Formas de Pagamento

                'outro, cash
                If Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.cash_amount_due IsNot Nothing AndAlso (mCdec(Ped.payment.charges.cash_amount_due.formatted_amount.Replace("R$", "").Replace(".", ",").Trim)) > 0 Then
                    ' Cash wins when cash_amount_due parses above 0; that test strips "R$" and
                    ' swaps "." for ",". The code is then looked up for "DINHEIRO", and the same
                    ' amount becomes TROCO, so 80,00 due gives TROCO 80.
                    Fin = PegaCodigoFinalizadora("DINHEIRO", FINNFE, "UberEats", mCdec(RetornaValorFormatado(Ped.payment.charges.cash_amount_due.formatted_amount.Trim, False)), DescontoItens, False, "", "", "", False)
                    XEntrega.TROCO = mCdec(RetornaValorFormatado(Ped.payment.charges.cash_amount_due.formatted_amount.Trim, False))

                ElseIf Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.total IsNot Nothing Then
                    ' Without cash, the larger of total and sub_total chooses the currency code
                    ' and amount passed to the lookup. Total 55,00 against sub_total 50,00 uses
                    ' total; total 45,00 against 50,00 uses sub_total.
                    If (mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.Trim, False)) >= mCdec(RetornaValorFormatado(Ped.payment.charges.sub_total.formatted_amount.Trim, False))) Then
                        Fin = PegaCodigoFinalizadora(mCstr(Ped.payment.charges.total.currency_code), FINNFE, "UberEats", mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.Trim, False)), DescontoItens, VaPAGO, "", "", "", False)
                    Else
                        Fin = PegaCodigoFinalizadora(mCstr(Ped.payment.charges.sub_total.currency_code), FINNFE, "UberEats", mCdec(RetornaValorFormatado(Ped.payment.charges.sub_total.formatted_amount.Trim, False)), DescontoItens, VaPAGO, "", "", "", False)
                    End If
                End If

                ' Only a positive discount left after the lookup is stored; zero or negative
                ' becomes 0.
                If DescontoItens > 0 Then
                    XEntrega.DESCONTO = DescontoItens
                Else
                    XEntrega.DESCONTO = 0
                End If

            ElseIf mCstr(Ped.type) = "PICK_UP" Then
                '''' ********************************** Tipo Vem Buscar ************************************
                '''' *********************** Dados do Cliente ************************************************
                XEntrega.BAIRRO = ""
                ' Pickup keeps no address, and "Vem Buscar" in OBSCLI and OBS is what later
                ' appends "\Vem Buscar" to every row's OBS.
                XEntrega.Cidade = ""
                XEntrega.Endereco = ""
                XEntrega.OBSCLI = "Vem Buscar"
                Fin = "01"
                XEntrega.TARIFA = 0
                XEntrega.TROCO = 0
                XEntrega.OBS = "Vem Buscar"
                Fin = ""

                '''' *********************** Valores ******************************************************
                If Ped.payment.charges.total IsNot Nothing Then
                    XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.ToString, False).Trim)
                Else
                    XEntrega.TOTAL = 0
                End If

                ' total_fee is read here, but TARIFA is set back to 0 at the end of this branch,
                ' so a pickup order always leaves with TARIFA 0.
                If Ped.payment.charges.total_fee IsNot Nothing Then
                    XEntrega.TARIFA = mCdec(RetornaValorFormatado(Ped.payment.charges.total_fee.formatted_amount.Trim, False))
                Else
                    XEntrega.TARIFA = 0
                End If

                ' DESCONTO_VI plays the role DescontoItens plays for deliveries and starts at 0
                ' for this order.
                Dim DESCONTO_VI As Double = 0
                '''' *********************** Dados do Pagamento ***************************************************
                'Grava Formas de Pagamento

                'outro, cash
                If Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.cash_amount_due IsNot Nothing AndAlso (mCdec(Ped.payment.charges.cash_amount_due.formatted_amount.Replace("R$", "").Replace(".", ",").Trim)) > 0 Then
                    ' Same cash rule as for deliveries. Without cash, pickup always uses total and
                    ' does not compare it with sub_total.
                    Fin = PegaCodigoFinalizadora("DINHEIRO", FINNFE, "UberEats", mCdec(RetornaValorFormatado(Ped.payment.charges.cash_amount_due.formatted_amount.Trim, False)), DESCONTO_VI, False, "", "", "", False)
                    XEntrega.TROCO = mCdec(RetornaValorFormatado(Ped.payment.charges.cash_amount_due.formatted_amount.Trim, False))

                ElseIf Ped.payment IsNot Nothing AndAlso Ped.payment.charges IsNot Nothing AndAlso Ped.payment.charges.total IsNot Nothing Then
                    Fin = PegaCodigoFinalizadora(mCstr(Ped.payment.charges.total.currency_code), FINNFE, "UberEats", mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.Trim, False)), DESCONTO_VI, VaPAGO, "", "", "", False)
                End If

                If DESCONTO_VI > 0 Then
                    XEntrega.DESCONTO = DESCONTO_VI
                Else
                    XEntrega.DESCONTO = 0
                End If

                XEntrega.TARIFA = 0
            End If

            ' Special instructions are appended to OBS after a backslash. Line feeds become "\"
            ' before carriage returns do, so a CR LF pair turns into two backslashes: "sem gelo"
            ' CR LF "bem passado" ends as "sem gelo\\bem passado".
            If mCstr(Ped.cart.special_instructions).Trim.Length > 0 Then
                ' For non-pickup orders OBS is whatever the record held on entry, so it must not
                ' be Nothing here.
                If XEntrega.OBS.Trim.Length > 0 Then
                    XEntrega.OBS = XEntrega.OBS & "\" & Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                Else
                    XEntrega.OBS = Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                End If
            End If
            XEntrega.BAIXA = "N"
            ' CELULAR is phone_code, two spaces, then phone.
            XEntrega.CELULAR = mCstr(Ped.eater.phone_code) & "  " & mCstr(Ped.eater.phone)
            ' Both dates are today's date with no time part; no timestamp from the order is read.
            XEntrega.DATAC = Now.Date
            XEntrega.DATAENTREGA = Now.Date
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"

            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador

            ' HORA keeps the first five characters of the time of day, so 14:05:33.1234567 becomes
            ' "14:05".
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0

            XEntrega.NOMCLIENTE = mCstr(Ped.eater.first_name) & " " & mCstr(Ped.eater.last_name)
            XEntrega.Nome = mCstr(Ped.eater.first_name) & " " & mCstr(Ped.eater.last_name)
            ' With cash, FORMA is Fin followed by TROCO, formatted with two decimals and
            ' right-aligned in 8 characters. Fin "01" with 100 formatted as "100,00" gives "01
            ' 100,00". A formatted value longer than 8 characters loses its leftmost characters.
            If XEntrega.TROCO > 0 Then
                XEntrega.FORMA = Fin & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2, , , ), 8)
            Else
                ' Without cash, the same larger-of total and sub_total rule picks the amount. It
                ' is padded the same way but converted with Trim instead of FormatNumber, so two
                ' decimals are not forced. A missing total leaves FORMA empty.
                If Ped.payment.charges.total IsNot Nothing Then
                    If (mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.Trim, False)) >= mCdec(RetornaValorFormatado(Ped.payment.charges.sub_total.formatted_amount.Trim, False))) Then
                        XEntrega.FORMA = Fin & Right(Space(6) & Trim(mCdec(RetornaValorFormatado(Ped.payment.charges.total.formatted_amount.Trim, False))), 8)
                    Else
                        XEntrega.FORMA = Fin & Right(Space(6) & Trim(mCdec(RetornaValorFormatado(Ped.payment.charges.sub_total.formatted_amount.Trim, False))), 8)
                    End If

                Else
                    XEntrega.FORMA = ""
                End If

            End If
            ' FORMACARTAO takes whatever FINNFE holds after the payment lookup; it starts empty.
            XEntrega.FORMACARTAO = FINNFE
            XEntrega.PorcentTaxa = 0
            ' RETIRARBALCAO "S" for PICK_UP is one of the two triggers for the "\Vem Buscar" row
            ' note.
            XEntrega.RETIRARBALCAO = IIf(mCstr(Ped.type) = "PICK_UP", "S", "N")
            XEntrega.SitCancela = ""
            XEntrega.SITUACAOPGTO = IIf(VaPAGO = True, "S", "N")
            XEntrega.NumeroPedidoDelivery = mCstr(Ped.id)

            Dim DadosCliente As String
            DadosCliente = ""
            ' cpf and EMAIL are read as they came in with XEntrega, since nothing above assigns
            ' them, so both must hold strings.
            If XEntrega.cpf.Length > 0 Then
                DadosCliente = XEntrega.cpf
            Else
                If XEntrega.EMAIL.Length > 0 Then
                    DadosCliente = XEntrega.EMAIL
                End If

            End If

            Dim oClientes As New Clientes

            ' The customer is searched only by the trimmed "first last" name, given as the ninth
            ' argument; the returned Clientes is checked by its CODIGO next.
            oClientes = oClientes.RetornaCliente(0, 0, 0, 0, "", "", "", 0, Ped.eater.first_name.Trim & " " & Ped.eater.last_name.Trim, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

            ' A CODIGO of 0 is taken as no match. A new customer is then built from the delivery
            ' fields just filled, with empty CPF and EMAIL and the full name as IdClienteUberEats.
            If mCint(oClientes.CODIGO, 0) = 0 Then
                'insert os dados do cliente
                oClientes.BAIRRO = XEntrega.BAIRRO
                oClientes.CELULAR = XEntrega.CELULAR
                oClientes.CEP = XEntrega.CEP
                oClientes.CIDADE = XEntrega.Cidade
                oClientes.CPF = ""
                oClientes.EMAIL = ""
                oClientes.ENDER = XEntrega.Endereco
                oClientes.ENDERENT = XEntrega.Endereco
                oClientes.ESTADO = XEntrega.UF
                oClientes.FIDELIZACAO = 0
                oClientes.FIDELIZADO = "N"
                oClientes.IdClienteUberEats = mCstr(Ped.eater.first_name.Trim & " " & Ped.eater.last_name.Trim)
                oClientes.FONE = XEntrega.FONE
                oClientes.NOME = XEntrega.NOMCLIENTE
                oClientes.OBSCLI = XEntrega.OBSCLI
                oClientes.RG = ""
                oClientes.SITUACAO = "A"
                ' InsereCliente returns the new code, and only a positive code is written to
                ' CLIENTE. Otherwise CLIENTE keeps its incoming value, and every row below copies
                ' it.
                Dim CodigoCli As Long = oClientes.InsereCliente(oClientes, 0, 0, 0, 0, oClientes.CPF, "", Ped.eater.first_name.Trim & " " & Ped.eater.last_name.Trim, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                If CodigoCli > 0 Then
                    XEntrega.CLIENTE = CodigoCli
                End If
            Else
                ' An existing customer supplies both the code and the CPF stored on the delivery.
                XEntrega.CLIENTE = oClientes.CODIGO
                XEntrega.cpf = oClientes.CPF
            End If

            ' IDVINCU numbers the cart items from 1. It is copied to the item, its modifier groups
            ' and every row it produces, linking those rows to one cart line.
            Dim IDVINCU As Integer = 1
            ' IDAGRUP is the character code of "A" (65) and is not changed in the loop, so every
            ' row's INDICEAGRU is "A".
            Dim IDAGRUP As Integer = Asc("A")
            ' IDOBS starts at 0; it is written to each row's NUMERO and decides the 1/3 quantity
            ' below.
            Dim IDOBS As Integer = 0

            Dim ListaMixProduto2 As New List(Of String)
            ' VobsGravar stays 0 and is stored in each row's VALOBS.
            Dim VobsGravar As Double = 0

            If Not Ped.cart.items Is Nothing Then

                For Each itens As item In Ped.cart.items

                    itens.IdVinculo = IDVINCU


                    Dim PizzaQuantidade As Double = 0
                    Dim VaQuantidade As Integer = 0

                    ' First pass: counts the selected modifier items whose external_data contains
                    ' digits and whose product's Vinculo is "PIZZAS". Each such item is tagged
                    ' with vinculo "PIZZAS" for the second pass, and the count decides the row
                    ' layout below.
                    If Not itens.selected_modifier_groups Is Nothing Then
                        'aqui é para dizer a quantidade
                        For Each selected_modifier_groups As ModifierGroup In itens.selected_modifier_groups
                            If Not selected_modifier_groups.selected_items Is Nothing AndAlso selected_modifier_groups.selected_items.Count > 0 Then
                                For Each selected_item As item In selected_modifier_groups.selected_items
                                    selected_modifier_groups.IdVinculo = IDVINCU

                                    Dim tProd As New ProdutoTaltatix

                                    ' Only the digits of external_data are used as the product
                                    ' code; with no digits the lookup is skipped and the item
                                    ' cannot count.
                                    If RetornaSomenteNumero(selected_item.external_data).Length > 0 Then
                                        tProd = tProd.RetornaProduto(RetornaSomenteNumero(selected_item.external_data), 1, "", 0, "FORM1", Nothing, False, False)
                                    End If
                                    If RetornaSomenteNumero(selected_item.external_data).Length > 0 AndAlso tProd.CODIGO > 0 AndAlso tProd.Vinculo.ToUpper = "PIZZAS" Then
                                        VaQuantidade += 1
                                        selected_item.vinculo = "PIZZAS"
                                    End If
                                Next
                            End If

                        Next
                    End If
                    ' The flavour count becomes each flavour row's share of one pizza: 2 flavours
                    ' give 0.5, 3 give 0.333 and 6 give 0.167. A count of 0 or above 6 leaves
                    ' PizzaQuantidade at 0, which sends modifier rows through the title-fraction
                    ' rules instead.
                    If VaQuantidade = 1 Then
                        PizzaQuantidade = 1
                    ElseIf VaQuantidade = 2 Then
                        PizzaQuantidade = 0.5
                    ElseIf VaQuantidade = 3 Then
                        PizzaQuantidade = 0.333
                    ElseIf VaQuantidade = 4 Then
                        PizzaQuantidade = 0.25
                    ElseIf VaQuantidade = 5 Then
                        PizzaQuantidade = 0.2
                    ElseIf VaQuantidade = 6 Then
                        PizzaQuantidade = 0.167
                    End If

                    ' The cart item's own product is looked up the same way, by the digits of its
                    ' external_data.
                    Dim tProdItem As New ProdutoTaltatix
                    If RetornaSomenteNumero(itens.external_data).Length > 0 Then
                        tProdItem = tProdItem.RetornaProduto(RetornaSomenteNumero(itens.external_data), 1, "", 0, "", Nothing, False, False)
                    End If
                    ' One row stands for the item itself when its product exists and none of its
                    ' modifiers is a pizza flavour; the modifiers then only add text to OBS. In
                    ' every other case the Else branch emits rows for the modifiers instead.
                    If tProdItem.CODIGO > 0 And VaQuantidade = 0 Then
                        Dim IT As New MovEntra
                        IT.idvinculo = IDVINCU
                        IT.NUMERO = IDOBS

                        ' This row is priced at the unit price, with QUANT set to the cart
                        ' quantity.
                        IT.VALOR = mCdec(RetornaValorFormatado(itens.price.unit_price.formatted_amount.Trim, False))

                        IT.VALORREAL = mCdec(RetornaValorFormatado(itens.price.unit_price.formatted_amount.Trim, False))
                        IT.PRODUTO = CLng(itens.external_data)

                        IT.QUANT = mCdec(RetornaValorFormatado(CStr(itens.quantity), False))
                        IT.Aplicacao = "I"
                        IT.CLIENTE = XEntrega.CLIENTE
                        IT.DATAC = XEntrega.DATAC
                        IT.EMPRESA = "1"
                        IT.FUNCIONAR = Operador

                        IT.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        IT.NomeVended = NomeOperador

                        IT.OBS = ""

                        ' OBS collects the modifier tree as backslash-separated text. Each group
                        ' title comes first, then each chosen item as quantity, a space and its
                        ' title. Nested group titles, removed items and nested choices follow,
                        ' with the quantity written directly before the title. A group "Bebida"
                        ' with 2 of "Suco" gives "\Bebida\2 Suco".
                        If Not itens.selected_modifier_groups Is Nothing AndAlso itens.selected_modifier_groups.Count > 0 Then
                            For Each selected_modifier_groups_ As ModifierGroup In itens.selected_modifier_groups
                                If selected_modifier_groups_.title.Trim.Length > 0 Then
                                    IT.OBS = IT.OBS & "\" & selected_modifier_groups_.title.Trim
                                End If
                                If Not selected_modifier_groups_.selected_items Is Nothing AndAlso selected_modifier_groups_.selected_items.Count > 0 Then
                                    For Each selectedItem As item In selected_modifier_groups_.selected_items
                                        If selectedItem.title.Trim.Length > 0 Then
                                            IT.OBS = IT.OBS & "\" & selectedItem.quantity.ToString.Trim & " " & selectedItem.title
                                        End If

                                        If Not selectedItem.selected_modifier_groups Is Nothing AndAlso selectedItem.selected_modifier_groups.Count > 0 Then
                                            For Each selected_modifier_groups_unico As ModifierGroup In selectedItem.selected_modifier_groups
                                                If selected_modifier_groups_unico.title.Trim.Length > 0 Then
                                                    IT.OBS = IT.OBS & "\" & selected_modifier_groups_unico.title
                                                End If

                                                If Not selected_modifier_groups_unico.removed_items Is Nothing AndAlso selected_modifier_groups_unico.removed_items.Count > 0 Then
                                                    For Each removed_item As item In selected_modifier_groups_unico.removed_items
                                                        If removed_item.title.Trim.Length > 0 Then
                                                            IT.OBS = IT.OBS & "\" & removed_item.quantity.ToString.Trim & removed_item.title
                                                        End If
                                                    Next
                                                End If

                                                If Not selected_modifier_groups_unico.selected_items Is Nothing AndAlso selected_modifier_groups_unico.selected_items.Count > 0 Then
                                                    For Each selected_items_unico As item In selected_modifier_groups_unico.selected_items
                                                        If selected_items_unico.title.Trim.Length > 0 Then
                                                            IT.OBS = IT.OBS & "\" & selected_items_unico.quantity.ToString.Trim & selected_items_unico.title
                                                        End If
                                                    Next
                                                End If

                                            Next
                                        End If

                                    Next
                                End If
                            Next
                        End If

                        ' Pickup orders add "\Vem Buscar" to every row's OBS; either OBSCLI or
                        ' RETIRARBALCAO triggers it.
                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                            'Pedido para ser retirado no Balcão
                            If IT.OBS.Trim.Length > 0 Then
                                IT.OBS = IT.OBS & "\Vem Buscar"
                            Else
                                IT.OBS = "\Vem Buscar"
                            End If
                        End If

                        ' The order-wide special instructions are repeated on every row, flattened
                        ' the same way as in XEntrega.OBS.
                        If mCstr(Ped.cart.special_instructions).Trim.Length > 0 Then
                            If IT.OBS.Trim.Length > 0 Then
                                IT.OBS = IT.OBS & "\" & Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                            Else
                                IT.OBS = Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                            End If
                        End If


                        ' The row starts with PROCESSADO "N". COZA to COZC copy the product's
                        ' COZINHA, COZINHE and COZINHI, and IMPRA to IMPRC copy IMPRESSO, IMPRESSE
                        ' and IMPRESSI. The row's own IMPRESSE, IMPRESSO, IMPRESSI and the two
                        ' WinVideo flags are all set to "X".
                        IT.PROCESSADO = "N"
                        IT.CANCELA = ""
                        IT.CODOBS = ""
                        IT.COMBO = ""
                        IT.COZA = mCstr(tProdItem.COZINHA)
                        IT.COZB = mCstr(tProdItem.COZINHE)
                        IT.COZC = mCstr(tProdItem.COZINHI)
                        IT.DEPART = mCstr(tProdItem.DEPART)
                        IT.FISCAL = mCstr(tProdItem.FISCAL)
                        IT.GRUPO = ""
                        IT.IMPRA = mCstr(tProdItem.IMPRESSO)
                        IT.IMPRB = mCstr(tProdItem.IMPRESSE)
                        IT.IMPRC = mCstr(tProdItem.IMPRESSI)
                        IT.IMPRESSE = "X"
                        IT.IMPRESSO = "X"
                        IT.IMPRESSI = "X"
                        IT.impresseWinVideo = "X"
                        IT.impressoWinVideo = "X"

                        ' This single-item row always ends with MAIOR "N", whatever the product
                        ' holds.
                        IT.MAIOR = tProdItem.Maior
                        IT.MAIOR = "N"
                        IT.MAQUINO = VMaquina
                        IT.NOMEPROD = mCstr(tProdItem.NOME)
                        IT.TIPO = "0"
                        IT.WINVIDEO = ""

                        IT.DESCRITIVO = tProdItem.NOME
                        IT.INDICEAGRU = Chr(IDAGRUP)
                        IT.VALOBS = VobsGravar

                        ' Rows are only appended; TMoventra is not cleared here, so anything
                        ' already in the list stays ahead of them.
                        TMoventra.Add(IT)

                    Else

                        ' Modifier rows: each selected item of each top-level group whose product
                        ' is found becomes its own row with that product's code. Items whose
                        ' product is not found add nothing, not even text, and an item with no
                        ' known modifier products produces no row at all.
                        If Not itens.selected_modifier_groups Is Nothing AndAlso itens.selected_modifier_groups.Count > 0 Then

                            For Each grupoModificador As ModifierGroup In itens.selected_modifier_groups
                                If Not grupoModificador.selected_items Is Nothing AndAlso grupoModificador.selected_items.Count > 0 Then

                                    For Each selected_items As item In grupoModificador.selected_items
                                        Dim tProdMix As New ProdutoTaltatix

                                        If RetornaSomenteNumero(selected_items.external_data).Length > 0 Then
                                            tProdMix = tProdMix.RetornaProduto(RetornaSomenteNumero(selected_items.external_data), 1, "", 0, "", Nothing, False, False)
                                        End If

                                        If RetornaSomenteNumero(selected_items.external_data).Length > 0 AndAlso tProdMix.CODIGO > 0 Then

                                            Dim IT As New MovEntra

                                            IT.idvinculo = IDVINCU
                                            IT.NUMERO = IDOBS
                                            IT.PRODUTO = tProdMix.CODIGO
                                            IT.MAIOR = tProdMix.Maior
                                            ' Pizza case: flavour rows get their share and carry
                                            ' the whole item's total_price, so two flavours of a
                                            ' 60,00 pizza become two rows with QUANT 0.5 and VALOR
                                            ' 60,00. The other modifiers keep their own quantity
                                            ' with VALOR 0.
                                            If PizzaQuantidade > 0 Then

                                                If selected_items.vinculo = "PIZZAS" Then
                                                    IT.QUANT = PizzaQuantidade
                                                    IT.VALOR = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))

                                                    IT.VALORREAL = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))

                                                Else
                                                    IT.QUANT = mCdec(RetornaValorFormatado(CStr(selected_items.quantity), False))

                                                    IT.VALOR = 0
                                                    IT.VALORREAL = 0
                                                End If
                                            Else

                                                ' No flavour split: QUANT starts as the cart item's
                                                ' quantity and may be replaced by a fraction read
                                                ' from the title.
                                                IT.QUANT = itens.quantity


                                                ' A title starting with 1/2, 1/3, 1/4, 1/5 or 3/4
                                                ' takes the whole item's total as VALOR and that
                                                ' fraction as QUANT; "1/4 ..." on a 48,00 item gives
                                                ' QUANT 0.25 and VALOR 48,00.
                                                If Mid(mCstr(selected_items.title), 1, 3) = "1/2" Or Mid(mCstr(selected_items.title), 1, 3) = "1/3" Or Mid(mCstr(selected_items.title), 1, 3) = "1/4" Or Mid(mCstr(selected_items.title), 1, 3) = "1/5" Or Mid(mCstr(selected_items.title), 1, 3) = "3/4" Then

                                                    IT.VALOR = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))
                                                    IT.VALORREAL = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))

                                                    If Mid(selected_items.title, 1, 3) = "1/2" Then
                                                        IT.QUANT = 0.5
                                                    ElseIf Mid(selected_items.title, 1, 3) = "1/3" Then
                                                        ' For 1/3 the row gets 0.334 when IDOBS is 1 and
                                                        ' 0.333 otherwise.
                                                        If IDOBS = 1 Then
                                                            IT.QUANT = 0.334
                                                        Else
                                                            IT.QUANT = 0.333
                                                        End If

                                                    ElseIf Mid(selected_items.title, 1, 3) = "1/4" Then
                                                        IT.QUANT = 0.25
                                                    ElseIf Mid(selected_items.title, 1, 3) = "1/5" Then
                                                        IT.QUANT = 0.2
                                                    ElseIf Mid(selected_items.title, 1, 3) = "3/4" Then
                                                        IT.QUANT = 0.75
                                                    End If

                                                Else
                                                    ' Otherwise the modifier's own total_price is used,
                                                    ' except when it parses to 0 while the item's total
                                                    ' is positive; then the item's total is used. This
                                                    ' test strips "R$" and parses directly with mCdec,
                                                    ' while the assignments go through
                                                    ' RetornaValorFormatado.
                                                    If mCdec(selected_items.price.total_price.formatted_amount.Replace("R$", "").Trim) = 0 And mCdec(itens.price.total_price.formatted_amount.Replace("R$", "").Trim) > 0 Then
                                                        IT.VALOR = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))
                                                        IT.VALORREAL = mCdec(RetornaValorFormatado(itens.price.total_price.formatted_amount.Trim, False))
                                                    Else
                                                        IT.VALOR = mCdec(RetornaValorFormatado(selected_items.price.total_price.formatted_amount.Trim, False))
                                                        IT.VALORREAL = mCdec(RetornaValorFormatado(selected_items.price.total_price.formatted_amount.Trim, False))
                                                    End If


                                                    ' MAIOR comes from the product and is forced to "N"
                                                    ' when QUANT is 1 or more, or 0. It can stay "S"
                                                    ' only for a quantity strictly between 0 and 1; the
                                                    ' fraction and pizza paths keep the product's MAIOR
                                                    ' set above.
                                                    IT.MAIOR = mCstr(tProdMix.Maior)

                                                    If IT.MAIOR = "S" And (IT.QUANT >= 1 Or IT.QUANT = 0) Then
                                                        IT.MAIOR = "N"
                                                    End If
                                                End If

                                            End If

                                            IT.Aplicacao = "I"
                                            IT.CLIENTE = XEntrega.CLIENTE
                                            IT.DATAC = XEntrega.DATAC
                                            IT.EMPRESA = "1"
                                            IT.FUNCIONAR = Operador

                                            IT.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            IT.NomeVended = NomeOperador

                                            IT.OBS = ""

                                            ' This row's OBS describes only the chosen item's own
                                            ' nested groups: their titles, removed items and
                                            ' choices, each with the quantity written directly
                                            ' before the title.
                                            If Not selected_items.selected_modifier_groups Is Nothing AndAlso selected_items.selected_modifier_groups.Count > 0 Then
                                                For Each selected_modifier_groups_ As ModifierGroup In selected_items.selected_modifier_groups

                                                    If selected_modifier_groups_.title.Trim.Length > 0 Then
                                                        IT.OBS = IT.OBS & "\" & selected_modifier_groups_.title
                                                    End If
                                                    If Not selected_modifier_groups_.removed_items Is Nothing AndAlso selected_modifier_groups_.removed_items.Count > 0 Then
                                                        For Each removed_item As item In selected_modifier_groups_.removed_items
                                                            If removed_item.title.Trim.Length > 0 Then
                                                                IT.OBS = IT.OBS & "\" & removed_item.quantity.ToString.Trim & removed_item.title
                                                            End If
                                                        Next
                                                    End If
                                                    If Not selected_modifier_groups_.selected_items Is Nothing AndAlso selected_modifier_groups_.selected_items.Count > 0 Then
                                                        For Each SelecteM As item In selected_modifier_groups_.selected_items
                                                            If SelecteM.title.Trim.Length > 0 Then
                                                                IT.OBS = IT.OBS & "\" & SelecteM.quantity.ToString.Trim & SelecteM.title
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            End If

                                            ' Same pickup note as the single-item row.
                                            If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                'Pedido para ser retirado no Balcão
                                                If IT.OBS.Trim.Length > 0 Then
                                                    IT.OBS = IT.OBS & "\Vem Buscar"
                                                Else
                                                    IT.OBS = "\Vem Buscar"
                                                End If
                                            End If

                                            If mCstr(Ped.cart.special_instructions).Trim.Length > 0 Then

                                                If IT.OBS.Trim.Length > 0 Then
                                                    IT.OBS = IT.OBS & "\" & Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                                                Else
                                                    IT.OBS = Ped.cart.special_instructions.Replace(vbLf, "\").Replace(vbCr, "\").Replace(vbCrLf, "\")
                                                End If

                                            End If


                                            ' The remaining fields mirror the single-item row but
                                            ' come from the modifier's product. MAIOR is not
                                            ' touched here, so the value chosen above survives.
                                            IT.PROCESSADO = "N"
                                            IT.CANCELA = ""
                                            IT.CODOBS = ""
                                            IT.COMBO = ""
                                            IT.COZA = mCstr(tProdMix.COZINHA)
                                            IT.COZB = mCstr(tProdMix.COZINHE)
                                            IT.COZC = mCstr(tProdMix.COZINHI)
                                            IT.DEPART = mCstr(tProdMix.DEPART)
                                            IT.FISCAL = mCstr(tProdMix.FISCAL)
                                            IT.GRUPO = ""
                                            IT.IMPRA = mCstr(tProdMix.IMPRESSO)
                                            IT.IMPRB = mCstr(tProdMix.IMPRESSE)
                                            IT.IMPRC = mCstr(tProdMix.IMPRESSI)
                                            IT.IMPRESSE = "X"
                                            IT.IMPRESSO = "X"
                                            IT.IMPRESSI = "X"
                                            IT.impresseWinVideo = "X"
                                            IT.impressoWinVideo = "X"

                                            IT.MAQUINO = VMaquina
                                            IT.NOMEPROD = mCstr(tProdMix.NOME)
                                            IT.TIPO = "0"
                                            IT.WINVIDEO = ""

                                            IT.DESCRITIVO = tProdMix.NOME
                                            IT.INDICEAGRU = Chr(IDAGRUP)
                                            IT.VALOBS = VobsGravar

                                            TMoventra.Add(IT)

                                        End If
                                    Next
                                End If

                            Next
                        End If

                    End If

                    ' Advances the link number after every cart item, whichever branch ran and
                    ' whether or not rows were added.
                    IDVINCU = IDVINCU + 1
                Next
            End If

        Catch ex As Exception
            ' The new exception keeps only the message text plus VErroDesc; the original exception
            ' is not attached as its inner exception.
            Throw New Exception(ex.Message & "  -   " & VErroDesc)
        End Try

    End Function


End Class
End Namespace
