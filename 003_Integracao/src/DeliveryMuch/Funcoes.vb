' Turns one order from the delivery platform into three local records filled through the ByRef
' parameters: the delivery header (XEntrega), the customer (XCliente) and the sale rows
' (TMoventra). The header is filled first, from order, payment, fees and coupon data, along with
' the payment code and change. The customer is then looked up by the integration id and inserted
' when missing, and its code is copied into the header so every sale row can carry it. Products
' are walked twice: the first pass normalises numbers in place and stamps each product and its
' items with a shared link number, and the second pass builds MovEntra rows. Products without any
' PIZZAS-linked items become a parent row with child rows and notes, and the rest become one row
' per priced item, with fractional quantities.
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Namespace DeliveryMuch


    Public Class Funcoes

        ''' <summary>
        ''' Results come back only through the ByRef arguments, so XEntrega, TMoventra and XCliente
        ''' must be live instances on entry, since properties are set on them, rows are added to
        ''' TMoventra and RetornaCliente is called on XCliente. Rows already in TMoventra are kept,
        ''' and they can still receive leftover observation lists later.
        ''' </summary>
        Public Function RetornaEntregaDeliveryMuch(ByVal XOrder As DeliveryMuch.Order, ByRef XEntrega As Entrega,
 ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)

            Try
                ' vCodigoFinalizadora and CodigoFinalizadoraCupom are filled by the payment-code
                ' lookup and end up in FORMA and FORMACARTAO.
                Dim vCodigoFinalizadora As String : Dim CodigoFinalizadoraCupom As String = ""
                ' VF is only handed to PegaCodigoFinalizadora and is never read again here.
                Dim VF As Double = Nothing
                ' Pago starts as False. Unless the payment lookup sets it, SITUACAOPGTO ends as
                ' "N".
                Dim Pago As Boolean

                ' Fixed header markers for integration-created deliveries; "I" is also written to
                ' every sale row's Aplicacao.
                XEntrega.Aplicacao = "I"
                XEntrega.Plataforma = "Delivery Much"
                XEntrega.TipoDelivery = ""
                ' The order code is stored as the delivery's external number, which links the
                ' local delivery to the platform order.
                XEntrega.NumeroPedidoDelivery = mCstr(XOrder.code)
                XEntrega.BAIRRO = mCstr(XOrder.delivery_form.address.district)
                XEntrega.BAIXA = "N"
                XEntrega.CELULAR = mCstr(XOrder.consumer.phone)
                XEntrega.Cidade = mCstr(XOrder.delivery_form.address.city)
                ' Only the method "DELIVERY" means a home delivery. Any other or empty method
                ' marks the order as counter pickup ("S"), and that flag later adds "Vem Buscar"
                ' to the notes of the PIZZAS-branch rows.
                XEntrega.RETIRARBALCAO = IIf(mCstr(XOrder.delivery_form.method) = "DELIVERY", "N", "S")
                ' The consumer id from the platform is the key used further down to find or create
                ' the local customer.
                XEntrega.IdClienteIntegracao = mCstr(XOrder.consumer.id)
                XEntrega.cpf = ""
                ' Whether or not created_at is present, the creation stamp is the local current
                ' date and time, and the delivery time is now plus
                ' VPrazoMinutosEntregaAposExpedicaoIntegracao minutes. The platform's own
                ' timestamp is not used.
                If mCstr(XOrder.created_at).Length > 0 Then
                    XEntrega.DATAC = Now.ToShortDateString() & " " & Now.ToShortTimeString()
                    XEntrega.DATAENTREGA = (Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao))
                Else
                    XEntrega.DATAC = Now.ToShortDateString() & " " & Now.ToShortTimeString()
                    XEntrega.DATAENTREGA = (Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao))
                End If
                XEntrega.EMPRESA = "W"
                ' Builds "street, number" with both parts trimmed; for example street "Rua A " and
                ' number "10" give "Rua A, 10".
                XEntrega.Endereco = mCstr(XOrder.delivery_form.address.street).Trim() & ", " + mCstr(XOrder.delivery_form.address.number).Trim()
                XEntrega.Complement = mCstr(XOrder.delivery_form.address.complement)
                XEntrega.Reference = mCstr(XOrder.delivery_form.address.reference).Trim()
                XEntrega.Latitude = mCstr(XOrder.delivery_form.address.lat)
                XEntrega.Longitude = mCstr(XOrder.delivery_form.address.lng)
                XEntrega.Expedido = "N"
                XEntrega.FIADO = "N"
                XEntrega.FONE = mCstr(XOrder.consumer.phone)
                XEntrega.formacliente = ""
                XEntrega.FUNCIONAP = ""
                ' Operador is a global of the running session, so the delivery is attributed to
                ' whoever is operating when the order is imported.
                XEntrega.FUNCIONARI = Operador
                ' TimeOfDay.ToString yields "hh:mm:ss.fffffff", so taking the first five
                ' characters gives the 24-hour "hh:mm", for example "14:05".
                XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                XEntrega.IdCartaoTicket = ""
                XEntrega.IMPRESSO = "N"
                XEntrega.KM = 0
                XEntrega.NOMCLIENTE = mCstr(XOrder.consumer.name)
                XEntrega.Nome = mCstr(XOrder.consumer.name)
                vCodigoFinalizadora = ""
                CodigoFinalizadoraCupom = ""
                Pago = Nothing
                XEntrega.OBS = ""
                XEntrega.PorcentTaxa = 0
                XEntrega.SitCancela = ""

                ' Every money field from the order goes through RetornaValorFormatado and mCdec,
                ' so values arriving as text or numbers end up in the same numeric form.
                XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(CStr(XOrder.payment.subtotal)))
                XEntrega.TARIFA = mCdec(RetornaValorFormatado(CStr(XOrder.payment.delivery)))
                ' A positive service fee is kept apart in TaxaBigEntrega and taken out of
                ' SUBTOTAL; for example a subtotal of 50 and a fee of 2 give SUBTOTAL 48 and
                ' TaxaBigEntrega 2. A missing fees object or a zero fee leaves SUBTOTAL as sent.
                If Not XOrder.fees Is Nothing Then
                    If mCdec(RetornaValorFormatado(CStr(XOrder.fees.service_fee))) > 0 Then
                        XEntrega.TaxaBigEntrega = mCdec(RetornaValorFormatado(CStr(XOrder.fees.service_fee)))
                        XEntrega.SUBTOTAL = XEntrega.SUBTOTAL - XEntrega.TaxaBigEntrega
                    End If
                End If

                XEntrega.TIPO = "0"
                XEntrega.DESCONTO = 0
                ' DESCONTO starts at 0 and only a positive coupon discount is added, so a missing
                ' coupon or a zero or negative discount leaves it at 0.
                If Not XOrder.payment Is Nothing AndAlso Not XOrder.payment.coupon Is Nothing Then
                    If mCdec(RetornaValorFormatado(CStr(XOrder.payment.coupon.discount))) > 0 Then
                        XEntrega.DESCONTO += mCdec(RetornaValorFormatado(CStr(XOrder.payment.coupon.discount)))
                    End If
                End If
                XEntrega.TOTAL = mCdec(RetornaValorFormatado(CStr(XOrder.payment.total)))
                XEntrega.TROCO = mCdec(RetornaValorFormatado(CStr(XOrder.payment.change)))
                ' When the order carries change, TROCO becomes change plus total; for example a
                ' total of 42 with change 8 gives TROCO 50. Zero change leaves TROCO at 0.
                If XEntrega.TROCO > 0 Then
                    XEntrega.TROCO += XEntrega.TOTAL
                End If

                ' With card data the lookup key is "method cardname", trimmed; without it, it is
                ' just the method. PegaCodigoFinalizadora returns the payment code and is passed
                ' the coupon code, platform label, total, VF and Pago.
                If Not XOrder.payment.payment_form.card Is Nothing Then
                    vCodigoFinalizadora = PegaCodigoFinalizadora(Trim(mCstr(XOrder.payment.payment_form.method) & " " & mCstr(XOrder.payment.payment_form.card.name)),
                                                                 CodigoFinalizadoraCupom,
                                                                 "Delivery Much",
                                                                 mCdec(XOrder.payment.total),
                                                                 VF, Pago, "", "", "", False)
                Else
                    vCodigoFinalizadora = PegaCodigoFinalizadora(Trim(mCstr(XOrder.payment.payment_form.method)),
                                                                     CodigoFinalizadoraCupom,
                                                                     "Delivery Much",
                                                                     mCdec(XOrder.payment.total),
                                                                     VF, Pago, "", "", "", False)
                End If

                ' IIf evaluates both branches, but both are literals here, so the result is simply
                ' "S" when Pago is True.
                XEntrega.SITUACAOPGTO = IIf(Pago = True, "S", "N")
                ' FORMA is the payment code followed by an 8-character right-aligned amount: TROCO
                ' when there is change, otherwise TOTAL. For example 42 formats to "42.00"
                ' (locale-dependent) and becomes "   42.00" after padding with six spaces and
                ' keeping the right 8. Longer amounts lose their leftmost characters. The TOTAL
                ' form turns off digit grouping, while the TROCO form uses the regional default.
                If XEntrega.TROCO > 0 Then
                    XEntrega.FORMA = vCodigoFinalizadora & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2), 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & CodigoFinalizadoraCupom
                Else
                    ' With no change and a total of zero or less, neither FORMA nor FORMACARTAO is
                    ' written.
                    If mCdec(XOrder.payment.total) > 0 Then
                        XEntrega.FORMA = vCodigoFinalizadora & Right(Space(6) & Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                        XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & CodigoFinalizadoraCupom
                    End If
                End If

                ' The customer is searched only by the integration id; every other filter argument
                ' is blank or zero.
                XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "", "", "")

                ' A CODIGO of 0 means no customer was found, so a new one is built from the
                ' delivery's address and contact fields plus the postal code and state from the
                ' order, flagged active ("A") and not in loyalty.
                If mCint(XCliente.CODIGO, 0) = 0 Then
                    XCliente.BAIRRO = XEntrega.BAIRRO
                    XCliente.CELULAR = XEntrega.CELULAR
                    XCliente.CEP = mCstr(XOrder.delivery_form.address.postal_code)
                    XCliente.CIDADE = XEntrega.Cidade
                    XCliente.CPF = XEntrega.cpf
                    XCliente.EMAIL = ""
                    XCliente.ENDER = XEntrega.Endereco
                    XCliente.ENDERENT = XEntrega.Endereco
                    XCliente.NUMERO = ""
                    XCliente.ESTADO = mCstr(XOrder.delivery_form.address.state_acronym)
                    XCliente.FIDELIZACAO = 0
                    XCliente.FIDELIZADO = "N"
                    XCliente.IdClienteDeliveryMuch = XEntrega.IdClienteIntegracao
                    XCliente.FONE = XEntrega.FONE
                    XCliente.NOME = XEntrega.NOMCLIENTE
                    XCliente.OBSCLI = ""
                    XCliente.RG = ""
                    XCliente.SITUACAO = "A"

                    ' The delivery gets the new code only when the insert returns a positive code;
                    ' otherwise CLIENTE keeps whatever value XEntrega already had.
                    Dim CodigoCliente As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "", "", "")

                    If CodigoCliente > 0 Then XEntrega.CLIENTE = CodigoCliente
                Else
                    ' For an existing customer, the stored CPF replaces the empty CPF set earlier
                    ' on the delivery.
                    XEntrega.CLIENTE = XCliente.CODIGO
                    XEntrega.cpf = XCliente.CPF
                End If

                ' VinculoVinculoVinculo numbers products from 1 in order. IndAgru starts at 65,
                ' which is "A" through Chr, and is the grouping letter stamped on rows. ContItem
                ' numbers the rows within one product.
                Dim XMovEntra As MovEntra, VinculoVinculoVinculo As Integer = 1
                Dim IndAgru As Integer = 65, ContItem As Integer = 0
                Dim TotalDosagem As Double = 0
                Dim ListaCodigoID_Erp As New List(Of String)

                ' A null product list leaves TMoventra untouched, though the delivery and customer
                ' are still filled.
                If Not XOrder.products Is Nothing Then

                    ' First pass: normalises quantities and prices in place and gives each product
                    ' and all its items the same IdVinculo. The second pass reads these converted
                    ' values and uses IdVinculo to tie item rows to their product, so this pass
                    ' must run first.
                    For Each a In XOrder.products

                        ' A description equal to the name (ignoring case and spaces) is cleared so
                        ' it is not repeated in the note text built later.
                        If a.name.Trim.ToUpper = mCstr(a.description).Trim.ToUpper Then a.description = ""

                        a.quantity = mCdec(RetornaValorFormatado(CStr(a.quantity)))
                        a.total_price = mCdec(RetornaValorFormatado(CStr(a.total_price)))
                        a.IdVinculo = VinculoVinculoVinculo

                        If Not a.groups Is Nothing Then
                            ' Inside this pass, subgroups and items are walked without null
                            ' checks, so any group present is expected to have both lists.
                            For Each b In a.groups
                                For Each c In b.subgroups
                                    For Each d In c.items
                                        d.IdVinculo = VinculoVinculoVinculo
                                        d.price = mCdec(RetornaValorFormatado(CStr(d.price)))
                                        d.quantity = mCdec(RetornaValorFormatado(CStr(d.quantity)))
                                    Next
                                Next
                            Next
                        End If

                        If Not a.size_options Is Nothing Then
                            If Not a.size_options.size Is Nothing Then
                                a.size_options.size.price = mCdec(RetornaValorFormatado(CStr(a.size_options.size.price)))
                            End If
                        End If

                        VinculoVinculoVinculo += 1
                    Next

                    ' Second pass: for each product, count its items that resolve to catalog
                    ' products and choose between the parent-with-children layout and the per-item
                    ' PIZZAS layout.
                    For Each a In XOrder.products
                        TotalDosagem = 0
                        ContItem = 0
                        ' These are declared inside the loop with initialisers, so they reset to 0
                        ' for every product.
                        Dim Fracao As Double = Nothing, QuantSabor As Integer = Nothing
                        Dim QuantDePizzas As Integer = Nothing
                        If Not a.groups Is Nothing Then
                            For Each b In a.groups
                                For Each c In b.subgroups
                                    For Each d In c.items

                                        ' Without digits in id_erp no lookup is made, and the
                                        ' AndAlso below stops before CODIGO is read, so such items
                                        ' are never counted.
                                        Dim ProdutoItem As New ProdutoTaltatix

                                        If RetornaSomenteNumero(d.id_erp).Length > 0 Then
                                            ProdutoItem = ProdutoItem.RetornaProduto(RetornaSomenteNumero(d.id_erp), 1, "", 0, "FORM1", Nothing, False, False)
                                        End If

                                        ' Counts only items that resolve to a catalog product and
                                        ' whose name does not start with a fraction prefix ("1/2",
                                        ' "1/3", "1/4", "1/5", "3/4"). Among those, items whose
                                        ' catalog Vinculo is "PIZZAS" are also counted in
                                        ' QuantSabor and tagged with d.vinculo = "PIZZAS", which
                                        ' the row builder checks later.
                                        If RetornaSomenteNumero(d.id_erp).Length > 0 AndAlso ProdutoItem.CODIGO > 0 AndAlso
Mid(mCstr(d.name), 1, 3) <> "1/2" AndAlso Mid(mCstr(d.name), 1, 3) <> "1/3" AndAlso
Mid(mCstr(d.name), 1, 3) <> "1/4" AndAlso Mid(mCstr(d.name), 1, 3) <> "1/5" AndAlso Mid(mCstr(d.name), 1, 3) <> "3/4" Then
                                            QuantDePizzas += 1
                                            If ProdutoItem.Vinculo.ToUpper = "PIZZAS" Then
                                                QuantSabor += 1
                                                d.vinculo = "PIZZAS"
                                            End If
                                        End If

                                    Next
                                Next
                            Next
                        End If
                        ' Fracao is the even share per counted PIZZAS item, rounded to three
                        ' places: 2 gives 0.5, 3 gives 0.333, 6 gives 0.167. Zero items or more
                        ' than six leave it at 0, which sends rows to the branch that uses the
                        ' product quantity.
                        If QuantSabor = 1 Then
                            Fracao = 1
                        ElseIf QuantSabor = 2 Then
                            Fracao = 0.5
                        ElseIf QuantSabor = 3 Then
                            Fracao = 0.333
                        ElseIf QuantSabor = 4 Then
                            Fracao = 0.25
                        ElseIf QuantSabor = 5 Then
                            Fracao = 0.2
                        ElseIf QuantSabor = 6 Then
                            Fracao = 0.167
                        End If
                        Dim ProdutoTaltatix = New ProdutoTaltatix()
                        ' A product with no catalog match and no counted items is created on the
                        ' fly, with the order's name and unit price total_price / quantity (for
                        ' example 30 / 2 = 15). Its new code replaces a.id_erp so the lookup below
                        ' finds it.
                        If ProdutoTaltatix.RetornaProduto(mCint(RetornaSomenteNumero(a.id_erp), 0), 1, "", 0, "", Nothing, False, False).CODIGO = 0 And QuantSabor = 0 And QuantDePizzas = 0 Then
                            ProdutoTaltatix.NOME = a.name
                            ProdutoTaltatix.PVENDA = mCdec(a.total_price) / mCdec(a.quantity)
                            Dim CodProduto As Long = ProdutoTaltatix.InsereProduto(ProdutoTaltatix)
                            If CodProduto > 0 Then
                                a.id_erp = CodProduto.ToString
                            End If
                        End If

                        ' The lookup is repeated so ProdutoTaltatix holds the catalog row for the
                        ' final id, including a product just inserted.
                        ProdutoTaltatix = ProdutoTaltatix.RetornaProduto(mCint(RetornaSomenteNumero(a.id_erp), 0), 1, "", 0, "", Nothing, False, False)
                        ' With no PIZZAS items, a found product becomes one parent row carrying
                        ' the order's total price and quantity. Its items become either
                        ' observation entries, zero-priced child rows or text appended to the
                        ' parent's OBS.
                        If ProdutoTaltatix.CODIGO > 0 And QuantSabor = 0 Then

                            ContItem += 1
                            ListaCodigoID_Erp.Add(ContItem)

                            XMovEntra = New MovEntra()
                            XMovEntra.idvinculo = a.IdVinculo
                            XMovEntra.NUMERO = ContItem
                            XMovEntra.VALOR = mCdec(a.total_price)
                            XMovEntra.VALORREAL = XMovEntra.VALOR
                            XMovEntra.PRODUTO = ProdutoTaltatix.CODIGO
                            XMovEntra.QUANT = mCdec(a.quantity)
                            XMovEntra.Aplicacao = "I"
                            XMovEntra.CLIENTE = XEntrega.CLIENTE
                            XMovEntra.DATAC = XEntrega.DATAC
                            XMovEntra.EMPRESA = "1"
                            XMovEntra.FUNCIONAR = Operador
                            XMovEntra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                            XMovEntra.NomeVended = NomeOperador
                            ' A trimmed product comment starts the parent's OBS; item texts are
                            ' appended to it below with "/" separators.
                            If mCstr(a.comment).Trim.Length > 0 Then
                                XMovEntra.OBS = mCstr(a.comment).Trim()
                            End If

                            XMovEntra.PROCESSADO = "N"
                            XMovEntra.CANCELA = ""
                            XMovEntra.CODOBS = ""
                            XMovEntra.COMBO = ""
                            XMovEntra.COZA = mCstr(ProdutoTaltatix.COZINHA)
                            XMovEntra.COZB = mCstr(ProdutoTaltatix.COZINHE)
                            XMovEntra.DEPART = mCstr(ProdutoTaltatix.DEPART)
                            XMovEntra.FISCAL = mCstr(ProdutoTaltatix.FISCAL)
                            XMovEntra.GRUPO = ""
                            XMovEntra.IMPRA = mCstr(ProdutoTaltatix.IMPRESSO)
                            XMovEntra.IMPRB = mCstr(ProdutoTaltatix.IMPRESSE)
                            ' Every print flag starts as "X" on new rows, while IMPRA and IMPRB
                            ' carry the printer settings from the catalog product.
                            XMovEntra.IMPRESSE = "X"
                            XMovEntra.IMPRESSO = "X"
                            XMovEntra.impresseWinVideo = "X"
                            XMovEntra.impressoWinVideo = "X"
                            XMovEntra.MAIOR = ProdutoTaltatix.Maior
                            XMovEntra.MAQUINO = VMaquina
                            ' For these three store codes the row name is the catalog name; every
                            ' other store shows the name sent by the order.
                            If VCodLoja = 761 Or VCodLoja = 1173 Or VCodLoja = 601 Then
                                XMovEntra.NOMEPROD = ProdutoTaltatix.NOME
                            Else
                                XMovEntra.NOMEPROD = a.name
                            End If

                            XMovEntra.TIPO = "0"
                            XMovEntra.WINVIDEO = ""
                            XMovEntra.DESCRITIVO = a.name
                            ' The parent takes the current grouping letter before any child
                            ' advances IndAgru, so it keeps the letter in force when it was
                            ' created.
                            XMovEntra.INDICEAGRU = Chr(IndAgru)

                            ' The running total starts from the parent's quantity. Once it reaches
                            ' 0.96 the letter advances, so a whole unit (1) or three thirds
                            ' (0.999) close a group.
                            TotalDosagem += XMovEntra.QUANT

                            If Not a.groups Is Nothing Then

                                For Each Grupos In a.groups

                                    If Not Grupos.subgroups Is Nothing Then

                                        For Each SubGrupos In Grupos.subgroups

                                            If Not SubGrupos.items Is Nothing Then

                                                For Each Itens In SubGrupos.items
                                                    Dim ProdutoTaltatix1 = New ProdutoTaltatix()
                                                    Dim ObsLancadaDelivery As New ObsLancada
                                                    ' An item counts as an observation when the only
                                                    ' letter in its id is "O", the id has at least two
                                                    ' digits, and the observation lookup returns a
                                                    ' positive CodObs. For example "O12" qualifies and
                                                    ' "O5" does not. The entry keeps the catalog codes
                                                    ' and dosage, the item's description and quantity,
                                                    ' and a value of 0, and goes on the parent's list.
                                                    If RetornaSomenteLetra(Itens.id_erp) = "O" AndAlso RetornaSomenteNumero(Itens.id_erp).Length > 1 AndAlso ObsLancadaDelivery.RetornaObsLancada(RetornaSomenteNumero(Itens.id_erp), ObsLancadaDelivery).CodObs > 0 Then
                                                        Dim ObsLancadaDelivery1 As New ObsLancada()
                                                        ObsLancadaDelivery1.CodObs = ObsLancadaDelivery.CodObs
                                                        ObsLancadaDelivery1.CodProduto = mCint(ObsLancadaDelivery.CodProduto, 0)
                                                        ObsLancadaDelivery1.configFracao = mCstr(ObsLancadaDelivery.configFracao)
                                                        ObsLancadaDelivery1.Descricao = mCstr(Itens.description)
                                                        ObsLancadaDelivery1.DosagemVinculadaObs = mCdec(ObsLancadaDelivery.DosagemVinculadaObs)
                                                        ObsLancadaDelivery1.Quantidade = mCdec(Itens.quantity)
                                                        ObsLancadaDelivery1.Valor = 0
                                                        XMovEntra.ListaObsLancada.Add(ObsLancadaDelivery1)
                                                    ElseIf RetornaSomenteNaoNumero(mCstr(Itens.id_erp)).Length = 0 And RetornaSomenteNumero(Itens.id_erp).Length > 0 AndAlso
                                    ProdutoTaltatix1.RetornaProduto(RetornaSomenteNumero(mCstr(Itens.id_erp)), 1, "", 0, "", ProdutoTaltatix1, False, False).CODIGO > 0 Then

                                                        ContItem += 1
                                                        ListaCodigoID_Erp.Add(ContItem)

                                                        Dim XMovEntra1 As New MovEntra()
                                                        XMovEntra1.idvinculo = mCint(Itens.IdVinculo, 0)
                                                        XMovEntra1.NUMERO = ContItem
                                                        XMovEntra1.VALOR = 0
                                                        XMovEntra1.VALORREAL = 0
                                                        XMovEntra1.PRODUTO = ProdutoTaltatix1.CODIGO
                                                        ' The child's quantity is the item's own quantity
                                                        ' when positive, otherwise the parent product's
                                                        ' quantity.
                                                        If mCdec(Itens.quantity) > 0 Then
                                                            XMovEntra1.QUANT = mCdec(RetornaValorFormatado(CStr(Itens.quantity)))
                                                        Else
                                                            XMovEntra1.QUANT = mCdec(RetornaValorFormatado(CStr(a.quantity)))
                                                        End If
                                                        XMovEntra1.Aplicacao = "I"
                                                        XMovEntra1.CLIENTE = XEntrega.CLIENTE
                                                        XMovEntra1.DATAC = XEntrega.DATAC
                                                        XMovEntra1.EMPRESA = "1"
                                                        XMovEntra1.FUNCIONAR = Operador
                                                        XMovEntra1.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                        XMovEntra1.NomeVended = NomeOperador
                                                        XMovEntra1.PROCESSADO = "N"
                                                        XMovEntra1.CANCELA = ""
                                                        XMovEntra1.CODOBS = ""
                                                        XMovEntra1.COMBO = ""
                                                        XMovEntra1.COZA = mCstr(ProdutoTaltatix1.COZINHA)
                                                        XMovEntra1.COZB = mCstr(ProdutoTaltatix1.COZINHE)
                                                        XMovEntra1.COZC = mCstr(ProdutoTaltatix1.COZINHI)
                                                        XMovEntra1.DEPART = mCstr(ProdutoTaltatix1.DEPART)
                                                        XMovEntra1.FISCAL = mCstr(ProdutoTaltatix1.FISCAL)
                                                        XMovEntra1.GRUPO = ""
                                                        XMovEntra1.IMPRA = mCstr(ProdutoTaltatix1.IMPRESSO)
                                                        XMovEntra1.IMPRB = mCstr(ProdutoTaltatix1.IMPRESSE)
                                                        XMovEntra1.IMPRC = mCstr(ProdutoTaltatix1.IMPRESSI)
                                                        XMovEntra1.IMPRESSE = "X"
                                                        XMovEntra1.IMPRESSO = "X"
                                                        XMovEntra1.IMPRESSI = "X"
                                                        XMovEntra1.impresseWinVideo = "X"
                                                        XMovEntra1.impressoWinVideo = "X"
                                                        ' MAIOR on these child rows is copied from the
                                                        ' parent product, not from the item's catalog
                                                        ' product.
                                                        XMovEntra1.MAIOR = ProdutoTaltatix.Maior
                                                        XMovEntra1.MAQUINO = VMaquina
                                                        If VCodLoja = 761 Or VCodLoja = 1173 Or VCodLoja = 601 Then
                                                            XMovEntra1.NOMEPROD = mCstr(ProdutoTaltatix1.NOME)
                                                        Else
                                                            XMovEntra1.NOMEPROD = mCstr(Itens.name)
                                                        End If
                                                        XMovEntra1.TIPO = "0"
                                                        XMovEntra1.WINVIDEO = ""
                                                        XMovEntra1.DESCRITIVO = mCstr(Itens.name)
                                                        XMovEntra1.INDICEAGRU = Chr(IndAgru)

                                                        ' The parent's quantity, not the child's, is added
                                                        ' for each child. With a parent quantity of 1 the
                                                        ' total reaches 2 at the first child, so that child
                                                        ' keeps the parent's letter and the letter advances
                                                        ' for the next one.
                                                        TotalDosagem += XMovEntra.QUANT

                                                        ' Child rows are added to TMoventra as they are
                                                        ' built, so they appear in the list before their
                                                        ' parent, which is added after the item loop.
                                                        TMoventra.Add(XMovEntra1)
                                                        If TotalDosagem >= 0.96 Then
                                                            IndAgru += 1 : TotalDosagem = 0
                                                        End If

                                                    ElseIf SubGrupos.name.Trim.Length > 0 Then

                                                        ' Items that match neither an observation nor a
                                                        ' product become note text on the parent:
                                                        ' "Subgroup/Item" when the subgroup has a name,
                                                        ' otherwise just the item name, joined to any
                                                        ' existing text with "/".
                                                        If XMovEntra.OBS.Trim.Length > 0 Then
                                                            XMovEntra.OBS = XMovEntra.OBS.Trim & "/" & SubGrupos.name.Trim & "/" & Itens.name.Trim()
                                                        Else
                                                            XMovEntra.OBS = SubGrupos.name.Trim & "/" & Itens.name.Trim()
                                                        End If
                                                    ElseIf XMovEntra.OBS.Trim.Length > 0 Then
                                                        XMovEntra.OBS = XMovEntra.OBS.Trim & "/" & Itens.name.Trim()
                                                    Else
                                                        XMovEntra.OBS = Itens.name.Trim()
                                                    End If
                                                Next

                                            End If

                                        Next

                                    End If

                                Next

                            End If

                            ' After all items, the parent row is added and its quantity-based
                            ' total is checked again; with no children, a quantity of 1 advances
                            ' the letter here.
                            TMoventra.Add(XMovEntra)
                            If TotalDosagem >= 0.96 Then
                                IndAgru += 1 : TotalDosagem = 0
                            End If

                        ElseIf QuantSabor >= 0 Then

                            ' The starting note is "name/" then "description/" (only when
                            ' non-empty and different from the name) then "comment/". For example
                            ' name "Pizza G", no description and comment "sem cebola" give "Pizza
                            ' G/sem cebola/".
                            Dim ObsLancaPizza As String = IIf(a.name.Trim.Length > 0, a.name.Trim & "/", "") & IIf(mCstr(a.description).Trim <> mCstr(a.name).Trim And mCstr(a.description).Trim.Length > 0, mCstr(a.description).Trim & "/", "") & IIf(mCstr(a.comment).Trim.Length > 0, a.comment & "/", "")


                            If Not a.groups Is Nothing AndAlso a.groups.Count > 0 Then

                                For Each Grupos In a.groups

                                    ' The observation list is per group. Entries gathered before a
                                    ' priced item are attached to that item's row; entries left
                                    ' after the group's last priced item are handled after the
                                    ' subgroup loop.
                                    Dim ListaObsLancada As New List(Of ObsLancada)
                                    Dim AddObsLancada As Boolean = False

                                    If Not Grupos.subgroups Is Nothing Then

                                        For Each SubGrupos In Grupos.subgroups

                                            If Not SubGrupos.items Is Nothing Then

                                                For Each Itens In SubGrupos.items
                                                    Dim ProdutoTaltatix1 = New ProdutoTaltatix()
                                                    Dim ObsLancadaDelivery As New ObsLancada
                                                    ' The observation test here only needs an "O"
                                                    ' anywhere in the id and a length above one, so "O5"
                                                    ' qualifies in this branch. The entry keeps the
                                                    ' catalog description and the item's quantity and
                                                    ' price.
                                                    If Itens.id_erp.IndexOf("O") >= 0 AndAlso Itens.id_erp.Length > 1 AndAlso ObsLancadaDelivery.RetornaObsLancada(mCint(RetornaSomenteNumero(Itens.id_erp), 0), ObsLancadaDelivery).CodObs > 0 Then
                                                        Dim ObsLancadaDelivery1 As New ObsLancada()
                                                        ObsLancadaDelivery1.CodObs = ObsLancadaDelivery.CodObs
                                                        ObsLancadaDelivery1.CodProduto = mCint(ObsLancadaDelivery.CodProduto, 0)
                                                        ObsLancadaDelivery1.configFracao = mCstr(ObsLancadaDelivery.configFracao)
                                                        ObsLancadaDelivery1.Descricao = mCstr(ObsLancadaDelivery.Descricao)
                                                        ObsLancadaDelivery1.DosagemVinculadaObs = mCdec(ObsLancadaDelivery.DosagemVinculadaObs)
                                                        ObsLancadaDelivery1.Quantidade = mCdec(Itens.quantity)
                                                        ObsLancadaDelivery1.Valor = mCdec(Itens.price)
                                                        ListaObsLancada.Add(ObsLancadaDelivery1)
                                                    ElseIf RetornaSomenteNumero(Itens.id_erp).Length > 0 AndAlso
                                    ProdutoTaltatix1.RetornaProduto(mCint(RetornaSomenteNumero(Itens.id_erp), 0), 1, "", 0, "", ProdutoTaltatix1, False, False).CODIGO > 0 Then

                                                        Dim XMovEntra1 As New MovEntra()
                                                        XMovEntra1.idvinculo = mCint(Itens.IdVinculo, 0)
                                                        ContItem += 1
                                                        XMovEntra1.NUMERO = ContItem
                                                        XMovEntra1.PRODUTO = ProdutoTaltatix1.CODIGO
                                                        XMovEntra1.MAIOR = ProdutoTaltatix1.Maior

                                                        ' With 1–6 PIZZAS items, a PIZZAS-tagged item takes
                                                        ' the quantity shown by its fraction prefix, or the
                                                        ' even share Fracao without one; for example two
                                                        ' PIZZAS items with no prefix get 0.5 each. For a
                                                        ' "1/3" prefix, the first row of the product gets
                                                        ' 0.334 and later ones 0.333, so three thirds add up
                                                        ' to 1.000.
                                                        If Fracao > 0 Then
                                                            If Itens.vinculo = "PIZZAS" Then
                                                                If Mid(mCstr(Itens.name), 1, 3) = "1/2" Or Mid(mCstr(Itens.name), 1, 3) = "1/3" Or Mid(mCstr(Itens.name), 1, 3) = "1/4" Or Mid(mCstr(Itens.name), 1, 3) = "1/5" Or Mid(mCstr(Itens.name), 1, 3) = "3/4" Then
                                                                    If Mid(Itens.name, 1, 3) = "1/2" Then
                                                                        XMovEntra1.QUANT = 0.5
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/3" Then
                                                                        If ContItem = 1 Then
                                                                            XMovEntra1.QUANT = 0.334
                                                                        Else
                                                                            XMovEntra1.QUANT = 0.333
                                                                        End If
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/4" Then
                                                                        XMovEntra1.QUANT = 0.25
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/5" Then
                                                                        XMovEntra1.QUANT = 0.2
                                                                    ElseIf Mid(Itens.name, 1, 3) = "3/4" Then
                                                                        XMovEntra1.QUANT = 0.75
                                                                    End If
                                                                Else
                                                                    XMovEntra1.QUANT = Fracao
                                                                End If

                                                                XMovEntra1.VALOR = mCdec(Itens.price)
                                                                XMovEntra1.VALORREAL = XMovEntra1.VALOR
                                                            Else
                                                                If Mid(mCstr(Itens.name), 1, 3) = "1/2" Or Mid(mCstr(Itens.name), 1, 3) = "1/3" Or Mid(mCstr(Itens.name), 1, 3) = "1/4" Or Mid(mCstr(Itens.name), 1, 3) = "1/5" Or Mid(mCstr(Itens.name), 1, 3) = "3/4" Then
                                                                    If Mid(Itens.name, 1, 3) = "1/2" Then
                                                                        XMovEntra1.QUANT = 0.5
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/3" Then
                                                                        If ContItem = 1 Then
                                                                            XMovEntra1.QUANT = 0.334
                                                                        Else
                                                                            XMovEntra1.QUANT = 0.333
                                                                        End If
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/4" Then
                                                                        XMovEntra1.QUANT = 0.25
                                                                    ElseIf Mid(Itens.name, 1, 3) = "1/5" Then
                                                                        XMovEntra1.QUANT = 0.2
                                                                    ElseIf Mid(Itens.name, 1, 3) = "3/4" Then
                                                                        XMovEntra1.QUANT = 0.75
                                                                    End If
                                                                Else
                                                                    XMovEntra1.QUANT = 1
                                                                End If

                                                                XMovEntra1.VALOR = mCdec(Itens.price)
                                                                XMovEntra1.VALORREAL = XMovEntra1.VALOR
                                                            End If
                                                        Else
                                                            XMovEntra1.QUANT = a.quantity
                                                            If Mid(mCstr(Itens.name), 1, 3) = "1/2" Or Mid(mCstr(Itens.name), 1, 3) = "1/3" Or Mid(mCstr(Itens.name), 1, 3) = "1/4" Or Mid(mCstr(Itens.name), 1, 3) = "1/5" Or Mid(mCstr(Itens.name), 1, 3) = "3/4" Then
                                                                XMovEntra1.VALOR = mCdec(Itens.price)
                                                                XMovEntra1.VALORREAL = XMovEntra1.VALOR
                                                                If Mid(Itens.name, 1, 3) = "1/2" Then
                                                                    XMovEntra1.QUANT = 0.5
                                                                ElseIf Mid(Itens.name, 1, 3) = "1/3" Then
                                                                    If ContItem = 1 Then
                                                                        XMovEntra1.QUANT = 0.334
                                                                    Else
                                                                        XMovEntra1.QUANT = 0.333
                                                                    End If
                                                                ElseIf Mid(Itens.name, 1, 3) = "1/4" Then
                                                                    XMovEntra1.QUANT = 0.25
                                                                ElseIf Mid(Itens.name, 1, 3) = "1/5" Then
                                                                    XMovEntra1.QUANT = 0.2
                                                                ElseIf Mid(Itens.name, 1, 3) = "3/4" Then
                                                                    XMovEntra1.QUANT = 0.75
                                                                End If
                                                            Else
                                                                XMovEntra1.VALOR = mCdec(Itens.price)
                                                                XMovEntra1.VALORREAL = XMovEntra1.VALOR
                                                            End If
                                                            XMovEntra1.MAIOR = mCstr(ProdutoTaltatix1.Maior)
                                                            ' A catalog MAIOR of "S" is kept only for fractional
                                                            ' quantities; for example 0.5 keeps "S", while 1, 2
                                                            ' or 0 turn it to "N".
                                                            If XMovEntra1.MAIOR = "S" And (XMovEntra1.QUANT >= 1 Or XMovEntra1.QUANT = 0) Then XMovEntra1.MAIOR = "N"
                                                        End If

                                                        XMovEntra1.Aplicacao = "I"
                                                        XMovEntra1.CLIENTE = XEntrega.CLIENTE
                                                        XMovEntra1.DATAC = XEntrega.DATAC
                                                        XMovEntra1.EMPRESA = "1"
                                                        XMovEntra1.FUNCIONAR = Operador
                                                        XMovEntra1.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                        XMovEntra1.NomeVended = NomeOperador
                                                        ' Each priced row takes the notes gathered so far;
                                                        ' the note is cleared after the row is added, so
                                                        ' later rows only carry text from items that came
                                                        ' after the previous row.
                                                        XMovEntra1.OBS = ObsLancaPizza
                                                        ' Pickup orders get "Vem Buscar" appended to each
                                                        ' row's note, or as the whole note when it is empty.
                                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                            If XMovEntra1.OBS.Trim.Length > 0 Then
                                                                XMovEntra1.OBS = XMovEntra1.OBS.Trim & "/Vem Buscar"
                                                            Else
                                                                XMovEntra1.OBS = "Vem Buscar"
                                                            End If
                                                        End If
                                                        XMovEntra1.PROCESSADO = "N"
                                                        XMovEntra1.CANCELA = ""
                                                        XMovEntra1.CODOBS = ""
                                                        XMovEntra1.COMBO = ""
                                                        XMovEntra1.COZA = mCstr(ProdutoTaltatix1.COZINHA)
                                                        XMovEntra1.COZB = mCstr(ProdutoTaltatix1.COZINHE)
                                                        XMovEntra1.COZC = mCstr(ProdutoTaltatix1.COZINHI)
                                                        XMovEntra1.DEPART = mCstr(ProdutoTaltatix1.DEPART)
                                                        XMovEntra1.FISCAL = mCstr(ProdutoTaltatix1.FISCAL)
                                                        XMovEntra1.GRUPO = ""
                                                        XMovEntra1.IMPRA = mCstr(ProdutoTaltatix1.IMPRESSO)
                                                        XMovEntra1.IMPRB = mCstr(ProdutoTaltatix1.IMPRESSE)
                                                        XMovEntra1.IMPRC = mCstr(ProdutoTaltatix1.IMPRESSI)
                                                        XMovEntra1.IMPRESSE = "X"
                                                        XMovEntra1.IMPRESSO = "X"
                                                        XMovEntra1.IMPRESSI = "X"
                                                        XMovEntra1.impresseWinVideo = "X"
                                                        XMovEntra1.impressoWinVideo = "X"
                                                        XMovEntra1.MAQUINO = VMaquina
                                                        If VCodLoja = 761 Or VCodLoja = 1173 Or VCodLoja = 601 Then
                                                            XMovEntra1.NOMEPROD = mCstr(ProdutoTaltatix1.NOME)
                                                        Else
                                                            XMovEntra1.NOMEPROD = mCstr(Itens.name)
                                                        End If
                                                        XMovEntra1.TIPO = "0"
                                                        XMovEntra1.WINVIDEO = ""
                                                        XMovEntra1.DESCRITIVO = mCstr(Itens.name)
                                                        XMovEntra1.INDICEAGRU = Chr(IndAgru)
                                                        XMovEntra1.VALOBS = 0

                                                        ' A row created when no observations are pending
                                                        ' stays flagged True and can still receive the
                                                        ' group's leftover list. A row that takes the
                                                        ' pending observations gets its own copy, is flagged
                                                        ' False, and the shared list is emptied for the next
                                                        ' row.
                                                        XMovEntra1.InserirListaObsLancada = True
                                                        If ListaObsLancada.Count > 0 Then
                                                            XMovEntra1.ListaObsLancada = New List(Of ObsLancada)(ListaObsLancada)
                                                            XMovEntra1.InserirListaObsLancada = False
                                                            ListaObsLancada.Clear()
                                                        End If

                                                        TMoventra.Add(XMovEntra1)

                                                        ObsLancaPizza = ""
                                                        AddObsLancada = True
                                                    ElseIf SubGrupos.name.Trim.Length > 0 Then

                                                        If ObsLancaPizza.Trim.Length > 0 Then
                                                            ObsLancaPizza = ObsLancaPizza.Trim & SubGrupos.name.Trim & "/" & Itens.name.Trim()
                                                        Else
                                                            ObsLancaPizza = SubGrupos.name.Trim & "/" & Itens.name.Trim()
                                                        End If
                                                    ElseIf ObsLancaPizza.Trim.Length > 0 Then
                                                        ObsLancaPizza = ObsLancaPizza.Trim & "/" & Itens.name.Trim()
                                                    Else
                                                        ObsLancaPizza = Itens.name.Trim()
                                                    End If
                                                Next

                                            End If

                                        Next

                                        ' Leftover observations go to every row in TMoventra still
                                        ' flagged True, which can include rows from earlier groups
                                        ' or products. Each such row receives the same list
                                        ' instance, and this only happens if the group produced at
                                        ' least one priced row.
                                        If ListaObsLancada.Count > 0 And AddObsLancada Then
                                            For Each f In TMoventra
                                                If f.InserirListaObsLancada Then
                                                    f.ListaObsLancada = ListaObsLancada
                                                    f.InserirListaObsLancada = False
                                                End If
                                            Next
                                        End If

                                    End If

                                Next

                            End If

                        End If

                    Next

                End If

            Catch ex As Exception
                ' Any failure is rethrown as a plain Exception with only the message, so callers
                ' see neither the original exception type nor its stack trace. Changes already
                ' made to the ByRef arguments, and any customer or product already inserted, are
                ' kept.
                Throw New Exception(ex.Message)
            End Try

        End Function

    End Class

End Namespace
