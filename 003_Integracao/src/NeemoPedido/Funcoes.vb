Namespace NeemoPedido
''' <summary>
''' Converts Neemo platform orders into Entrega, Clientes and MovEntra records.
''' </summary>
Public Class Funcoes

    ''' <summary>
    ''' Fills XEntrega from the order header, finds or inserts the customer in XCliente, and appends
    ''' MovEntra records to TMoventra for product lines, flavour shares, combos, promotions, awards,
    ''' additionals, gifts and the extra fee. It changes PedXNeemoPedido in place: references are
    ''' cleared or rewritten and Order.ItemOrder is replaced by a flattened list, so converting the
    ''' same object again starts from the changed data. Returns True when it runs to the end.
    ''' </summary>
    Public Function RetornaEntregaNeemo(ByVal PedXNeemoPedido As Pedido, _
                                             ByRef XEntrega As Entrega, _
                                             ByRef TMoventra As List(Of MovEntra), _
                                             ByRef DataEntregaAtual As Date, _
                                             ByRef XCliente As Clientes) As Boolean
        ' The conversion runs in a fixed order: header and payment, customer, flattening and
        ' recording of plain items, then pizza orders, combos, promotions, the loyalty award,
        ' additionals, voucher gifts and the extra fee. ContVinculo, ContGruposSub and ContQuant
        ' carry over from one section to the next, so later sections continue the link numbers and
        ' group letters where earlier ones stopped. TMoventra is only appended to, so any entries
        ' it held before the call stay at its start.
        Try
            ' NovoProd is not assigned anywhere else in this method; it is only handed to
            ' PegaCodigoFinalizadora in the voucher loop.
            Dim NovoProd As Boolean = False
            ' DataEntregaAtual gives the caller the platform's updated_at value, converted
            ' implicitly from text to Date.
            DataEntregaAtual = mCstr(PedXNeemoPedido.Order.updated_at)
            ' Aplicacao "I" is the same value given to every MovEntra record built in this file.
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Neemo"
            ' TipoDelivery keeps forma_entrega as text; the pickup test further down compares the
            ' same text with "2".
            XEntrega.TipoDelivery = mCstr(PedXNeemoPedido.Order.forma_entrega)
            XEntrega.BAIRRO = mCstr(PedXNeemoPedido.Order.neighborhood)
            ' An online payment sets "0" here and SITUACAOPGTO "S". Payment on delivery sets "1"
            ' and "N".
            XEntrega.TipoPgtoDelivery = IIf(PedXNeemoPedido.Order.payment_online, "0", "1")
            XEntrega.BAIXA = "N"
            XEntrega.CELULAR = mCstr(PedXNeemoPedido.Order.phone)
            XEntrega.Cidade = mCstr(PedXNeemoPedido.Order.city)
            ' CLIENTE first holds the platform's client id. The customer lookup reads it from
            ' here, and the customer step replaces it with the local code when the customer is
            ' found, or when an insert returns a positive code.
            XEntrega.CLIENTE = mCstr(PedXNeemoPedido.Order.client_id)
            ' The document keeps at most 18 characters, enough for a CNPJ with punctuation.
            XEntrega.cpf = Mid(mCstr(PedXNeemoPedido.Order.cpf_in_note).Trim, 1, 18).Trim
            ' Trim runs both before and after Mid, so a document made only of spaces ends with
            ' length 0 and skips validation.
            If XEntrega.cpf.Length > 0 Then
                ' The document is validated as a CPF at 11 digits and as a CNPJ at 14. A document
                ' that fails validation is dropped so the delivery is not saved with it.
                If Not CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False), "", "", "") Then
                    XEntrega.cpf = ""
                End If
            End If
            ' Every record copies this DATAC, so the order and its lines share one creation time.
            XEntrega.DATAC = Now
            ' Scheduled orders use the scheduled time for DATAENTREGA and HORA. All other orders
            ' use the current time.
            If mCstr(PedXNeemoPedido.Order.scheduled_at).Trim.Length > 0 Then
                XEntrega.DATAENTREGA = PedXNeemoPedido.Order.scheduled_at
            Else
                XEntrega.DATAENTREGA = Now
            End If

            ' The delivery is written with EMPRESA "W", while each MovEntra record below gets
            ' EMPRESA "1".
            XEntrega.EMPRESA = "W"
            ' The address is built as "street ,number - complement", leaving out empty parts.
            ' Example: "Rua A", "120" and "Apto 3" give "Rua A ,120 - Apto 3".
            XEntrega.Endereco = mCstr(PedXNeemoPedido.Order.street) + (IIf(mCstr(PedXNeemoPedido.Order.number).Length > 0, " ," + PedXNeemoPedido.Order.number, "")) + (IIf(mCstr(PedXNeemoPedido.Order.complement).Length > 0, " - " + PedXNeemoPedido.Order.complement, ""))
            ' The complement is kept on its own as well as inside Endereco, so a non-empty
            ' complement appears in both fields.
            XEntrega.Complement = mCstr(PedXNeemoPedido.Order.complement)
            XEntrega.Reference = mCstr(PedXNeemoPedido.Order.reference_point)
            XEntrega.Latitude = mCstr(PedXNeemoPedido.Order.latitude)
            XEntrega.Longitude = mCstr(PedXNeemoPedido.Order.longitude)

            XEntrega.Expedido = "N"
            XEntrega.FIADO = "VISTA"
            XEntrega.FONE = mCstr(PedXNeemoPedido.Order.phone)
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            ' The same Operador value fills FUNCIONAR on every MovEntra record built below.
            XEntrega.FUNCIONARI = Operador
            If mCstr(PedXNeemoPedido.Order.scheduled_at).Trim.Length > 0 Then
                ' HORA keeps the "hh:mm" part of the TimeSpan text, so "19:30:00" becomes "19:30".
                XEntrega.HORA = Mid(CDate(PedXNeemoPedido.Order.scheduled_at).TimeOfDay.ToString(), 1, 5)
            Else
                ' Unscheduled orders take the current clock time, in the same hh:mm form.
                XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            End If
            XEntrega.IdCartaoTicket = ""
            ' IdClienteIntegracao keeps the platform id even after CLIENTE is replaced by a local
            ' code below.
            XEntrega.IdClienteIntegracao = mCstr(PedXNeemoPedido.Order.client_id)
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            XEntrega.NOMCLIENTE = mCstr(PedXNeemoPedido.Order.name)
            XEntrega.Nome = mCstr(PedXNeemoPedido.Order.name)
            XEntrega.OBS = mCstr(PedXNeemoPedido.Order.notes)
            XEntrega.PorcentTaxa = 0
            ' RETIRARBALCAO starts as "N" and becomes "S" only through the pickup test below.
            XEntrega.RETIRARBALCAO = "N"
            XEntrega.SitCancela = ""
            XEntrega.SITUACAOPGTO = IIf(PedXNeemoPedido.Order.payment_online, "S", "N")
            XEntrega.SUBTOTAL = FormatNumber(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.sub_total, False)), 2)
            ' TARIFA holds the order's tax here. When the extra fee is not recorded as its own
            ' line, the end of the method adds that fee to TARIFA.
            XEntrega.TARIFA = FormatNumber(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.tax, False)), 2)
            ' The same cep text is copied to a newly inserted customer.
            XEntrega.CEP = mCstr(PedXNeemoPedido.Order.cep)
            ' forma_entrega "2" means counter pickup: RETIRARBALCAO becomes "S" and "\Vem Buscar"
            ' is appended to OBS. Every record later copies the marker by searching OBS for that
            ' text, so customer notes containing it have the same effect.
            If mCstr(PedXNeemoPedido.Order.forma_entrega) = "2" Then
                XEntrega.RETIRARBALCAO = "S"
                XEntrega.OBS += "\Vem Buscar"
            End If
            ' TIPO "0" matches the TIPO given to each MovEntra record.
            XEntrega.TIPO = "0"
            ' Header amounts are normalised by RetornaValorFormatado and formatted with two
            ' decimals.
            XEntrega.DESCONTO = FormatNumber(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.total_discount, False)), 2)

            XEntrega.TOTAL = FormatNumber(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.total, False)), 2)
            ' TROCO decides below whether FORMA carries the change amount or the order total.
            XEntrega.TROCO = FormatNumber(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.troco, False)), 2)

            XEntrega.NumeroPedidoDelivery = mCstr(PedXNeemoPedido.Order.order_number)

            ' Cod receives each payment code in turn: first the order's payment, then one per
            ' voucher.
            Dim Cod As String = ""
            ' CodCartao is handed to PegaCodigoFinalizadora and then copied to FORMACARTAO, so
            ' whatever the call leaves in it becomes the card code.
            Dim CodCartao As String = ""

            ' Online payments use Payment.method_name when it is present and not blank, otherwise
            ' payment_method. PegaCodigoFinalizadora receives "S" for online payments and "N" for
            ' payment on delivery.
            If PedXNeemoPedido.Order.payment_online Then
                Dim xformapagamento As String = ""
                ' Payment can be absent. In that case, as with a blank method_name, payment_method
                ' is used.
                If PedXNeemoPedido.Order.Payment IsNot Nothing Then
                    If mCstr(PedXNeemoPedido.Order.Payment.method_name).Trim.Length > 0 Then
                        xformapagamento = mCstr(PedXNeemoPedido.Order.Payment.method_name).Trim
                    Else
                        xformapagamento = mCstr(PedXNeemoPedido.Order.payment_method)
                    End If
                Else
                    xformapagamento = mCstr(PedXNeemoPedido.Order.payment_method)
                End If
                Cod = PegaCodigoFinalizadora(xformapagamento, CodCartao, "Neemo", 0, 0, False, "S", "", "", False)
            Else
                ' Payment on delivery always uses payment_method, and Payment.method_name is not
                ' consulted.
                Cod = PegaCodigoFinalizadora(mCstr(PedXNeemoPedido.Order.payment_method), CodCartao, "Neemo", 0, 0, False, "N", "", "", False)
            End If

            ' FORMA is the payment code followed by the amount right-aligned in 8 characters. When
            ' change is requested the amount is TROCO, otherwise it is the order total. Example:
            ' code "03" with 45,90 gives "03   45,90". Amounts longer than 8 characters lose their
            ' leftmost characters.
            If XEntrega.TROCO > 0 Then
                ' Example: a TROCO of 100 formats as "100,00", and Right(Space(6) + "100,00", 8)
                ' gives "  100,00" after the code.
                XEntrega.FORMA = Cod & Right(Space(6) + Trim(FormatNumber(XEntrega.TROCO, 2)), 8)
            Else
                ' Monetary strings are read as dot-decimal: commas are dropped and the dot becomes
                ' a comma before mCdec parses the value. For example, "1,234.50" becomes
                ' "1234,50". The same conversion is used throughout this file.
                XEntrega.FORMA = Cod & Right(Space(6) + Trim(FormatNumber(mCdec(PedXNeemoPedido.Order.total.Replace(",", "").Replace(".", ",")), 2)), 8)
            End If

            ' FORMACARTAO starts with the card code of the order payment, and voucher card codes
            ' are appended after it.
            XEntrega.FORMACARTAO = CodCartao

            ' Each voucher with a code and a positive discount whose code maps to a payment code
            ' adds another code-and-amount segment to FORMA and its card code to FORMACARTAO.
            ' Other vouchers are skipped here.
            If PedXNeemoPedido.Order.Vouchers IsNot Nothing Then
                If PedXNeemoPedido.Order.Vouchers.Count > 0 Then
                    For Each v As Vouchers In PedXNeemoPedido.Order.Vouchers
                        ' A voucher needs a non-blank code and a discount above 0 to add a payment
                        ' segment. A gift voucher without a discount adds nothing here but can
                        ' still add a gift line near the end of the method.
                        If mCstr(v.voucher_code).Trim.Length > 0 And mCdec(v.voucher_discount) > 0 Then
                            ' Both codes are cleared before the lookup, so a voucher does not
                            ' start from the card code of the previous segment.
                            Cod = ""
                            CodCartao = ""

                            ' The voucher call passes NovoProd, an empty online flag and True as
                            ' the last argument. The payment calls above pass False, "S" or "N",
                            ' and False.
                            Cod = PegaCodigoFinalizadora(v.voucher_code.Trim, CodCartao, "Neemo", 0, 0, NovoProd, "", "", "", True)
                            If mCstr(Cod).Length > 0 Then
                                ' The discount goes through the dot-decimal conversion before
                                ' FormatNumber. Example: code "07" with discount "10.00" appends
                                ' "07   10,00", with the amount padded to eight characters.
                                XEntrega.FORMA += Cod & Right(Space(6) + Trim(FormatNumber(v.voucher_discount.Replace(",", "").Replace(".", ","), 2)), 8)
                                ' Card codes are concatenated in the same order as the FORMA
                                ' segments.
                                XEntrega.FORMACARTAO += CodCartao
                            End If
                        End If
                    Next
                End If
            End If
            ' The customer is looked up by the platform client id held in XEntrega.CLIENTE.
            XCliente = XCliente.RetornaCliente(0, 0, XEntrega.CLIENTE, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            ' For an unknown customer, a new record is built from the order and inserted.
            ' XEntrega.CLIENTE becomes the new code only when InsereCliente returns a value above
            ' 0; otherwise it keeps the platform id.
            If mCint(XCliente.CODIGO, 0) = 0 Then
                ' The new customer's address, phone and name are copied from the delivery fields
                ' just filled, so ENDER and ENDERENT hold the same composed "street ,number -
                ' complement" text.
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                XCliente.CEP = mCstr(PedXNeemoPedido.Order.cep)
                XCliente.CIDADE = XEntrega.Cidade
                XCliente.CPF = mCstr(PedXNeemoPedido.Order.cpf_in_note)
                XCliente.EMAIL = mCstr(PedXNeemoPedido.Order.email)
                XCliente.ENDER = XEntrega.Endereco
                XCliente.ENDERENT = XEntrega.Endereco
                XCliente.ESTADO = ""
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                ' At this point XEntrega.CLIENTE still holds the platform id, so IdClienteNeemo
                ' records the platform's identifier for the new customer.
                XCliente.IdClienteNeemo = XEntrega.CLIENTE
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = mCstr(PedXNeemoPedido.Order.client_observacao)
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                ' InsereCliente receives the customer object and the platform id. Only its
                ' returned code decides whether the delivery switches to a local code.
                Dim XCod As Long = XCliente.InsereCliente(XCliente, 0, 0, XEntrega.CLIENTE, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                ' A code of 0 or less leaves CLIENTE holding the platform id, and every record
                ' below copies whatever CLIENTE holds.
                If XCod > 0 Then XEntrega.CLIENTE = XCod
            Else
                ' For a known customer, the delivery takes the stored code, CPF and Tipo,
                ' replacing the document and FIADO values set from the order.
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
                XEntrega.FIADO = XCliente.Tipo
            End If
            ' ContVinculo ties together every record made for one ordered unit through IdVinculo
            ' and idvinculo: the main line, its complement lines and the complements attached to
            ' it later. It only ever grows, so each unit, pizza order, combo, promotion and award
            ' gets its own number.
            Dim ContVinculo As Integer = 1
            ' 65 is the character code of "A". ContGruposAgru and ContGruposSub become group
            ' letters through Chr. Past 90 ("Z"), Chr keeps going into the next ASCII characters,
            ' so a very large order gets group marks that are not letters.
            Dim ContGruposAgru As Integer = 65
            ' ContGruposSub serves two phases. While items are flattened it labels complement
            ' categories. It is then reset to 65 before records are built, becomes the group
            ' letter of TMoventra lines, and is passed by reference to RetornaMoventraNeemo as J.
            Dim ContGruposSub As Integer = 65
            ' Contador is the value written to NUMERO on each record. Neither method in this file
            ' changes it, so every record built here carries its starting value 0.
            Dim Contador As Integer = 0

            ' ContQuant is the running quantity of the current group letter. It is shared by
            ' reference with RetornaMoventraNeemo and reset to 0 whenever a letter closes.
            Dim ContQuant As Double = 0
            Dim LisTIds As New List(Of String)
            ' Id holds the digits of the reference currently being turned into a record or an
            ' observation.
            Dim Id As String = ""
            If PedXNeemoPedido.Order.ItemOrder IsNot Nothing Then
                If PedXNeemoPedido.Order.ItemOrder.Count > 0 Then
                    ' First pass over the received items: it edits references and prices in place
                    ' and builds nothing.
                    For Each item In PedXNeemoPedido.Order.ItemOrder
                        ' From here on, items and complements whose reference is 8888888 or
                        ' 9999999 are treated exactly like items without a reference.
                        If mCstr(item.ref).Trim = "8888888" Or mCstr(item.variacao_ref).Trim = "8888888" Or mCstr(item.ref).Trim = "9999999" Or mCstr(item.variacao_ref).Trim = "9999999" Then
                            item.ref = ""
                            item.variacao_ref = ""
                        End If
                        Dim valComp As Double = 0
                        If item.ComplementCategories IsNot Nothing Then
                            For Each complementos In item.ComplementCategories
                                If complementos.Complements IsNot Nothing Then
                                    For Each comp In complementos.Complements
                                        valComp += CDbl(mCdec(RetornaValorFormatado(comp.total, False)))

                                        If mCstr(comp.ref).Trim = "8888888" Or mCstr(comp.ref).Trim = "9999999" Then
                                            comp.ref = ""
                                        End If
                                    Next
                                End If
                            Next

                        End If
                        ' This first pass runs before any record is built. It keeps only
                        ' references that resolve to a product and makes item.price cover
                        ' item.total. When quantity × price is below total, price becomes total ÷
                        ' quantity. Example: 2 × 10.00 against a total of 26.00 sets price to
                        ' 13.00.
                        If RetornaSomenteNumero(mCstr(item.ref)).Length > 0 Or RetornaSomenteNumero(mCstr(item.variacao_ref)).Length > 0 Then
                            Dim ProdTaltaTix As New ProdutoTaltatix
                            ' ref is passed as received when it contains digits. Otherwise only
                            ' the digits of variacao_ref are looked up.
                            Dim XRefProd As String = IIf(RetornaSomenteNumero(item.ref).Trim.Length > 0, item.ref, RetornaSomenteNumero(item.variacao_ref))
                            ' A lookup that finds nothing is recognised by CODIGO being 0 or less
                            ' on the returned object. Every product lookup in this file is tested
                            ' that way.
                            ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                            If ProdTaltaTix.CODIGO > 0 Then
                                ' When quantity × price already reaches total, price is left as
                                ' received. Example: 2 × 15.00 against a total of 26.00 keeps
                                ' 15.00.
                                If (mCdec(RetornaValorFormatado(item.quantity, False)) * mCdec(RetornaValorFormatado(item.price, False))) < mCdec(RetornaValorFormatado(item.total, False)) Then
                                    item.price = mCdec(RetornaValorFormatado(item.total, False)) / mCdec(RetornaValorFormatado(item.quantity, False))
                                End If
                            Else
                                ' When ref exists but is not a product, variacao_ref is tried
                                ' instead. If neither resolves, both references are cleared, so
                                ' the item takes the no-product path in the second pass.
                                If RetornaSomenteNumero(item.ref).Trim.Length > 0 And RetornaSomenteNumero(item.variacao_ref).Trim.Length > 0 Then
                                    ' The retry looks up only the digits of variacao_ref, and a
                                    ' hit gets the same price adjustment.
                                    XRefProd = RetornaSomenteNumero(item.variacao_ref)
                                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)

                                    If ProdTaltaTix.CODIGO > 0 Then
                                        If (mCdec(RetornaValorFormatado(item.quantity, False)) * mCdec(RetornaValorFormatado(item.price, False))) < mCdec(RetornaValorFormatado(item.total, False)) Then
                                            item.price = mCdec(RetornaValorFormatado(item.total, False)) / mCdec(RetornaValorFormatado(item.quantity, False))
                                        End If
                                    Else
                                        item.ref = ""
                                        item.variacao_ref = ""
                                    End If
                                Else
                                    item.ref = ""
                                    item.variacao_ref = ""
                                End If

                            End If

                        Else
                            ' Items with no usable reference get the same price adjustment.
                            ' Complement refs that are not products are cleared, so those
                            ' complements end up in the notes text instead of becoming lines.
                            If (mCdec(RetornaValorFormatado(item.quantity, False)) * mCdec(RetornaValorFormatado(item.price, False))) < mCdec(RetornaValorFormatado(item.total, False)) Then
                                item.price = mCdec(RetornaValorFormatado(item.total, False)) / mCdec(RetornaValorFormatado(item.quantity, False))
                            End If
                            ' For items without a product, complements whose reference resolves
                            ' keep it, and the second pass turns them into lines of their own.
                            If item.ComplementCategories IsNot Nothing Then
                                For Each complementos1 In item.ComplementCategories
                                    If complementos1.Complements IsNot Nothing Then
                                        For Each compl In complementos1.Complements
                                            If RetornaSomenteNumero(mCstr(compl.ref)).Trim.Length > 0 Then
                                                Dim ProdTaltaTix As New ProdutoTaltatix
                                                If ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(compl.ref), 1, "", 0, "", Nothing, False, False).CODIGO = 0 Then
                                                    compl.ref = ""
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' listacomp collects complements that are attached to unit lines once
                    ' flattening ends. listaItem becomes the flattened item list that replaces
                    ' Order.ItemOrder.
                    Dim listacomp As New List(Of Complements)
                    Dim listaItem As New List(Of ItemOrder)
                    ' Second pass: each received item is expanded into unit lines, complement
                    ' lines and queued complements, using the references left by the first pass.
                    For Each item In PedXNeemoPedido.Order.ItemOrder
                        ' Each ordered unit is expanded into its own set of lines with quantity 1
                        ' and its own ContVinculo and group letter, so a quantity of 3 gives three
                        ' separate sets. A quantity of 0 produces no lines for the item.
                        For K As Integer = 1 To mCdec(item.quantity)

                            ' A fresh product object is made for each unit and reused for the
                            ' lookups in the test and in the branch below.
                            Dim ProdTaltaTix As New ProdutoTaltatix

                            ' Items whose ref or variation ref resolves to a registered product
                            ' follow this branch. The Else branch gives the item no line of its
                            ' own and records its complements, priced from PrecoUnitarioItem.
                            If (RetornaSomenteNumero(item.ref).Length > 0 And ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(item.ref), 1, "", 0, "", Nothing, False, False).CODIGO > 0) Or (RetornaSomenteNumero(item.variacao_ref).Length > 0 And ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(item.variacao_ref), 1, "", 0, "", Nothing, False, False).CODIGO > 0) Then
                                Dim XRefProd As String = ""
                                If RetornaSomenteNumero(item.ref).Length > 0 Then
                                    ' When ref has digits it wins over variacao_ref, and it is
                                    ' stored and looked up as received rather than reduced to
                                    ' digits.
                                    XRefProd = item.ref
                                ElseIf RetornaSomenteNumero(item.variacao_ref).Length > 0 Then
                                    XRefProd = item.variacao_ref
                                End If
                                Dim XItem As New ItemOrder
                                ' Unlike the test above, this lookup receives the reference text
                                ' as stored, not only its digits.
                                ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                                If ProdTaltaTix.CODIGO > 0 Then
                                    ' IdVinculo ties this unit line to the complement lines and
                                    ' queued complements built for the same unit below.
                                    XItem.IdVinculo = ContVinculo
                                    If RetornaSomenteNumero(item.ref).Length > 0 Then
                                        XItem.ref = mCstr(item.ref)
                                    ElseIf RetornaSomenteNumero(item.variacao_ref).Length > 0 Then
                                        XItem.ref = mCstr(item.variacao_ref)
                                    End If

                                    XItem.name = mCstr(item.name)
                                    XItem.notes = mCstr(item.notes)
                                    ' After the first pass, price already covers total.
                                    ' RetornaMoventraNeemo uses price whenever it is positive.
                                    XItem.price = mCstr(item.price)
                                    ' The quantity is 1 because the surrounding loop makes one
                                    ' line per unit.
                                    XItem.quantity = 1
                                    XItem.title = mCstr(item.title)
                                    ' Each unit line keeps the item's whole total, which becomes
                                    ' the line value only when price is not positive.
                                    XItem.total = mCstr(item.total)
                                    XItem.variacao_ref = mCstr(item.variacao_ref)
                                    ' The unit's group letter lets complements without a reference
                                    ' find this line later through Find on IndiceAgru and append
                                    ' themselves to its notes.
                                    XItem.IndiceAgru = Chr(ContGruposAgru)
                                    ' The product's list of sub-product codes is copied so that
                                    ' fractional sub-lines of those products get this item's name
                                    ' as a prefix.
                                    XItem.CodSubProdutosQtdeDescritaAuxilioIntegracao = ProdTaltaTix.CodSubProdutosQtdeDescritaAuxilioIntegracao
                                    XItem.QtdeDescritaSubItemAuxilioIntegracao = mCstr(item.name)
                                    listaItem.Add(XItem)
                                ElseIf RetornaSomenteNumero(item.ref).Length > 0 And RetornaSomenteNumero(item.variacao_ref).Length > 0 Then
                                    XRefProd = item.variacao_ref
                                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                                    If ProdTaltaTix.CODIGO > 0 Then
                                        XItem.IdVinculo = ContVinculo
                                        XItem.ref = mCstr(item.variacao_ref)
                                        XItem.name = mCstr(item.name)
                                        XItem.notes = mCstr(item.notes)
                                        XItem.price = mCstr(item.price)
                                        XItem.quantity = 1
                                        XItem.title = mCstr(item.title)
                                        XItem.total = mCstr(item.total)
                                        XItem.variacao_ref = mCstr(item.variacao_ref)
                                        XItem.IndiceAgru = Chr(ContGruposAgru)
                                        XItem.CodSubProdutosQtdeDescritaAuxilioIntegracao = ProdTaltaTix.CodSubProdutosQtdeDescritaAuxilioIntegracao
                                        XItem.QtdeDescritaSubItemAuxilioIntegracao = mCstr(item.name)
                                        listaItem.Add(XItem)
                                    End If
                                End If
                                If item.ComplementCategories IsNot Nothing Then
                                    If item.ComplementCategories.Count > 0 Then
                                        ' qtQuantPartes is declared once per unit, so it carries
                                        ' over between the categories of the same unit.
                                        Dim qtQuantPartes As Double = 0
                                        For Each complementcat In item.ComplementCategories
                                            If complementcat.Complements IsNot Nothing Then
                                                ' cont is an Integer, so the summed complement
                                                ' quantities are stored as whole numbers.
                                                Dim cont As Integer = 0
                                                For Each complARR In complementcat.Complements
                                                    ' A reference containing "O" marks an observation
                                                    ' code, not a product, so it is never looked up as a
                                                    ' product. Such references are later rebuilt as "O"
                                                    ' plus their digits and resolved through
                                                    ' RetornaObsLancada.
                                                    If mCstr(complARR.ref).Trim.IndexOf("O") = -1 And RetornaSomenteNumero(mCstr(complARR.ref)).Trim.Length > 0 Then
                                                        Dim ProdTaltaTixPizza As New ProdutoTaltatix
                                                        ' Only the digits of the reference are looked up,
                                                        ' and only products whose Vinculo reads "PIZZAS", in
                                                        ' any letter case, count as parts.
                                                        ProdTaltaTixPizza = ProdTaltaTixPizza.RetornaProduto(RetornaSomenteNumero(complARR.ref), 1, "", 0, "", Nothing, False, False)
                                                        If (ProdTaltaTixPizza.CODIGO > 0 And ProdTaltaTixPizza.Vinculo.ToUpper = "PIZZAS") Then
                                                            cont += mCdec(complARR.quantity)
                                                            complARR.Vinculo = "PIZZAS"
                                                        End If
                                                    End If

                                                Next
                                                ' NumeroPartesPizza is the summed quantity of the
                                                ' pizza-linked complements in this category, and it
                                                ' sets each flavour's share. Example: two flavours
                                                ' of quantity 1 give 2, so each becomes a 0.5 line.
                                                complementcat.NumeroPartesPizza = cont
                                            End If
                                        Next

                                        Dim complementcatTT As New ComplementCategories
                                        For Each complementcat In item.ComplementCategories
                                            If complementcat.Complements IsNot Nothing Then
                                                For Each compl In complementcat.Complements
                                                    ' Complements with a reference or a positive unit
                                                    ' price are sorted here into lines or queued
                                                    ' entries. Those with neither go to the Else branch
                                                    ' at the end of this loop.
                                                    If mCstr(compl.ref).Length > 0 Or mCdec(compl.price_un) > 0 Then
                                                        Dim ProdTaltaTixCompl As New ProdutoTaltatix
                                                        ' XRefCompl holds the digits. An "O" reference keeps
                                                        ' its letter only in compl.ref.
                                                        Dim XRefCompl As String = RetornaSomenteNumero(mCstr(compl.ref))

                                                        ' Observation references and references without
                                                        ' digits are not looked up, so ProdTaltaTixCompl
                                                        ' stays the newly created object for them.
                                                        If mCstr(compl.ref).Trim.IndexOf("O") = -1 And XRefCompl.Trim.Length > 0 Then
                                                            ProdTaltaTixCompl = ProdTaltaTixCompl.RetornaProduto(XRefCompl, 1, "", 0, "", Nothing, False, False)
                                                        End If

                                                        ' A zero-priced complement whose reference is not a
                                                        ' product stays a complement of the unit and gets no
                                                        ' line of its own. It is queued in listacomp with
                                                        ' price and total zeroed and attached to the unit's
                                                        ' line later, where RetornaMoventraNeemo may resolve
                                                        ' it as a registered observation.
                                                        If mCdec(compl.price_un) = 0 And mCstr(compl.ref).Length > 0 And ProdTaltaTixCompl.CODIGO = 0 Then
                                                            ' The free flag uses the same rule as other queued
                                                            ' complements: a "G" at any position after the first
                                                            ' character.
                                                            If compl.ref.IndexOf("G") > 0 Then
                                                                compl.Gratis = True
                                                            End If

                                                            ' Queued complements keep only the digits of their
                                                            ' reference, so they reach the observation lookup in
                                                            ' RetornaMoventraNeemo as plain codes.
                                                            compl.ref = RetornaSomenteNumero(compl.ref)
                                                            ' The complement keeps the current category letter,
                                                            ' which RetornaMoventraNeemo uses to count
                                                            ' complements that share a letter.
                                                            compl.IndiceAgru = Chr(ContGruposSub)
                                                            compl.IdVinculo = ContVinculo
                                                            compl.price_un = "0"
                                                            compl.total = "0"
                                                            listacomp.Add(compl)
                                                        Else
                                                            ' A non-pizza product chosen as a complement becomes
                                                            ' its own line with price and total 0. Only the
                                                            ' parent line carries a value.
                                                            If ProdTaltaTixCompl.Vinculo.ToUpper <> "PIZZAS" And mCstr(compl.ref).Length > 0 And ProdTaltaTixCompl.CODIGO > 0 Then

                                                                Dim xitemOrder As New ItemOrder
                                                                xitemOrder.IdVinculo = ContVinculo
                                                                xitemOrder.ref = mCstr(compl.ref)
                                                                xitemOrder.name = mCstr(compl.title)
                                                                xitemOrder.price = 0
                                                                ' The complement keeps its own quantity, read as
                                                                ' dot-decimal, so a product complement of quantity 2
                                                                ' becomes one line of quantity 2.
                                                                xitemOrder.quantity = mCdec(compl.quantity.Replace(",", "").Replace(".", ","))
                                                                xitemOrder.total = 0
                                                                xitemOrder.title = mCstr(compl.title)

                                                                ' When this complement's product code is in the
                                                                ' parent's sub-product list and its quantity is a
                                                                ' fraction, the parent name is prefixed to the line
                                                                ' name. Whole quantities keep the complement title.
                                                                For Each CodProdutoSUB In Split(XItem.CodSubProdutosQtdeDescritaAuxilioIntegracao, ",")
                                                                    If CodProdutoSUB.Trim = ProdTaltaTixCompl.CODIGO.ToString.Trim Then
                                                                        If CDbl(xitemOrder.quantity) > 0 And CDbl(xitemOrder.quantity) < 1 Then
                                                                            xitemOrder.name = mCstr(XItem.QtdeDescritaSubItemAuxilioIntegracao) + " " + mCstr(xitemOrder.name)
                                                                        Else
                                                                            ' Whole or zero quantities keep the complement title
                                                                            ' unchanged.
                                                                            xitemOrder.name = mCstr(xitemOrder.name)
                                                                        End If
                                                                        ' The first matching code decides the name, and
                                                                        ' later codes are not checked.
                                                                        Exit For
                                                                    End If
                                                                Next

                                                                ' The complement line shares IdVinculo with the unit
                                                                ' line but gets no IndiceAgru, so the notes search
                                                                ' by letter below never lands on it.
                                                                listaItem.Add(xitemOrder)
                                                            Else
                                                                If ProdTaltaTixCompl.Vinculo.ToUpper = "PIZZAS" And mCstr(compl.ref).Length > 0 And ProdTaltaTixCompl.CODIGO > 0 Then
                                                                    ' Each pizza flavour's share comes from the part
                                                                    ' count: up to 1 → 1, 2 → 0.5, 3 → 0.33, 4 → 0.25, 5
                                                                    ' → 0.2. A count above 5 leaves qtQuantPartes at its
                                                                    ' previous value, which is 0 if none has been set
                                                                    ' yet for this item.
                                                                    If mCint(complementcat.NumeroPartesPizza, 0) <= 1 Then
                                                                        qtQuantPartes = 1
                                                                    ElseIf mCint(complementcat.NumeroPartesPizza, 0) = 2 Then
                                                                        qtQuantPartes = 0.5
                                                                    ElseIf mCint(complementcat.NumeroPartesPizza, 0) = 3 Then
                                                                        qtQuantPartes = 0.33
                                                                    ElseIf mCint(complementcat.NumeroPartesPizza, 0) = 4 Then
                                                                        qtQuantPartes = 0.25
                                                                    ElseIf mCint(complementcat.NumeroPartesPizza, 0) = 5 Then
                                                                        qtQuantPartes = 0.2
                                                                    End If
                                                                    ' Qtdecompl is the number of times this flavour was
                                                                    ' chosen, and each time gets its own share line.
                                                                    Dim Qtdecompl As Decimal = mCdec(compl.quantity)
                                                                    ' One line is made per unit of the flavour's
                                                                    ' quantity, each with the share as its quantity and
                                                                    ' no price.
                                                                    For QuantS As Decimal = 1 To Qtdecompl
                                                                        Dim xitemOrder As New ItemOrder
                                                                        xitemOrder.IdVinculo = ContVinculo
                                                                        xitemOrder.ref = mCstr(compl.ref)
                                                                        xitemOrder.name = mCstr(compl.title)
                                                                        xitemOrder.price = 0
                                                                        ' Every line of the flavour takes the category
                                                                        ' share. Example: two flavours of quantity 1 in one
                                                                        ' category give two lines of 0.5, and a single
                                                                        ' flavour of quantity 2 also counts 2 parts and
                                                                        ' gives two lines of 0.5.
                                                                        xitemOrder.quantity = qtQuantPartes
                                                                        xitemOrder.total = 0
                                                                        xitemOrder.title = mCstr(compl.title)
                                                                        For Each CodProdutoSUB In Split(XItem.CodSubProdutosQtdeDescritaAuxilioIntegracao, ",")
                                                                            If CodProdutoSUB.Trim = ProdTaltaTixCompl.CODIGO.ToString.Trim Then
                                                                                ' The parent name is prefixed only for fractional
                                                                                ' shares, so a whole-pizza flavour keeps its title.
                                                                                If qtQuantPartes > 0 And qtQuantPartes < 1 Then
                                                                                    xitemOrder.name = mCstr(XItem.QtdeDescritaSubItemAuxilioIntegracao) + " " + mCstr(xitemOrder.name)
                                                                                Else
                                                                                    xitemOrder.name = mCstr(xitemOrder.name)
                                                                                End If
                                                                                Exit For
                                                                            End If
                                                                        Next

                                                                        ' Flavour lines, like other complement lines, get no
                                                                        ' IndiceAgru.
                                                                        listaItem.Add(xitemOrder)
                                                                    Next

                                                                Else
                                                                    ' A "G" after the first character of the raw
                                                                    ' reference flags the complement as free.
                                                                    ' RetornaMoventraNeemo records free complements with
                                                                    ' zero value.
                                                                    If compl.ref.IndexOf("G") > 0 Then
                                                                        compl.Gratis = True
                                                                    End If

                                                                    ' Observation references keep their "O" prefix
                                                                    ' followed by their digits. Every other reference is
                                                                    ' reduced to digits.
                                                                    If mCstr(compl.ref).Trim.IndexOf("O") >= 0 Then
                                                                        ' Example: "O12" stays "O12", while "12G" becomes
                                                                        ' "12" with the free flag set.
                                                                        compl.ref = "O" + RetornaSomenteNumero(mCstr(compl.ref))
                                                                    Else
                                                                        compl.ref = RetornaSomenteNumero(mCstr(compl.ref))
                                                                    End If

                                                                    ' Queued complements carry no value of their own.
                                                                    ' Price and total are zeroed before they are
                                                                    ' attached to the unit line.
                                                                    compl.price_un = "0"
                                                                    compl.total = "0"
                                                                    compl.IndiceAgru = Chr(ContGruposSub)
                                                                    compl.IdVinculo = ContVinculo
                                                                    listacomp.Add(compl)
                                                                End If
                                                            End If
                                                        End If

                                                    Else
                                                        ' Only unit main lines receive an IndiceAgru letter
                                                        ' in listaItem, and each unit uses its own letter,
                                                        ' so the search below finds the main line of this
                                                        ' unit.
                                                        If mCstr(compl.ref).Length = 0 Then
                                                            ' A complement with no reference and no price is
                                                            ' text only. It is appended as "\quantity title" to
                                                            ' the notes of this unit's main line, which is found
                                                            ' by its group letter.
                                                            listaItem.Find(Function(e) mCstr(e.IndiceAgru) = Chr(ContGruposAgru)).notes += "\" + mCstr(compl.quantity).Trim + " " + mCstr(compl.title)
                                                        End If
                                                    End If
                                                Next

                                                ' Each complement category of the unit gets its own
                                                ' letter, so RetornaMoventraNeemo can divide the
                                                ' unit quantity among the complements that share a
                                                ' letter.
                                                ContGruposSub += 1
                                            End If
                                        Next
                                    End If
                                End If

                            Else
                                ' Units whose references do not resolve to a product take this
                                ' branch. The item itself gets no line, and its referenced
                                ' complements become lines valued from PrecoUnitarioItem.
                                Dim PrecoUnitarioItem As Double = 0
                                ' PrecoUnitarioItem is the unit price of an item without a product. It is
                                ' the item total, or the sum of the complement totals when that
                                ' total is 0.
                                PrecoUnitarioItem = mCdec(item.total.Replace(",", "").Replace(".", ","))

                                If PrecoUnitarioItem = 0 Then
                                    If item.ComplementCategories IsNot Nothing Then
                                        If item.ComplementCategories.Count > 0 Then
                                            PrecoUnitarioItem = item.ComplementCategories.Sum(Function(e) e.Complements.Sum(Function(z) mCdec(z.total)))
                                        End If
                                    End If
                                End If

                                If item.ComplementCategories IsNot Nothing Then
                                    If item.ComplementCategories.Count > 0 Then
                                        Dim qtQuantPartes As Double = 0
                                        Dim ContCorrecao As Integer = 0
                                        Dim Notesitem As String
                                        For Each complementcat In item.ComplementCategories
                                            If complementcat.Complements IsNot Nothing Then
                                                For Each complARR In complementcat.Complements
                                                    Dim ProdTaltaTixCompl As New ProdutoTaltatix
                                                    If mCstr(complARR.ref).Trim.IndexOf("O") = -1 AndAlso mCint(RetornaSomenteNumero(mCstr(complARR.ref)), 0) > 0 AndAlso ProdTaltaTixCompl.RetornaProduto(RetornaSomenteNumero(mCstr(complARR.ref)), 1, "", 0, "", ProdTaltaTixCompl, False, False).CODIGO > 0 AndAlso ProdTaltaTixCompl.Vinculo.ToUpper <> "PIZZAS" Then
                                                        ContCorrecao += 1
                                                    End If
                                                Next
                                            End If
                                        Next

                                        ' This part count is the same as in the product branch.
                                        ' NumeroPartesPizza and Vinculo "PIZZAS" drive the shares
                                        ' below.
                                        For Each complementcat1 In item.ComplementCategories
                                            If complementcat1.Complements IsNot Nothing Then
                                                Dim cont As Integer = 0
                                                For Each complARR1 In complementcat1.Complements
                                                    If mCstr(complARR1.ref).Trim.IndexOf("O") = -1 And RetornaSomenteNumero(mCstr(complARR1.ref)).Trim.Length > 0 Then
                                                        Dim ProdTaltaTixCompl As New ProdutoTaltatix
                                                        ProdTaltaTixCompl = ProdTaltaTixCompl.RetornaProduto(RetornaSomenteNumero(complARR1.ref), 1, "", 0, "", Nothing, False, False)
                                                        If (ProdTaltaTixCompl.CODIGO > 0 And ProdTaltaTixCompl.Vinculo.ToUpper = "PIZZAS") Then
                                                            cont += mCdec(complARR1.quantity)
                                                            complARR1.Vinculo = "PIZZAS"
                                                        End If
                                                    End If

                                                Next
                                                complementcat1.NumeroPartesPizza = cont
                                            End If
                                        Next

                                        ' Notesitem starts from the item's own notes and grows
                                        ' with the titles of unreferenced complements as the
                                        ' categories are walked.
                                        Notesitem = mCstr(item.notes)
                                        ' The share is recomputed for each category from its own
                                        ' part count, using the same table as the product branch.
                                        ' A count above 5 keeps the share of the previous
                                        ' category.
                                        For Each complementcat2 In item.ComplementCategories
                                            If mCint(complementcat2.NumeroPartesPizza, 0) <= 1 Then
                                                qtQuantPartes = 1
                                            ElseIf mCint(complementcat2.NumeroPartesPizza, 0) = 2 Then
                                                qtQuantPartes = 0.5
                                            ElseIf mCint(complementcat2.NumeroPartesPizza, 0) = 3 Then
                                                qtQuantPartes = 0.33
                                            ElseIf mCint(complementcat2.NumeroPartesPizza, 0) = 4 Then
                                                qtQuantPartes = 0.25
                                            ElseIf mCint(complementcat2.NumeroPartesPizza, 0) = 5 Then
                                                qtQuantPartes = 0.2
                                            End If

                                            If complementcat2.Complements IsNot Nothing Then
                                                For Each compl In complementcat2.Complements
                                                    ' Every complement with a reference becomes a line
                                                    ' here, whether it is a product, an observation or
                                                    ' neither. Only complements without a reference are
                                                    ' reduced to text.
                                                    If mCstr(compl.ref).Length > 0 Then
                                                        Dim qtdcompl As Decimal = mCdec(compl.quantity)
                                                        ' One line is made per unit of the complement's
                                                        ' quantity.
                                                        For Quant As Decimal = 1 To qtdcompl
                                                            Dim XItemC As New ItemOrder
                                                            ' The "PIZZAS" mark was set on the complement during
                                                            ' the part count above.
                                                            If compl.Vinculo = "PIZZAS" Then
                                                                XItemC.notes = mCstr(XItemC.notes)
                                                                XItemC.IdVinculo = ContVinculo
                                                                XItemC.ref = mCstr(compl.ref)
                                                                XItemC.name = mCstr(compl.title)
                                                                If PrecoUnitarioItem > 0 Then

                                                                    ' A fraction in the flavour title takes priority
                                                                    ' over the part count: "1/2" → 0.5, "1/3" → 0.33,
                                                                    ' "1/4" → 0.25, "1/5" → 0.20, "3/4" → 0.75. They are
                                                                    ' tested in that order, so a title containing both
                                                                    ' "1/2" and "3/4" gets 0.5.
                                                                    If mCstr(compl.title).IndexOf("1/2") >= 0 Or mCstr(compl.title).IndexOf("1/3") >= 0 Or mCstr(compl.title).IndexOf("1/4") >= 0 Or mCstr(compl.title).IndexOf("1/5") >= 0 Or mCstr(compl.title).IndexOf("3/4") >= 0 Then
                                                                        If compl.title.IndexOf("1/2") >= 0 Then
                                                                            XItemC.quantity = "0.5"
                                                                        ElseIf compl.title.IndexOf("1/3") >= 0 Then
                                                                            XItemC.quantity = "0.33"
                                                                        ElseIf compl.title.IndexOf("1/4") >= 0 Then
                                                                            XItemC.quantity = "0.25"
                                                                        ElseIf compl.title.IndexOf("1/5") >= 0 Then
                                                                            XItemC.quantity = "0.20"
                                                                        ElseIf compl.title.IndexOf("3/4") >= 0 Then
                                                                            XItemC.quantity = "0.75"
                                                                        End If
                                                                    Else
                                                                        XItemC.quantity = qtQuantPartes
                                                                    End If

                                                                    ' With a unit price, every flavour line carries the
                                                                    ' whole PrecoUnitarioItem as both price and total. The share
                                                                    ' is carried only in the quantity.
                                                                    XItemC.total = PrecoUnitarioItem
                                                                    XItemC.price = PrecoUnitarioItem
                                                                Else
                                                                    ' Without a unit price, the flavour keeps its own
                                                                    ' price, quantity and total as received.
                                                                    XItemC.price = mCdec(RetornaValorFormatado(compl.price_un, False))
                                                                    XItemC.quantity = mCdec(RetornaValorFormatado(compl.quantity, False))
                                                                    XItemC.total = mCdec(compl.total.Replace(",", "").Replace(".", ","))
                                                                End If

                                                            Else
                                                                XItemC.notes = mCstr(XItemC.notes)
                                                                XItemC.IdVinculo = ContVinculo
                                                                XItemC.ref = mCstr(compl.ref)
                                                                XItemC.name = mCstr(compl.title)
                                                                ' Each pass of the quantity loop is one unit, so the
                                                                ' quantity is 1 here.
                                                                XItemC.quantity = 1
                                                                ' Non-pizza complements in a category that has pizza
                                                                ' parts are recorded at zero, leaving the value to
                                                                ' the flavour lines.
                                                                If complementcat2.NumeroPartesPizza > 0 Then
                                                                    XItemC.price = 0
                                                                    XItemC.total = 0
                                                                Else
                                                                    If PrecoUnitarioItem > 0 Then
                                                                        ' If this unit's lines collected so far already reach
                                                                        ' PrecoUnitarioItem, within a 0.05 tolerance for rounding,
                                                                        ' the complement keeps its own prices. Otherwise
                                                                        ' PrecoUnitarioItem is spread evenly over the item's
                                                                        ' referenced complements: total = PrecoUnitarioItem ÷ count
                                                                        ' and price = total ÷ quantity. Example: PrecoUnitarioItem
                                                                        ' 30.00, three referenced complements and quantity 2
                                                                        ' give a total of 10.00 and a price of 5.00.
                                                                        If listaItem.Where(Function(e) e.IdVinculo = ContVinculo).Sum(Function(e) Math.Round(CDbl(e.total), 2)) + 0.05 >= PrecoUnitarioItem Then
                                                                            XItemC.price = mCdec(compl.price_un.Replace(".", ","))
                                                                            XItemC.total = mCdec(compl.total.Replace(".", ","))
                                                                        Else
                                                                            ' The divisor counts every complement of the item
                                                                            ' with a non-blank ref, across all categories,
                                                                            ' including flavours and complements that are not
                                                                            ' products.
                                                                            If mCint(item.ComplementCategories.Sum(Function(e) e.Complements.Where(Function(z) z.ref.Trim.Length > 0).Count), 0) > 0 And mCdec(compl.quantity.Replace(".", ",")) > 0 Then
                                                                                XItemC.price = PrecoUnitarioItem / item.ComplementCategories.Sum(Function(e) e.Complements.Where(Function(z) z.ref.Trim.Length > 0).Count) / mCdec(compl.quantity.Replace(".", ","))
                                                                                XItemC.total = PrecoUnitarioItem / item.ComplementCategories.Sum(Function(e) e.Complements.Where(Function(z) z.ref.Trim.Length > 0).Count)

                                                                            Else
                                                                                ' Without a reference count, the whole
                                                                                ' PrecoUnitarioItem goes to this line. When the
                                                                                ' complement quantity is not positive, neither price
                                                                                ' nor total is set and the line keeps the values of
                                                                                ' a new ItemOrder.
                                                                                If mCdec(compl.quantity.Replace(".", ",")) > 0 Then
                                                                                    XItemC.price = PrecoUnitarioItem / mCdec(compl.quantity.Replace(".", ","))
                                                                                    XItemC.total = PrecoUnitarioItem

                                                                                End If


                                                                            End If
                                                                        End If
                                                                    Else
                                                                        ' Without a unit price, the complement keeps its own
                                                                        ' price and total, read with the dot replaced by a
                                                                        ' comma.
                                                                        XItemC.price = mCdec(compl.price_un.Replace(".", ","))
                                                                        XItemC.total = mCdec(compl.total.Replace(".", ","))
                                                                    End If

                                                                    ' If this line would push the running sum past
                                                                    ' PrecoUnitarioItem, its total is cut by the excess and its
                                                                    ' price recomputed. Example: lines summing 25.00,
                                                                    ' this total 10.00 and PrecoUnitarioItem 30.00 give an
                                                                    ' excess of 5.00, so the total becomes 5.00.
                                                                    If listaItem.Where(Function(e) e.IdVinculo = ContVinculo).Sum(Function(e) Math.Round(CDbl(e.total), 2)) + 0.05 < PrecoUnitarioItem Then

                                                                        If listaItem.Where(Function(e) e.IdVinculo = ContVinculo).Sum(Function(e) Math.Round(CDbl(e.total), 2)) + CDbl(XItemC.total) > PrecoUnitarioItem Then

                                                                            Dim valresto As Double = listaItem.Where(Function(e) e.IdVinculo = ContVinculo).Sum(Function(e) Math.Round(CDbl(e.total), 2)) + mCdec(XItemC.total) - PrecoUnitarioItem

                                                                            ' The line total drops by the excess, so the unit's
                                                                            ' lines add up to PrecoUnitarioItem.
                                                                            XItemC.total = CDbl(XItemC.total) - valresto

                                                                            ' price becomes total ÷ quantity, or the total
                                                                            ' itself when the quantity is not positive. Example:
                                                                            ' a cut total of 5.00 with quantity 2 gives 2.50.
                                                                            If mCdec(compl.quantity.Replace(".", ",")) > 0 Then

                                                                                XItemC.price = CDbl(XItemC.total) / mCdec(compl.quantity.Replace(".", ","))
                                                                            Else
                                                                                XItemC.price = XItemC.total
                                                                            End If

                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            XItemC.title = compl.title
                                                            listaItem.Add(XItemC)
                                                        Next
                                                    Else
                                                        ' Complements without a reference only add their
                                                        ' title to Notesitem.
                                                        Notesitem += "\" + compl.title
                                                    End If
                                                Next
                                            End If
                                        Next

                                        ' Notesitem, the item notes plus the titles of
                                        ' unreferenced complements, is appended to the notes of
                                        ' every line of this unit in listaItem at this point.
                                        For Each xitem1 In listaItem.Where(Function(e) e.IdVinculo = ContVinculo)
                                            ' A "\" is written before Notesitem even when
                                            ' Notesitem is empty, so every line of the unit gains
                                            ' at least that separator.
                                            xitem1.notes += "\" + Notesitem
                                        Next

                                    End If
                                End If
                            End If
                            ' Both counters advance once per unit, even when the unit produced no
                            ' line, so each unit has its own letter and link.
                            ContGruposAgru += 1
                            ContVinculo += 1
                        Next
                    Next
                    ' Each queued complement is attached to the first line with the same
                    ' IdVinculo. It goes into that line's last category, or into a new untitled
                    ' category when the line has none. A complement whose unit produced no line is
                    ' not attached anywhere.
                    If listacomp IsNot Nothing Then
                        ' Only the first line with a queued complement's IdVinculo receives it.
                        ' That is the unit's main line whenever one was added, since it is added
                        ' before the unit's complement lines. Otherwise it is the unit's first
                        ' complement line.
                        For Each obs1 As Complements In listacomp
                            For Each obs2 In listaItem
                                If obs2.IdVinculo = obs1.IdVinculo Then
                                    If obs2.ComplementCategories IsNot Nothing Then
                                        If obs2.ComplementCategories.Count > 0 Then
                                            ' The complement joins the last existing category of
                                            ' that line.
                                            obs2.ComplementCategories(obs2.ComplementCategories.Count - 1).Complements.Add(obs1)
                                        Else
                                            Dim complComp As New ComplementCategories
                                            complComp.title = ""
                                            complComp.NumeroPartesPizza = 0
                                            ' The list is created when the new category has none.
                                            If complComp.Complements Is Nothing Then
                                                complComp.Complements = New List(Of Complements)
                                            End If
                                            complComp.Complements.Add(obs1)
                                            If obs2.ComplementCategories Is Nothing Then
                                                obs2.ComplementCategories = New List(Of ComplementCategories)
                                            End If
                                            obs2.ComplementCategories.Add(complComp)
                                        End If
                                    Else
                                        Dim complComp As New ComplementCategories
                                        complComp.title = ""
                                        complComp.NumeroPartesPizza = 0
                                        If complComp.Complements Is Nothing Then
                                            complComp.Complements = New List(Of Complements)
                                        End If
                                        complComp.Complements.Add(obs1)
                                        If obs2.ComplementCategories Is Nothing Then
                                            obs2.ComplementCategories = New List(Of ComplementCategories)
                                        End If
                                        obs2.ComplementCategories.Add(complComp)
                                    End If
                                    Exit For
                                End If
                            Next

                        Next
                    End If

                    ' From here on, the order's item list is the flattened one: one line per unit
                    ' or flavour share. Anything that reads PedXNeemoPedido afterwards sees this
                    ' list, not the list as received.
                    PedXNeemoPedido.Order.ItemOrder = Nothing
                    PedXNeemoPedido.Order.ItemOrder = listaItem
                    ' The reset makes the letters on TMoventra lines start again at "A". Letters
                    ' given to complements during flattening are only used inside
                    ' RetornaMoventraNeemo, to match complements of the same category.
                    ContGruposSub = 65
                    ' listaobs holds the observation entries from "O" lines until the next product
                    ' line produces a record.
                    Dim listaobs As New List(Of ObsLancada)
                    ' This pass builds records from the flattened lines in the order they were
                    ' added: each unit line, then its complement and flavour lines.
                    For Each item As ItemOrder In listaItem
                        ' Only the digits of ref are passed as Id. The line itself goes along, so
                        ' RetornaMoventraNeemo can read its price, quantity, notes and attached
                        ' complements.
                        If mCstr(item.ref).Trim.IndexOf("O") = -1 And RetornaSomenteNumero(mCstr(item.ref)).Length > 0 Then
                            Id = RetornaSomenteNumero(item.ref)
                            ' After a product record is created, the observations collected from
                            ' earlier "O" lines are attached to the last TMoventra entry and the
                            ' pending list is cleared. An observation therefore belongs to the
                            ' next product line that yields a record, not to the line before it.
                            If RetornaMoventraNeemo(Id, item, Nothing, TMoventra, Contador, ContQuant, ContGruposSub, XEntrega, False) And listaobs.Count > 0 And TMoventra.Count > 0 Then
                                For Each xobs In listaobs
                                    TMoventra(TMoventra.Count - 1).ListaObsLancada.Add(xobs)
                                Next

                                listaobs.Clear()
                            End If
                        ElseIf mCstr(item.variacao_ref).Trim.IndexOf("O") = -1 And RetornaSomenteNumero(mCstr(item.variacao_ref)).Length > 0 Then
                            Id = RetornaSomenteNumero(item.variacao_ref)
                            If RetornaMoventraNeemo(Id, item, Nothing, TMoventra, Contador, ContQuant, ContGruposSub, XEntrega, False) And listaobs.Count > 0 And TMoventra.Count > 0 Then
                                For Each xobs In listaobs
                                    TMoventra(TMoventra.Count - 1).ListaObsLancada.Add(xobs)
                                Next

                                listaobs.Clear()
                            End If

                        Else
                            ' Lines whose reference contains "O" become ObsLancada entries
                            ' carrying the line's quantity and total, instead of becoming records.
                            If mCstr(item.ref).Trim.IndexOf("O") >= 0 And RetornaSomenteNumero(mCstr(item.ref)).Length > 0 Then
                                ' Lines with an "O" reference come from the branch for items
                                ' without a product, where every referenced complement becomes a
                                ' line. Observations still pending after the last product line
                                ' that yields a record are not attached anywhere.
                                Id = RetornaSomenteNumero(item.ref)
                                Dim xobs As New ObsLancada
                                ' The observation is looked up by the digits of the reference. A
                                ' result of Nothing or a code of 0 drops the line.
                                xobs = xobs.RetornaObsLancada(mCint(RetornaSomenteNumero(Id), 0), Nothing)
                                If xobs IsNot Nothing Then
                                    If xobs.CodObs > 0 Then
                                        xobs.CodObs = xobs.CodObs
                                        xobs.CodProduto = xobs.CodProduto
                                        xobs.configFracao = xobs.configFracao
                                        xobs.Descricao = xobs.Descricao
                                        xobs.DosagemVinculadaObs = xobs.DosagemVinculadaObs
                                        ' The registered observation's quantity and value are
                                        ' replaced by those of the flattened line.
                                        xobs.Quantidade = mCdec(item.quantity)
                                        xobs.Valor = mCdec(item.total)
                                        listaobs.Add(xobs)
                                    End If
                                End If
                            ElseIf mCstr(item.variacao_ref).Trim.IndexOf("O") >= 0 And RetornaSomenteNumero(mCstr(item.variacao_ref)).Length > 0 Then
                                Id = RetornaSomenteNumero(item.variacao_ref)
                                Dim xobs As New ObsLancada
                                xobs = xobs.RetornaObsLancada(mCint(RetornaSomenteNumero(Id), 0), Nothing)
                                If xobs IsNot Nothing Then
                                    If xobs.CodObs > 0 Then
                                        xobs.CodObs = xobs.CodObs
                                        xobs.CodProduto = xobs.CodProduto
                                        xobs.configFracao = xobs.configFracao
                                        xobs.Descricao = xobs.Descricao
                                        xobs.DosagemVinculadaObs = xobs.DosagemVinculadaObs
                                        xobs.Quantidade = mCdec(item.quantity)
                                        xobs.Valor = mCdec(item.total)
                                        listaobs.Add(xobs)
                                    End If

                                End If

                            End If
                        End If

                    Next
                End If
            End If
            ' PRecoTotalHalfFx is reassigned for every pizza unit and decides each flavour's QUANT
            ' below.
            Dim PRecoTotalHalfFx As Decimal = 0
            Dim precoItemSabor As Decimal = 0
            If PedXNeemoPedido.Order.PizzaOrders IsNot Nothing Then
                For Each pizzaOrder As PizzaOrders In PedXNeemoPedido.Order.PizzaOrders
                    ' Each unit of the pizza order is built separately, with its own
                    ' characteristics text, option total and flavour lines.
                    For kp As Integer = 1 To pizzaOrder.quantity

                        ' NomeCaracteristicas gathers "\title" for every size option and crust
                        ' that does not become its own record.
                        Dim NomeCaracteristicas As String = ""
                        ' precoCaracter sums the values of those options for a pizza without a
                        ' unit total.
                        Dim precoCaracter As Double = 0
                        ' precoItempizza holds the highest Maior fractional price seen so far in
                        ' this unit, starting from 0.
                        Dim precoItempizza As Double = 0
                        ' precoItem is the pizza's unit total. When it is positive, it is the
                        ' value of every flavour line and all option values are zeroed. When it is
                        ' 0, the values are built from the flavours and options.
                        Dim precoItem As Double = CDbl(FormatNumber(mCdec(pizzaOrder.total_un.Replace(",", "").Replace(".", ",")), 2))

                        If pizzaOrder.PizzaTamanho IsNot Nothing Then
                            ' The flavour count is read from the first size only.
                            PRecoTotalHalfFx = mCstr(pizzaOrder.PizzaTamanho(0).qtd_sabor)
                            For Each itemTamanho As PizzaTamanho In pizzaOrder.PizzaTamanho
                                If itemTamanho.ComplementCategories IsNot Nothing Then
                                    For Each complementPrinc In itemTamanho.ComplementCategories
                                        ' Each option of each size category is first tried as a
                                        ' record of its own.
                                        For Each compl In complementPrinc.Complements
                                            If RetornaSomenteNumero(mCstr(compl.ref)).Length > 0 Then
                                                Dim ContGruposAgruaux As Integer = ContGruposSub
                                                Id = RetornaSomenteNumero(compl.ref)
                                                ' When a size option becomes its own record, the
                                                ' group letter is restored, so the flavour lines
                                                ' that follow share the size line's letter even if
                                                ' its quantity closed a group. ZerarValor is set
                                                ' when the pizza has a unit total, so the option's
                                                ' value is not counted on top of the price placed on
                                                ' each flavour line.
                                                If RetornaMoventraNeemo(Id, Nothing, compl, TMoventra, Contador, ContQuant, ContGruposSub, XEntrega, IIf(precoItem > 0, True, False)) Then
                                                    ContGruposSub = ContGruposAgruaux
                                                Else
                                                    ' An option whose digits do not resolve to a product
                                                    ' becomes text on every flavour line, and its total
                                                    ' counts only when the pizza has no unit total.
                                                    NomeCaracteristicas += "\" + mCstr(compl.title)

                                                    If precoItem = 0 Then
                                                        precoCaracter += CDbl(FormatNumber(mCdec(compl.total.Replace(",", "").Replace(".", ",")), 2))
                                                    End If

                                                End If
                                            Else
                                                ' Options without digits are always text, with the
                                                ' same price rule.
                                                NomeCaracteristicas += "\" + mCstr(compl.title)

                                                If precoItem = 0 Then
                                                    precoCaracter += CDbl(FormatNumber(mCdec(compl.total.Replace(",", "").Replace(".", ",")), 2))
                                                End If

                                            End If

                                        Next
                                    Next
                                End If
                            Next
                        Else
                            ' When there is no size list, each flavour counts as a whole pizza.
                            PRecoTotalHalfFx = 1
                        End If

                        If pizzaOrder.PizzaMassa IsNot Nothing Then
                            For Each compl In pizzaOrder.PizzaMassa
                                If RetornaSomenteNumero(mCstr(compl.ref)).Length > 0 Then
                                    Dim ContGruposAgruaux As Integer = ContGruposSub
                                    Id = RetornaSomenteNumero(compl.ref)
                                    ' With both item and complement passed as Nothing,
                                    ' RetornaMoventraNeemo adds no record and returns False. Every
                                    ' crust therefore takes the Else branch: its title joins the
                                    ' characteristics text and, for a pizza without a unit total,
                                    ' its price joins precoCaracter.
                                    If RetornaMoventraNeemo(Id, Nothing, Nothing, TMoventra, Contador, ContQuant, ContGruposSub, XEntrega, IIf(precoItem > 0, True, False)) Then
                                        ContGruposSub = ContGruposAgruaux
                                    Else
                                        NomeCaracteristicas += "\" + mCstr(compl.title)

                                        If precoItem = 0 Then
                                            ' Crust values come from price, while the size options
                                            ' above use total.
                                            precoCaracter += CDbl(FormatNumber(mCdec(compl.price.Replace(",", "").Replace(".", ",")), 2))
                                        End If

                                    End If
                                Else
                                    NomeCaracteristicas += "\" + mCstr(compl.title)
                                    If precoItem = 0 Then
                                        precoCaracter += CDbl(FormatNumber(mCdec(compl.price.Replace(",", "").Replace(".", ",")), 2))
                                    End If

                                End If
                            Next
                        End If

                        ' Flavours are processed in descending order of the price field. The first
                        ' one processed gets the 0.334 share of a three-flavour pizza and sets the
                        ' reference price for Maior products.
                        Dim ListaOrdenadaPrecoSabor As List(Of PizzaSabor) = pizzaOrder.PizzaSabor.OrderByDescending(Function(x) mCdec(mCstr(x.price).Replace(",", "").Replace(".", ","))).ToList

                        ' ContSabores counts flavours that produced a record, so the 0.334 share
                        ' goes to the first flavour that resolves to a product.
                        Dim ContSabores As Integer = 1

                        ' Flavours with equal prices keep their received order, because
                        ' OrderByDescending is a stable sort.
                        For Each itemSabor In ListaOrdenadaPrecoSabor
                            ' Flavours with neither reference are skipped and produce no line.
                            If RetornaSomenteNumero(mCstr(itemSabor.ref)).Length > 0 Or RetornaSomenteNumero(mCstr(itemSabor.ref_sabor_tamanho)).Length > 0 Then
                                Dim ProdTaltaTix As New ProdutoTaltatix
                                If RetornaSomenteNumero(mCstr(itemSabor.ref)).Length > 0 Then
                                    ' This lookup also passes the flavour title and price, as the
                                    ' combo, award and additional lookups do.
                                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(itemSabor.ref, 1, mCstr(itemSabor.title), CDbl(mCdec(itemSabor.price.Replace(",", "").Replace(".", ","))), "", Nothing, False, False)
                                Else
                                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(itemSabor.ref_sabor_tamanho, 1, mCstr(itemSabor.title), CDbl(mCdec(itemSabor.price.Replace(",", "").Replace(".", ","))), "", Nothing, False, False)
                                End If

                                If ProdTaltaTix.CODIGO > 0 Then
                                    Dim xMoventraPizza As New MovEntra
                                    xMoventraPizza.idvinculo = ContVinculo
                                    xMoventraPizza.NUMERO = Contador
                                    xMoventraPizza.PRODUTO = ProdTaltaTix.CODIGO
                                    ' Each flavour's share comes from qtd_sabor of the first size.
                                    ' With three flavours the first line gets 0.334 and the others
                                    ' 0.333, so the shares sum to exactly 1.000. Any count other
                                    ' than 2 to 5, including a missing size list, gives each
                                    ' flavour a whole unit.
                                    If PRecoTotalHalfFx = 2 Then
                                        xMoventraPizza.QUANT = 0.5
                                    ElseIf PRecoTotalHalfFx = 3 Then
                                        If ContSabores = 1 Then
                                            xMoventraPizza.QUANT = 0.334
                                        Else
                                            xMoventraPizza.QUANT = 0.333
                                        End If
                                    ElseIf PRecoTotalHalfFx = 4 Then

                                        xMoventraPizza.QUANT = 0.25

                                    ElseIf PRecoTotalHalfFx = 5 Then

                                        xMoventraPizza.QUANT = 0.2
                                    Else

                                        xMoventraPizza.QUANT = 1
                                    End If

                                    ' The fields below follow the pattern repeated across this
                                    ' file: Aplicacao "I", EMPRESA "1", PROCESSADO "N", printer
                                    ' flags "X", and kitchen, department, fiscal and printer
                                    ' columns copied from the product.
                                    xMoventraPizza.Aplicacao = "I"
                                    xMoventraPizza.CLIENTE = XEntrega.CLIENTE
                                    xMoventraPizza.DATAC = XEntrega.DATAC
                                    xMoventraPizza.EMPRESA = "1"
                                    xMoventraPizza.FUNCIONAR = Operador
                                    ' HORA is the current time even for a scheduled order, unlike
                                    ' XEntrega.HORA.
                                    xMoventraPizza.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                    xMoventraPizza.NomeVended = NomeOperador
                                    ' NomeCaracteristicas already starts with "\" when it has
                                    ' entries. A pizza without notes and with one crust option
                                    ' "Fina" therefore gets "\\Fina" before the flavour's own
                                    ' observation.
                                    xMoventraPizza.OBS = mCstr(pizzaOrder.notes) + "\" + NomeCaracteristicas + mCstr(itemSabor.ObsSabor)
                                    ' precoCaracter, the summed price of unlinked size and crust
                                    ' options, is written to VALOBS on every flavour line of the
                                    ' unit, not split among them.
                                    xMoventraPizza.VALOBS = precoCaracter + mCdec(itemSabor.ValorObsSabor)
                                    xMoventraPizza.PROCESSADO = "N"
                                    xMoventraPizza.CANCELA = ""
                                    xMoventraPizza.CODOBS = ""
                                    xMoventraPizza.COMBO = ""
                                    xMoventraPizza.COZA = mCstr(ProdTaltaTix.COZINHA)
                                    xMoventraPizza.COZB = mCstr(ProdTaltaTix.COZINHE)
                                    xMoventraPizza.COZC = mCstr(ProdTaltaTix.COZINHI)
                                    xMoventraPizza.DEPART = mCstr(ProdTaltaTix.DEPART)
                                    xMoventraPizza.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                                    xMoventraPizza.GRUPO = ""
                                    xMoventraPizza.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                                    xMoventraPizza.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                                    xMoventraPizza.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                                    xMoventraPizza.IMPRESSE = "X"
                                    xMoventraPizza.IMPRESSO = "X"
                                    xMoventraPizza.IMPRESSI = "X"
                                    xMoventraPizza.impresseWinVideo = "X"
                                    xMoventraPizza.impressoWinVideo = "X"
                                    ' MAIOR is copied from the product and also steers the pricing
                                    ' rule below.
                                    xMoventraPizza.MAIOR = ProdTaltaTix.Maior
                                    xMoventraPizza.MAQUINO = VMaquina
                                    xMoventraPizza.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                                    xMoventraPizza.TIPO = "0"
                                    xMoventraPizza.WINVIDEO = ""
                                    xMoventraPizza.DESCRITIVO = mCstr(itemSabor.title)
                                    If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                        xMoventraPizza.OBS += "\Vem Buscar"
                                    End If

                                    ' A pizza with a unit total records that whole total on every
                                    ' flavour line and zeroes the size and crust records. The
                                    ' flavour's share is carried only in QUANT.
                                    If precoItem > 0 Then
                                        xMoventraPizza.VALOR = precoItem
                                    Else

                                        ' For products flagged Maior, fractional flavours all take
                                        ' the highest flavour price. The first flavour sets
                                        ' precoItempizza, and that price is reused on later
                                        ' flavours while it is the larger one. Example: halves
                                        ' priced 50.00 and 40.00 are both recorded at 50.00.
                                        ' Whole-pizza flavours and products without the Maior flag
                                        ' keep their own price.
                                        If ProdTaltaTix.Maior = "S" And (xMoventraPizza.QUANT > 0 And xMoventraPizza.QUANT < 1) Then
                                            If precoItempizza > CDbl(mCdec(itemSabor.price.Replace(",", "").Replace(".", ","))) Then
                                                xMoventraPizza.VALOR = precoItempizza
                                            Else
                                                xMoventraPizza.VALOR = CDbl(mCdec(itemSabor.price.Replace(",", "").Replace(".", ",")))
                                                precoItempizza = xMoventraPizza.VALOR
                                            End If

                                        Else
                                            xMoventraPizza.VALOR = CDbl(mCdec(itemSabor.price.Replace(",", "").Replace(".", ",")))

                                        End If
                                    End If



                                    ' VALORREAL starts equal to VALOR, and both grow together with
                                    ' the prices of the flavour's complements.
                                    xMoventraPizza.VALORREAL = xMoventraPizza.VALOR
                                    ContSabores += 1

                                    ' A flavour complement becomes a registered observation when
                                    ' its digits match an Observac code. Every flavour complement
                                    ' is appended to OBS as "quantity title", and its price_un is
                                    ' added to the value only when the pizza has no unit total.
                                    If itemSabor.ComplementCategories IsNot Nothing Then
                                        For Each complementcat In itemSabor.ComplementCategories
                                            If complementcat.Complements IsNot Nothing Then
                                                For Each compl In complementcat.Complements
                                                    If mCstr(compl.ref).Length > 0 Then
                                                        Dim ObsLancada As New Observac
                                                        ObsLancada = ObsLancada.RetornaObservacao(CInt(mCint(RetornaSomenteNumero(compl.ref), 0)))
                                                        If ObsLancada IsNot Nothing Then
                                                            If ObsLancada.CODIGO > 0 Then
                                                                Dim XObsL As New ObsLancada
                                                                XObsL.CodObs = ObsLancada.CODIGO
                                                                XObsL.CodProduto = ObsLancada.ProdutoEstoque
                                                                XObsL.configFracao = ObsLancada.ConfigFracao
                                                                XObsL.Descricao = ObsLancada.DESCRICAO
                                                                XObsL.DosagemVinculadaObs = ObsLancada.QtdeVinculoAoProduto
                                                                ' The observation keeps the complement's total,
                                                                ' while the line value below grows by price_un.
                                                                XObsL.Quantidade = mCdec(compl.quantity)
                                                                XObsL.Valor = mCdec(compl.total)
                                                                xMoventraPizza.ListaObsLancada.Add(XObsL)
                                                            End If
                                                        End If
                                                    End If
                                                    ' Unlike RetornaMoventraNeemo, this appends the
                                                    ' title even for complements that matched an
                                                    ' observation.
                                                    xMoventraPizza.OBS += IIf(xMoventraPizza.OBS.Length > 0, "\", "") + mCstr(compl.quantity) + " " + mCstr(compl.title)
                                                    If precoItem = 0 Then
                                                        xMoventraPizza.VALOR += CDbl(mCdec(compl.price_un.Replace(",", "").Replace(".", ",")))
                                                        xMoventraPizza.VALORREAL += CDbl(mCdec(compl.price_un.Replace(",", "").Replace(".", ",")))
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If

                                    ContQuant += xMoventraPizza.QUANT
                                    xMoventraPizza.INDICEAGRU = Chr(ContGruposSub)
                                    ' Group letters close when the running quantity reaches 0.96
                                    ' instead of 1, so shares that were rounded down still fill a
                                    ' group. Three thirds of 0.33 sum to 0.99 and move the next
                                    ' line to a new letter, while a single 0.5 leaves the group
                                    ' open for the second half. The same test appears wherever
                                    ' ContQuant grows, and every copy must use the same threshold
                                    ' or the lines of one pizza end up under different letters.
                                    If ContQuant >= 0.96 Then
                                        ContGruposSub += 1
                                        ContQuant = 0
                                    End If

                                    TMoventra.Add(xMoventraPizza)
                                End If

                            End If
                        Next
                    Next

                    ' ContVinculo advances once per pizza order, after all of its kp units, so
                    ' every unit of a multi-quantity pizza order shares one IdVinculo.
                    ContVinculo += 1
                Next
            End If


            If PedXNeemoPedido.Order.ComboOrders IsNot Nothing Then
                For Each comboOrder As ComboOrders In PedXNeemoPedido.Order.ComboOrders
                    ' Combos without digits in ref produce nothing, but ContVinculo still advances
                    ' for them.
                    If RetornaSomenteNumero(mCstr(comboOrder.ref)).Length > 0 Then
                        Dim ProdTaltaTix As New ProdutoTaltatix
                        ' The raw ref is looked up, with the combo title and unit total as extra
                        ' arguments.
                        ProdTaltaTix = ProdTaltaTix.RetornaProduto(comboOrder.ref, 1, mCstr(comboOrder.combo_title), CDbl(mCdec(comboOrder.total_un.Replace(",", "").Replace(".", ","))), "", Nothing, False, False)

                        If ProdTaltaTix.CODIGO > 0 Then
                            Dim xMoventraPizza As New MovEntra
                            xMoventraPizza.idvinculo = ContVinculo
                            xMoventraPizza.NUMERO = Contador
                            ' The combo header line carries no value. The value sits on the combo
                            ' item lines, each priced at itemCombo.price.
                            xMoventraPizza.VALOR = 0
                            xMoventraPizza.VALORREAL = 0
                            xMoventraPizza.PRODUTO = ProdTaltaTix.CODIGO
                            ' The combo header carries the whole combo quantity on one line. It is
                            ' not expanded per unit like plain items.
                            xMoventraPizza.QUANT = CDbl(mCdec(comboOrder.quantity.Replace(",", "").Replace(".", ",")))
                            xMoventraPizza.Aplicacao = "I"
                            xMoventraPizza.CLIENTE = XEntrega.CLIENTE
                            xMoventraPizza.DATAC = XEntrega.DATAC
                            xMoventraPizza.EMPRESA = "1"
                            xMoventraPizza.FUNCIONAR = Operador
                            xMoventraPizza.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                            xMoventraPizza.NomeVended = NomeOperador
                            xMoventraPizza.OBS = mCstr(comboOrder.combo_title)
                            xMoventraPizza.PROCESSADO = "N"
                            xMoventraPizza.CANCELA = ""
                            xMoventraPizza.CODOBS = ""
                            xMoventraPizza.COMBO = ""
                            xMoventraPizza.COZA = mCstr(ProdTaltaTix.COZINHA)
                            xMoventraPizza.COZB = mCstr(ProdTaltaTix.COZINHE)
                            xMoventraPizza.DEPART = mCstr(ProdTaltaTix.DEPART)
                            xMoventraPizza.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                            xMoventraPizza.GRUPO = ""
                            xMoventraPizza.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                            xMoventraPizza.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                            xMoventraPizza.IMPRESSE = "X"
                            xMoventraPizza.IMPRESSO = "X"
                            xMoventraPizza.impresseWinVideo = "X"
                            xMoventraPizza.impressoWinVideo = "X"
                            xMoventraPizza.MAIOR = ProdTaltaTix.Maior
                            xMoventraPizza.MAQUINO = VMaquina
                            xMoventraPizza.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                            xMoventraPizza.TIPO = "0"
                            xMoventraPizza.WINVIDEO = ""
                            xMoventraPizza.DESCRITIVO = mCstr(comboOrder.combo_title)
                            If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                xMoventraPizza.OBS += "\Vem Buscar"
                            End If

                            ' Example: starting from an empty group, a combo of quantity 1 closes
                            ' its letter at once, so the header gets one letter and each item of
                            ' quantity 1 gets the next ones. A quantity of 0.5 leaves the letter
                            ' open for the first item.
                            ContQuant += xMoventraPizza.QUANT
                            xMoventraPizza.INDICEAGRU = Chr(ContGruposSub)
                            If ContQuant >= 0.96 Then
                                ContGruposSub += 1
                                ContQuant = 0
                            End If

                            TMoventra.Add(xMoventraPizza)
                            ' Items are added only when the combo's own ref resolved to a product,
                            ' because this block sits inside that test.
                            If comboOrder.ComboItens IsNot Nothing Then
                                For Each itemCombo As ComboItens In comboOrder.ComboItens
                                    ' Items need a non-blank ref, but unlike the header they are
                                    ' not required to contain digits before the lookup.
                                    If mCstr(itemCombo.ref).Length > 0 Then
                                        Dim ProdTaltaTix1 As New ProdutoTaltatix
                                        ProdTaltaTix1 = ProdTaltaTix1.RetornaProduto(itemCombo.ref, 1, mCstr(itemCombo.item_name), CDbl(mCdec(itemCombo.price.Replace(",", "").Replace(".", ","))), "", Nothing, False, False)

                                        If ProdTaltaTix1.CODIGO > 0 Then
                                            Dim xMoventra As New MovEntra
                                            xMoventra.idvinculo = ContVinculo
                                            xMoventra.NUMERO = Contador
                                            xMoventra.VALOR = FormatNumber(mCdec(itemCombo.price.Replace(",", "").Replace(".", ",")), 2)
                                            xMoventra.VALORREAL = FormatNumber(mCdec(itemCombo.price.Replace(",", "").Replace(".", ",")), 2)
                                            xMoventra.PRODUTO = ProdTaltaTix1.CODIGO
                                            ' Each combo item takes the combo's quantity, kept to
                                            ' three decimals.
                                            xMoventra.QUANT = FormatNumber(mCdec(comboOrder.quantity.Replace(",", "").Replace(".", ",")), 3)
                                            xMoventra.Aplicacao = "I"
                                            xMoventra.CLIENTE = XEntrega.CLIENTE
                                            xMoventra.DATAC = XEntrega.DATAC
                                            xMoventra.EMPRESA = "1"
                                            xMoventra.FUNCIONAR = Operador
                                            xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            xMoventra.NomeVended = NomeOperador
                                            ' Combo items get no notes.
                                            xMoventra.OBS = ""
                                            xMoventra.PROCESSADO = "N"
                                            xMoventra.CANCELA = ""
                                            xMoventra.CODOBS = ""
                                            xMoventra.COMBO = ""
                                            xMoventra.COZA = mCstr(ProdTaltaTix1.COZINHA)
                                            xMoventra.COZB = mCstr(ProdTaltaTix1.COZINHE)
                                            xMoventra.COZC = mCstr(ProdTaltaTix1.COZINHI)
                                            xMoventra.DEPART = mCstr(ProdTaltaTix1.DEPART)
                                            xMoventra.FISCAL = mCstr(ProdTaltaTix1.FISCAL)
                                            xMoventra.GRUPO = ""
                                            xMoventra.IMPRA = mCstr(ProdTaltaTix1.IMPRESSO)
                                            xMoventra.IMPRB = mCstr(ProdTaltaTix1.IMPRESSE)
                                            xMoventra.IMPRC = mCstr(ProdTaltaTix1.IMPRESSI)
                                            xMoventra.IMPRESSE = "X"
                                            xMoventra.IMPRESSO = "X"
                                            xMoventra.IMPRESSI = "X"
                                            xMoventra.impresseWinVideo = "X"
                                            xMoventra.impressoWinVideo = "X"
                                            xMoventra.MAIOR = ""
                                            xMoventra.MAQUINO = VMaquina
                                            xMoventra.NOMEPROD = mCstr(ProdTaltaTix1.NOME)
                                            xMoventra.TIPO = "0"
                                            xMoventra.WINVIDEO = ""
                                            xMoventra.DESCRITIVO = mCstr(itemCombo.item_name)

                                            ContQuant += xMoventra.QUANT
                                            xMoventra.INDICEAGRU = Chr(ContGruposSub)
                                            If ContQuant >= 0.96 Then
                                                ContGruposSub += 1
                                                ContQuant = 0
                                            End If

                                            TMoventra.Add(xMoventra)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If

                    ' ContVinculo advances once per combo, so the header and all of its items
                    ' share one link.
                    ContVinculo += 1
                Next
            End If

            ' All promotions, and the award line after them, share the ContVinculo value current
            ' when this section starts, because it is not advanced here. Each promotion gives an
            ' optional header line, then one line per unit of each product, each followed by that
            ' unit's option lines.
            If PedXNeemoPedido.Order.PromotionGroupOrders IsNot Nothing Then
                For Each item In PedXNeemoPedido.Order.PromotionGroupOrders

                    Dim ProdTaltaTix As New ProdutoTaltatix
                    ' The promotion header is recorded only when its ref is entirely numeric and
                    ' resolves to a product. Its products and options are added either way.
                    If TemNumeroESomenteNumero(mCstr(item.ref)) Then
                        ' The result is not assigned here. The next test reads CODIGO from the
                        ' object passed as the sixth argument, so it depends on the lookup filling
                        ' that object.
                        ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(item.ref), 1, "", 0, "", ProdTaltaTix, False, False)
                    End If
                    ' The header is added only when ref is entirely numeric and the lookup above
                    ' produced a code.
                    If (TemNumeroESomenteNumero(mCstr(item.ref))) And ProdTaltaTix.CODIGO > 0 Then
                        Dim xMoventraPROMOCAO As New MovEntra
                        xMoventraPROMOCAO.idvinculo = ContVinculo
                        xMoventraPROMOCAO.NUMERO = Contador
                        ' The header is valued at item.value, and the product and option lines
                        ' below add their own subtotals.
                        xMoventraPROMOCAO.VALOR = CDbl(mCdec(RetornaValorFormatado(mCstr(item.value), False)))
                        xMoventraPROMOCAO.VALORREAL = xMoventraPROMOCAO.VALOR
                        xMoventraPROMOCAO.PRODUTO = ProdTaltaTix.CODIGO
                        ' The header takes the promotion quantity as received, so a quantity of 2
                        ' gives one line of 2.
                        xMoventraPROMOCAO.QUANT = CDbl(mCdec(RetornaValorFormatado(mCstr(item.quantity), False)))
                        xMoventraPROMOCAO.Aplicacao = "I"
                        xMoventraPROMOCAO.CLIENTE = XEntrega.CLIENTE
                        xMoventraPROMOCAO.DATAC = XEntrega.DATAC
                        xMoventraPROMOCAO.EMPRESA = "1"
                        xMoventraPROMOCAO.FUNCIONAR = Operador
                        xMoventraPROMOCAO.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        xMoventraPROMOCAO.NomeVended = NomeOperador
                        ' Header notes come from the promotion's notes.
                        xMoventraPROMOCAO.OBS = mCstr(item.notes)
                        xMoventraPROMOCAO.PROCESSADO = "N"
                        xMoventraPROMOCAO.CANCELA = ""
                        xMoventraPROMOCAO.CODOBS = ""
                        xMoventraPROMOCAO.COMBO = ""
                        xMoventraPROMOCAO.COZA = mCstr(ProdTaltaTix.COZINHA)
                        xMoventraPROMOCAO.COZB = mCstr(ProdTaltaTix.COZINHE)
                        xMoventraPROMOCAO.DEPART = mCstr(ProdTaltaTix.DEPART)
                        xMoventraPROMOCAO.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                        xMoventraPROMOCAO.GRUPO = ""
                        xMoventraPROMOCAO.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                        xMoventraPROMOCAO.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                        xMoventraPROMOCAO.IMPRESSE = "X"
                        xMoventraPROMOCAO.IMPRESSO = "X"
                        xMoventraPROMOCAO.impresseWinVideo = "X"
                        xMoventraPROMOCAO.impressoWinVideo = "X"
                        xMoventraPROMOCAO.MAIOR = ProdTaltaTix.Maior
                        xMoventraPROMOCAO.MAQUINO = VMaquina
                        xMoventraPROMOCAO.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                        xMoventraPROMOCAO.TIPO = "0"
                        xMoventraPROMOCAO.WINVIDEO = ""
                        xMoventraPROMOCAO.DESCRITIVO = mCstr(item.name)
                        If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                            xMoventraPROMOCAO.OBS += "\Vem Buscar"
                        End If
                        ' Starting from an empty group, a header of quantity 1 or more closes its
                        ' letter at once, so the promotion's products start on a new letter.
                        ContQuant += xMoventraPROMOCAO.QUANT
                        xMoventraPROMOCAO.INDICEAGRU = Chr(ContGruposSub)
                        If ContQuant >= 0.96 Then
                            ContGruposSub += 1
                            ContQuant = 0
                        End If

                        TMoventra.Add(xMoventraPROMOCAO)

                    End If
                    If item.Products IsNot Nothing Then
                        For Each itemProdPromo In item.Products
                            ' Each unit of a promotion product repeats its line and the lines of
                            ' its options.
                            For J As Integer = 1 To CInt(mCdec(RetornaValorFormatado(itemProdPromo.quantity, False)))
                                Dim ProdTaltaTixPromo As New ProdutoTaltatix

                                ' QtdeSabores counts the promotion's products whose ref is
                                ' entirely numeric and positive and resolves to a product with
                                ' Vinculo "PIZZAS". It is recounted for every unit, and each
                                ' lookup writes into ProdTaltaTixPromo.
                                Dim QtdeSabores As Decimal = CDec(item.Products.Count(Function(u) TemNumeroESomenteNumero(mCstr(u.ref)) AndAlso mCint(RetornaSomenteNumero(mCstr(u.ref)), 0) > 0 AndAlso ProdTaltaTixPromo.RetornaProduto(RetornaSomenteNumero(mCstr(u.ref)), 1, "", 0, "", ProdTaltaTixPromo, False, False).CODIGO > 0 AndAlso ProdTaltaTixPromo.Vinculo.Trim.ToUpper = "PIZZAS"))
                                ' The count leaves the last looked-up product in
                                ' ProdTaltaTixPromo, so a fresh object is made before this
                                ' product's own lookup.
                                ProdTaltaTixPromo = New ProdutoTaltatix

                                If TemNumeroESomenteNumero(mCstr(itemProdPromo.ref)) Then
                                    If mCint(RetornaSomenteNumero(mCstr(itemProdPromo.ref)), 0) > 0 Then
                                        ' As with the header, the lookup result is read from the
                                        ' object passed as the sixth argument.
                                        ProdTaltaTixPromo.RetornaProduto(RetornaSomenteNumero(itemProdPromo.ref), 1, "", 0, "", ProdTaltaTixPromo, False, False)
                                    End If
                                End If


                                ' A product that is not found gets no line, but its options below
                                ' are still processed.
                                If ProdTaltaTixPromo.CODIGO > 0 Then
                                    Dim xMoventraPROMOCAO As New MovEntra
                                    xMoventraPROMOCAO.idvinculo = ContVinculo
                                    xMoventraPROMOCAO.NUMERO = Contador
                                    ' Each promotion product unit is valued at its subtotal.
                                    xMoventraPROMOCAO.VALOR = CDbl(mCdec(RetornaValorFormatado(mCstr(itemProdPromo.subtotal), False)))

                                    xMoventraPROMOCAO.VALORREAL = xMoventraPROMOCAO.VALOR
                                    xMoventraPROMOCAO.PRODUTO = ProdTaltaTixPromo.CODIGO
                                    ' Three flavours give 0.333 each, 0.999 in total. That still
                                    ' reaches the 0.96 threshold and closes the letter after the
                                    ' third.
                                    If QtdeSabores = 2 Then
                                        xMoventraPROMOCAO.QUANT = 0.5
                                    ElseIf QtdeSabores = 3 Then
                                        xMoventraPROMOCAO.QUANT = 0.333
                                    ElseIf QtdeSabores = 4 Then
                                        xMoventraPROMOCAO.QUANT = 0.25
                                    ElseIf QtdeSabores = 5 Then
                                        xMoventraPROMOCAO.QUANT = 0.2
                                    Else
                                        xMoventraPROMOCAO.QUANT = 1
                                    End If

                                    xMoventraPROMOCAO.Aplicacao = "I"
                                    xMoventraPROMOCAO.CLIENTE = XEntrega.CLIENTE
                                    xMoventraPROMOCAO.DATAC = XEntrega.DATAC
                                    xMoventraPROMOCAO.EMPRESA = "1"
                                    xMoventraPROMOCAO.FUNCIONAR = Operador
                                    xMoventraPROMOCAO.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                    xMoventraPROMOCAO.NomeVended = NomeOperador
                                    xMoventraPROMOCAO.OBS = ""
                                    ' Options with no reference of any kind only add their title
                                    ' to this line's notes.
                                    For Each OB In itemProdPromo.Options
                                        ' An option with any reference stays out of the notes,
                                        ' whether or not that reference later becomes a record.
                                        If mCstr(OB.ref).Trim.Length = 0 And mCstr(OB.ref_variacao).Trim.Length = 0 Then
                                            xMoventraPROMOCAO.OBS += "\" + mCstr(OB.title)
                                        End If
                                    Next
                                    xMoventraPROMOCAO.PROCESSADO = "N"
                                    xMoventraPROMOCAO.CANCELA = ""
                                    xMoventraPROMOCAO.CODOBS = ""
                                    xMoventraPROMOCAO.COMBO = ""
                                    xMoventraPROMOCAO.COZA = mCstr(ProdTaltaTixPromo.COZINHA)
                                    xMoventraPROMOCAO.COZB = mCstr(ProdTaltaTixPromo.COZINHE)
                                    xMoventraPROMOCAO.DEPART = mCstr(ProdTaltaTixPromo.DEPART)
                                    xMoventraPROMOCAO.FISCAL = mCstr(ProdTaltaTixPromo.FISCAL)
                                    xMoventraPROMOCAO.GRUPO = ""
                                    xMoventraPROMOCAO.IMPRA = mCstr(ProdTaltaTixPromo.IMPRESSO)
                                    xMoventraPROMOCAO.IMPRB = mCstr(ProdTaltaTixPromo.IMPRESSE)
                                    xMoventraPROMOCAO.IMPRESSE = "X"
                                    xMoventraPROMOCAO.IMPRESSO = "X"
                                    xMoventraPROMOCAO.impresseWinVideo = "X"
                                    xMoventraPROMOCAO.impressoWinVideo = "X"
                                    xMoventraPROMOCAO.MAIOR = ProdTaltaTix.Maior
                                    xMoventraPROMOCAO.MAQUINO = VMaquina
                                    xMoventraPROMOCAO.NOMEPROD = mCstr(ProdTaltaTixPromo.NOME)
                                    xMoventraPROMOCAO.TIPO = "0"
                                    xMoventraPROMOCAO.WINVIDEO = ""
                                    xMoventraPROMOCAO.DESCRITIVO = mCstr(itemProdPromo.name)

                                    If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                        xMoventraPROMOCAO.OBS += "\Vem Buscar"
                                    End If
                                    ContQuant += xMoventraPROMOCAO.QUANT
                                    xMoventraPROMOCAO.INDICEAGRU = Chr(ContGruposSub)
                                    If ContQuant >= 0.96 Then
                                        ContGruposSub += 1
                                        ContQuant = 0
                                    End If

                                    TMoventra.Add(xMoventraPROMOCAO)
                                End If

                                If itemProdPromo.Options IsNot Nothing Then
                                    ' precosub counts this product's options that resolve to
                                    ' pizza-linked products. With 2 to 5 such options, each
                                    ' option's quantity is scaled by 0.5, 0.333, 0.25 or 0.2.
                                    ' Example: two pizza options of quantity 1 give two lines of
                                    ' 0.5.
                                    Dim precosub As Decimal = CDec(itemProdPromo.Options.Count(Function(e) (TemNumeroESomenteNumero(mCstr(e.ref)) Or TemNumeroESomenteNumero(mCstr(e.ref_sabor_tamanho)) Or TemNumeroESomenteNumero(mCstr(e.ref_variacao))) AndAlso (mCint(RetornaSomenteNumero(mCstr(e.ref)), 0) > 0 Or mCint(RetornaSomenteNumero(mCstr(e.ref_sabor_tamanho)), 0) > 0 Or mCint(RetornaSomenteNumero(mCstr(e.ref_variacao)), 0) > 0) AndAlso ProdTaltaTixPromo.RetornaProduto(IIf(mCint(RetornaSomenteNumero(mCstr(e.ref)), 0) > 0, RetornaSomenteNumero(mCstr(e.ref)), IIf(mCint(RetornaSomenteNumero(mCstr(e.ref_sabor_tamanho)), 0) > 0, RetornaSomenteNumero(mCstr(e.ref_sabor_tamanho)), RetornaSomenteNumero(mCstr(e.ref_variacao)))), 1, "", 0, "", ProdTaltaTixPromo, False, False).CODIGO > 0 AndAlso ProdTaltaTixPromo.Vinculo.Trim.ToUpper = "PIZZAS"))
                                    ' The count has overwritten ProdTaltaTixPromo after this
                                    ' product's record was already added, and each option is
                                    ' looked up into its own OpProdTaltaTixPromo.
                                    For Each itemProdOp In itemProdPromo.Options
                                        Dim OpProdTaltaTixPromo As New ProdutoTaltatix
                                        Dim reffinalOP As String = ""
                                        ' An option's reference is chosen in this order: ref, then
                                        ' ref_sabor_tamanho, then ref_variacao. Each must be
                                        ' entirely numeric with a positive value.
                                        If (TemNumeroESomenteNumero(mCstr(itemProdOp.ref)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref)), 0) > 0)) Or (TemNumeroESomenteNumero(mCstr(itemProdOp.ref_sabor_tamanho)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref_sabor_tamanho)), 0) > 0)) Or (TemNumeroESomenteNumero(mCstr(itemProdOp.ref_variacao)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref_variacao)), 0) > 0)) Then
                                            If TemNumeroESomenteNumero(mCstr(itemProdOp.ref)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref)), 0) > 0) Then
                                                reffinalOP = itemProdOp.ref
                                            ElseIf TemNumeroESomenteNumero(mCstr(itemProdOp.ref_sabor_tamanho)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref_sabor_tamanho)), 0) > 0) Then
                                                reffinalOP = itemProdOp.ref_sabor_tamanho
                                            ElseIf TemNumeroESomenteNumero(mCstr(itemProdOp.ref_variacao)) AndAlso (mCint(RetornaSomenteNumero(mCstr(itemProdOp.ref_variacao)), 0) > 0) Then
                                                reffinalOP = itemProdOp.ref_variacao
                                            End If

                                        End If

                                        ' An option whose references are all blank, non-numeric or
                                        ' zero gets no record here.
                                        If reffinalOP.Trim.Length > 0 Then

                                            OpProdTaltaTixPromo.RetornaProduto(RetornaSomenteNumero(reffinalOP), 1, "", 0, "", OpProdTaltaTixPromo, False, False)
                                            If OpProdTaltaTixPromo.CODIGO > 0 Then
                                                Dim xMoventraPROMOCAO1 As New MovEntra
                                                xMoventraPROMOCAO1.idvinculo = ContVinculo
                                                xMoventraPROMOCAO1.NUMERO = Contador
                                                ' Options are valued at their subtotal.
                                                xMoventraPROMOCAO1.VALOR = CDbl(mCdec(RetornaValorFormatado(itemProdOp.subtotal, False)))

                                                xMoventraPROMOCAO1.VALORREAL = xMoventraPROMOCAO1.VALOR
                                                xMoventraPROMOCAO1.PRODUTO = OpProdTaltaTixPromo.CODIGO

                                                If precosub = 2 Then
                                                    xMoventraPROMOCAO1.QUANT = 0.5 * CDbl(mCdec(RetornaValorFormatado(itemProdOp.quantity, False)))
                                                ElseIf precosub = 3 Then
                                                    xMoventraPROMOCAO1.QUANT = 0.333 * CDbl(mCdec(RetornaValorFormatado(itemProdOp.quantity, False)))
                                                ElseIf precosub = 4 Then
                                                    xMoventraPROMOCAO1.QUANT = 0.25 * CDbl(mCdec(RetornaValorFormatado(itemProdOp.quantity, False)))
                                                ElseIf precosub = 5 Then
                                                    xMoventraPROMOCAO1.QUANT = 0.2 * CDbl(mCdec(RetornaValorFormatado(itemProdOp.quantity, False)))
                                                Else
                                                    ' With fewer than 2 or more than 5 pizza options,
                                                    ' each option keeps its own quantity.
                                                    xMoventraPROMOCAO1.QUANT = CDbl(mCdec(RetornaValorFormatado(itemProdOp.quantity, False)))

                                                End If


                                                xMoventraPROMOCAO1.Aplicacao = "I"
                                                xMoventraPROMOCAO1.CLIENTE = XEntrega.CLIENTE
                                                xMoventraPROMOCAO1.DATAC = XEntrega.DATAC
                                                xMoventraPROMOCAO1.EMPRESA = "1"
                                                xMoventraPROMOCAO1.FUNCIONAR = Operador
                                                xMoventraPROMOCAO1.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                xMoventraPROMOCAO1.NomeVended = NomeOperador
                                                xMoventraPROMOCAO1.PROCESSADO = "N"
                                                xMoventraPROMOCAO1.CANCELA = ""
                                                xMoventraPROMOCAO1.CODOBS = ""
                                                xMoventraPROMOCAO1.COMBO = ""
                                                xMoventraPROMOCAO1.COZA = mCstr(OpProdTaltaTixPromo.COZINHA)
                                                xMoventraPROMOCAO1.COZB = mCstr(OpProdTaltaTixPromo.COZINHE)
                                                xMoventraPROMOCAO1.DEPART = mCstr(OpProdTaltaTixPromo.DEPART)
                                                xMoventraPROMOCAO1.FISCAL = mCstr(OpProdTaltaTixPromo.FISCAL)
                                                xMoventraPROMOCAO1.GRUPO = ""
                                                xMoventraPROMOCAO1.IMPRA = mCstr(OpProdTaltaTixPromo.IMPRESSO)
                                                xMoventraPROMOCAO1.IMPRB = mCstr(OpProdTaltaTixPromo.IMPRESSE)
                                                xMoventraPROMOCAO1.IMPRESSE = "X"
                                                xMoventraPROMOCAO1.IMPRESSO = "X"
                                                xMoventraPROMOCAO1.impresseWinVideo = "X"
                                                xMoventraPROMOCAO1.impressoWinVideo = "X"
                                                xMoventraPROMOCAO1.MAIOR = ProdTaltaTix.Maior
                                                xMoventraPROMOCAO1.MAQUINO = VMaquina
                                                xMoventraPROMOCAO1.NOMEPROD = mCstr(OpProdTaltaTixPromo.NOME)
                                                xMoventraPROMOCAO1.TIPO = "0"
                                                xMoventraPROMOCAO1.WINVIDEO = ""
                                                xMoventraPROMOCAO1.DESCRITIVO = mCstr(itemProdOp.title)

                                                If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                                    xMoventraPROMOCAO1.OBS += "\Vem Buscar"
                                                End If
                                                ContQuant += xMoventraPROMOCAO1.QUANT
                                                xMoventraPROMOCAO1.INDICEAGRU = Chr(ContGruposSub)
                                                If ContQuant >= 0.96 Then
                                                    ContGruposSub += 1
                                                    ContQuant = 0
                                                End If

                                                TMoventra.Add(xMoventraPROMOCAO1)
                                            End If
                                        End If

                                    Next
                                End If
                            Next
                        Next
                    End If

                Next
            End If

            'ADICIONAR FIDELIDADE
            If PedXNeemoPedido.Order.FidelityProgram IsNot Nothing Then
                ' The loyalty award is recorded as one line with quantity 1 and no value.
                If RetornaSomenteNumero(mCstr(PedXNeemoPedido.Order.FidelityProgram.ref)).Length > 0 Then
                    Dim ProdTaltaTix As New ProdutoTaltatix
                    ' The lookup uses the award item's text and a price of 0 as extra arguments.
                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(PedXNeemoPedido.Order.FidelityProgram.ref), 1, mCstr(PedXNeemoPedido.Order.FidelityProgram.award_item), 0, "", Nothing, False, False)
                    If ProdTaltaTix.CODIGO > 0 Then
                        Dim xMoventra As New MovEntra
                        xMoventra.idvinculo = ContVinculo
                        xMoventra.NUMERO = Contador
                        xMoventra.VALOR = 0
                        xMoventra.VALORREAL = 0
                        xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                        xMoventra.QUANT = 1
                        xMoventra.Aplicacao = "I"
                        xMoventra.CLIENTE = XEntrega.CLIENTE
                        xMoventra.DATAC = XEntrega.DATAC
                        xMoventra.EMPRESA = "1"
                        xMoventra.FUNCIONAR = Operador
                        xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        xMoventra.NomeVended = NomeOperador
                        ' OBS carries award_item, while DESCRITIVO below carries award.
                        xMoventra.OBS = mCstr(PedXNeemoPedido.Order.FidelityProgram.award_item)
                        xMoventra.PROCESSADO = "N"
                        xMoventra.CANCELA = ""
                        xMoventra.CODOBS = ""
                        xMoventra.COMBO = ""
                        xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                        xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                        xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                        xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                        xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                        xMoventra.GRUPO = ""
                        xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                        xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                        xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                        xMoventra.IMPRESSE = "X"
                        xMoventra.IMPRESSO = "X"
                        xMoventra.IMPRESSI = "X"
                        xMoventra.impresseWinVideo = "X"
                        xMoventra.impressoWinVideo = "X"
                        xMoventra.MAIOR = ProdTaltaTix.Maior
                        xMoventra.MAQUINO = VMaquina
                        xMoventra.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                        xMoventra.TIPO = "0"
                        xMoventra.WINVIDEO = ""
                        xMoventra.DESCRITIVO = mCstr(PedXNeemoPedido.Order.FidelityProgram.award)
                        If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                            xMoventra.OBS += "\Vem Buscar"
                        End If
                        ' From this section on, each record advances the letter unconditionally.
                        ' ContQuant still grows but is no longer tested.
                        ContQuant += xMoventra.QUANT
                        xMoventra.INDICEAGRU = Chr(ContGruposSub)
                        ' The award line always closes its group letter, whatever the value of
                        ' ContQuant.
                        ContGruposSub += 1
                        TMoventra.Add(xMoventra)
                        ' ContVinculo advances only when the award line was added.
                        ContVinculo += 1
                    End If
                End If
            End If

            'Adicionar ADICIONAL DE RESERVA
            If PedXNeemoPedido.Order.OrderAdditionals IsNot Nothing Then
                ' TituloAddPessoas is recomputed for each group of additionals.
                Dim TituloAddPessoas As String = ""
                ' ObsAdd accumulates across all groups and is written to the delivery once, after
                ' the loop.
                Dim ObsAdd As String = ""
                For Each itemADD In PedXNeemoPedido.Order.OrderAdditionals
                    ' This one question title is replaced by a short label. Any other title is
                    ' used as received.
                    If itemADD.title.Trim.ToUpper = "O PEDIDO SERIA PARA QUANTAS PESSOAS?" Then
                        TituloAddPessoas = "Nº Pessoas Pedido" + "-"
                    Else
                        TituloAddPessoas = itemADD.title.Trim
                    End If


                    Dim ProdTaltaTix As New ProdutoTaltatix
                    For Each addi2 In itemADD.Additionals
                        ' Only additionals whose ref contains digits are treated as products, and
                        ' the rest are text answers.
                        If RetornaSomenteNumero(mCstr(addi2.ref)).Length > 0 Then
                            ' Once an additional with a product reference is found, the group
                            ' title is cleared, so text answers after it in the same group are
                            ' written without the title.
                            TituloAddPessoas = ""
                            ' The lookup uses the digits, with the additional's title and unit
                            ' price as extra arguments.
                            ProdTaltaTix = ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(addi2.ref), 1, mCstr(addi2.title), CDbl(mCdec(addi2.price_un.Replace(",", "").Replace(".", ","))), "", Nothing, False, False)
                            If ProdTaltaTix.CODIGO > 0 Then
                                Dim xMoventra As New MovEntra
                                xMoventra.idvinculo = ContVinculo
                                xMoventra.NUMERO = Contador
                                ' The value is the unit price and the quantity is kept to three
                                ' decimals. All records of this section share one ContVinculo.
                                xMoventra.VALOR = FormatNumber(mCdec(addi2.price_un.Replace(",", "").Replace(".", ",")), 2)
                                xMoventra.VALORREAL = FormatNumber(mCdec(addi2.price_un.Replace(",", "").Replace(".", ",")), 2)
                                xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                                xMoventra.QUANT = FormatNumber(mCdec(addi2.quantity.Replace(",", "").Replace(".", ",")), 3)
                                xMoventra.Aplicacao = "I"
                                xMoventra.CLIENTE = XEntrega.CLIENTE
                                xMoventra.DATAC = XEntrega.DATAC
                                xMoventra.EMPRESA = "1"
                                xMoventra.FUNCIONAR = Operador
                                xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                xMoventra.NomeVended = NomeOperador
                                ' OBS is the additional's title, and DESCRITIVO is the product
                                ' name.
                                xMoventra.OBS = mCstr(addi2.title)
                                xMoventra.PROCESSADO = "N"
                                xMoventra.CANCELA = ""
                                xMoventra.CODOBS = ""
                                xMoventra.COMBO = ""
                                xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                                xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                                xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                                xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                                xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                                xMoventra.GRUPO = ""
                                xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                                xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                                xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                                xMoventra.IMPRESSE = "X"
                                xMoventra.IMPRESSO = "X"
                                xMoventra.IMPRESSI = "X"
                                xMoventra.impresseWinVideo = "X"
                                xMoventra.impressoWinVideo = "X"
                                xMoventra.MAIOR = ProdTaltaTix.Maior
                                xMoventra.MAQUINO = VMaquina
                                xMoventra.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                                xMoventra.TIPO = "0"
                                xMoventra.WINVIDEO = ""
                                xMoventra.DESCRITIVO = ProdTaltaTix.NOME
                                If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                    xMoventra.OBS += "\Vem Buscar"
                                End If
                                ContQuant += xMoventra.QUANT
                                xMoventra.INDICEAGRU = Chr(ContGruposSub)
                                ContGruposSub += 1
                                TMoventra.Add(xMoventra)

                            End If
                        Else
                            ' Text-only additionals build ObsAdicionalPedido as "title  answer"
                            ' entries separated by "\".
                            If ObsAdd.Trim.Length > 0 Then
                                ' Example: group "A" answered "x", then group "B" answered "y",
                                ' gives "A  x\B  y". The fixed question gives "Nº Pessoas Pedido-
                                ' 4" for an answer of "4".
                                ObsAdd = ObsAdd.Trim + "\" + TituloAddPessoas.Trim + "  " + addi2.title.Trim
                            Else
                                ' When an earlier product additional cleared the title, the entry
                                ' is just two spaces and the answer.
                                ObsAdd = TituloAddPessoas.Trim + "  " + addi2.title.Trim
                            End If

                        End If
                    Next
                Next
                ' ObsAdicionalPedido is overwritten even when no text answer was found, and is
                ' then left empty.
                XEntrega.ObsAdicionalPedido = ObsAdd
                ' ContVinculo advances once for all additionals together.
                ContVinculo += 1
            End If

            'ADICIONAR VOUCHER
            If PedXNeemoPedido.Order.Vouchers IsNot Nothing Then
                If PedXNeemoPedido.Order.Vouchers.Count > 0 Then
                    ' ContVinculo is not advanced in this section, so all gift lines and the extra
                    ' fee line that follows share one idvinculo.
                    For Each itemVouch As Vouchers In PedXNeemoPedido.Order.Vouchers
                        ' A voucher with a gift reference adds a free line of quantity 1. Its
                        ' NOMEPROD comes from the voucher's gift text, not from the product name.
                        If RetornaSomenteNumero(mCstr(itemVouch.voucher_brinde_ref)).Length > 0 Then
                            Dim ProdTaltaTix As New ProdutoTaltatix
                            ' Only the digits of the gift reference are looked up.
                            ProdTaltaTix = ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(itemVouch.voucher_brinde_ref), 1, "", 0, "", Nothing, False, False)
                            If ProdTaltaTix.CODIGO > 0 Then
                                Dim xMoventra As New MovEntra
                                xMoventra.idvinculo = ContVinculo
                                xMoventra.NUMERO = Contador
                                xMoventra.VALOR = 0
                                xMoventra.VALORREAL = 0
                                xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                                xMoventra.QUANT = 1
                                xMoventra.Aplicacao = "I"
                                xMoventra.CLIENTE = XEntrega.CLIENTE
                                xMoventra.DATAC = XEntrega.DATAC
                                xMoventra.EMPRESA = "1"
                                xMoventra.FUNCIONAR = Operador
                                xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                xMoventra.NomeVended = NomeOperador
                                xMoventra.OBS = ""
                                xMoventra.PROCESSADO = "N"
                                xMoventra.CANCELA = ""
                                xMoventra.CODOBS = ""
                                xMoventra.COMBO = ""
                                xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                                xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                                xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                                xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                                xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                                xMoventra.GRUPO = ""
                                xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                                xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                                xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                                xMoventra.IMPRESSE = "X"
                                xMoventra.IMPRESSO = "X"
                                xMoventra.IMPRESSI = "X"
                                xMoventra.impresseWinVideo = "X"
                                xMoventra.impressoWinVideo = "X"
                                xMoventra.MAIOR = ProdTaltaTix.Maior
                                xMoventra.MAQUINO = VMaquina
                                xMoventra.NOMEPROD = mCstr(itemVouch.voucher_brinde)
                                xMoventra.TIPO = "0"
                                xMoventra.WINVIDEO = ""
                                xMoventra.DESCRITIVO = ProdTaltaTix.NOME
                                If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                                    xMoventra.OBS += "\Vem Buscar"
                                End If
                                ContQuant += xMoventra.QUANT
                                xMoventra.INDICEAGRU = Chr(ContGruposSub)
                                ContGruposSub += 1
                                TMoventra.Add(xMoventra)
                            End If
                        End If
                    Next
                End If

            End If
            ' An extra fee becomes a fiscal line on the configured product VProdImpComissaoNoCF,
            ' with no kitchen or printer flags. When no product is configured, or the fee is not
            ' positive, the fee is added to TARIFA instead, which adds 0 when there is no fee.
            If mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.taxa_extra, False)) > 0 And VProdImpComissaoNoCF > 0 Then
                Dim xMoventra As New MovEntra
                xMoventra.idvinculo = ContVinculo
                xMoventra.NUMERO = Contador
                xMoventra.VALOR = mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.taxa_extra, False))
                xMoventra.VALORREAL = mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.taxa_extra, False))
                ' The configured product code is used directly, without a product lookup.
                xMoventra.PRODUTO = VProdImpComissaoNoCF
                xMoventra.QUANT = 1
                xMoventra.Aplicacao = "I"
                xMoventra.CLIENTE = XEntrega.CLIENTE
                xMoventra.DATAC = XEntrega.DATAC
                xMoventra.EMPRESA = "1"
                xMoventra.FUNCIONAR = Operador
                xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                xMoventra.NomeVended = NomeOperador
                xMoventra.OBS = ""
                xMoventra.PROCESSADO = "N"
                xMoventra.CANCELA = ""
                xMoventra.CODOBS = ""
                xMoventra.COMBO = ""
                xMoventra.COZA = "N"
                xMoventra.COZB = "N"
                xMoventra.COZC = "N"
                xMoventra.DEPART = ""
                ' This is the only place in the file that sets FISCAL directly. The other records
                ' copy it from the product.
                xMoventra.FISCAL = "F"
                xMoventra.GRUPO = ""
                xMoventra.IMPRA = ""
                xMoventra.IMPRB = ""
                xMoventra.IMPRC = ""
                xMoventra.IMPRESSE = ""
                xMoventra.IMPRESSO = ""
                xMoventra.IMPRESSI = ""
                xMoventra.impresseWinVideo = ""
                xMoventra.impressoWinVideo = ""
                xMoventra.MAIOR = ""
                xMoventra.MAQUINO = VMaquina
                ' The fee's title names the line in both NOMEPROD and DESCRITIVO.
                xMoventra.NOMEPROD = mCstr(PedXNeemoPedido.Order.taxa_extra_title)
                xMoventra.TIPO = "0"
                xMoventra.WINVIDEO = ""
                xMoventra.DESCRITIVO = mCstr(PedXNeemoPedido.Order.taxa_extra_title)
                If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                    xMoventra.OBS += "\Vem Buscar"
                End If
                ContQuant += xMoventra.QUANT
                xMoventra.INDICEAGRU = Chr(ContGruposSub)
                ContGruposSub += 1
                TMoventra.Add(xMoventra)
            Else
                XEntrega.TARIFA += CDbl(mCdec(RetornaValorFormatado(PedXNeemoPedido.Order.taxa_extra, False)))
            End If

            ' Any exception ends the conversion. The function then returns False, the Boolean
            ' default, and XEntrega, TMoventra, XCliente and the order object are left in whatever
            ' state they had reached.
            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Creates MovEntra records for one flattened item (XItem) or one pizza option (ZYAdic) and
    ''' appends them to TMoventra. J is the current group letter code and ContQuant the running
    ''' quantity, both shared with the caller. Returns True when at least one record was added. Any
    ''' exception returns False.
    ''' </summary>
    Public Function RetornaMoventraNeemo(ByVal XRefProd As String, _
                                         ByVal XItem As ItemOrder, _
                                         ByVal ZYAdic As Complements, _
                                         ByRef TMoventra As List(Of MovEntra), _
                                         ByRef Contador As Integer, _
                                         ByRef ContQuant As Double, _
                                         ByRef J As Integer, _
                                         ByVal XEntrega As Entrega, _
                                         Optional ByVal ZerarValor As Boolean = False) As Boolean
        ' The XItem part and the ZYAdic part are independent. Callers in this file fill at most
        ' one of them.
        Try
            ' NovoProd is set True at each append, in any branch.
            Dim NovoProd As Boolean = False
            If XItem IsNot Nothing Then

                ' An item takes one of three paths: its digits resolve to a product, its digits do
                ' not resolve, or it has no digits at all. Only the first path gives the item a
                ' record of its own.
                If RetornaSomenteNumero(XRefProd).Length > 0 Then
                    Dim ProdTaltaTix As New ProdutoTaltatix
                    ' Callers in this file already pass digits, and RetornaSomenteNumero is
                    ' applied again here.
                    ProdTaltaTix = ProdTaltaTix.RetornaProduto(RetornaSomenteNumero(XRefProd), 1, "", 0, "", Nothing, False, False)
                    If ProdTaltaTix.CODIGO > 0 Then
                        Dim xMoventra As New MovEntra
                        ' The record's idvinculo is the unit's link number, assigned during
                        ' flattening.
                        xMoventra.idvinculo = XItem.IdVinculo
                        xMoventra.NUMERO = Contador
                        ' ZerarValor records the line and its complement values as 0.
                        If ZerarValor Then
                            xMoventra.VALOR = 0
                            xMoventra.VALORREAL = 0
                        Else
                            ' The line value is the unit price when positive, otherwise the item
                            ' total.
                            If mCdec(XItem.price.Replace(".", ",")) > 0 Then
                                xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                                xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                            Else
                                xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(XItem.total, False)), 2)
                                xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(XItem.total, False)), 2)
                            End If
                        End If

                        xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                        ' A fraction in the name overrides the quantity and also rewrites
                        ' XItem.quantity: "1/2" → 0.5, "1/3" → 0.33, "1/4" → 0.25, "1/5" → 0.20.
                        If XItem.name.IndexOf("1/2") >= 0 Or XItem.name.IndexOf("1/3") >= 0 Or XItem.name.IndexOf("1/4") >= 0 Or XItem.name.IndexOf("1/5") >= 0 Then
                            If XItem.name.IndexOf("1/2") >= 0 Then
                                ' XItem is the same object held in Order.ItemOrder, so the
                                ' rewritten quantity is visible there after the call.
                                XItem.quantity = "0.5"
                            ElseIf XItem.name.IndexOf("1/3") >= 0 Then
                                XItem.quantity = "0.33"
                            ElseIf XItem.name.IndexOf("1/4") >= 0 Then
                                XItem.quantity = "0.25"
                            ElseIf XItem.name.IndexOf("1/5") >= 0 Then
                                XItem.quantity = "0.20"
                            End If
                        End If
                        ' The quantity is kept to two decimals, so 0.333 becomes 0.33.
                        xMoventra.QUANT = FormatNumber(mCdec(RetornaValorFormatado(XItem.quantity, False)), 2)
                        xMoventra.Aplicacao = "I"
                        xMoventra.CLIENTE = XEntrega.CLIENTE
                        xMoventra.DATAC = XEntrega.DATAC
                        xMoventra.EMPRESA = "1"
                        xMoventra.FUNCIONAR = Operador
                        xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        xMoventra.NomeVended = NomeOperador
                        ' OBS starts with the unit's notes, which may already include "\quantity
                        ' title" text or Notesitem added during flattening.
                        xMoventra.OBS = mCstr(XItem.notes)
                        xMoventra.PROCESSADO = "N"
                        xMoventra.CANCELA = ""
                        xMoventra.CODOBS = ""
                        xMoventra.COMBO = ""
                        xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                        xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                        xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                        xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                        xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                        xMoventra.GRUPO = ""
                        xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                        xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                        xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                        xMoventra.IMPRESSE = "X"
                        xMoventra.IMPRESSO = "X"
                        xMoventra.IMPRESSI = "X"
                        xMoventra.impresseWinVideo = "X"
                        xMoventra.impressoWinVideo = "X"
                        xMoventra.MAIOR = ProdTaltaTix.Maior
                        xMoventra.MAQUINO = VMaquina
                        xMoventra.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                        xMoventra.TIPO = "0"
                        xMoventra.WINVIDEO = ""
                        xMoventra.DESCRITIVO = XItem.name
                        ' "\Vem Buscar" goes after the notes and before the complement texts
                        ' appended below.
                        If XEntrega.OBS.IndexOf("Vem Buscar") >= 0 Then
                            xMoventra.OBS += "\Vem Buscar"
                        End If

                        NovoProd = True

                        ' Each complement attached to the unit during flattening adds text,
                        ' possibly an observation, and its total to this one record. None becomes
                        ' a separate record here.
                        If XItem.ComplementCategories IsNot Nothing Then
                            For Each complCat In XItem.ComplementCategories
                                If complCat.Complements IsNot Nothing Then
                                    For Each compl In complCat.Complements
                                        Dim obslan As Boolean = False

                                        ' A complement becomes a registered observation
                                        ' (ObsLancada) when its digits match an Observac code.
                                        ' Otherwise it appears only as "quantity title" text in
                                        ' OBS.
                                        If compl.ref.Length > 0 Then

                                            Dim ObsLancada As New Observac
                                            ObsLancada = ObsLancada.RetornaObservacao(CInt(mCint(RetornaSomenteNumero(compl.ref), 0)))
                                            If ObsLancada IsNot Nothing Then
                                                If ObsLancada.CODIGO > 0 Then
                                                    Dim XObsL As New ObsLancada
                                                    XObsL.CodObs = ObsLancada.CODIGO
                                                    XObsL.CodProduto = ObsLancada.ProdutoEstoque
                                                    XObsL.configFracao = ObsLancada.ConfigFracao
                                                    XObsL.Descricao = ObsLancada.DESCRICAO
                                                    XObsL.DosagemVinculadaObs = ObsLancada.QtdeVinculoAoProduto
                                                    ' The observation keeps the complement's quantity
                                                    ' and, unless ZerarValor is set, its total.
                                                    XObsL.Quantidade = mCdec(RetornaValorFormatado(compl.quantity, False))

                                                    If ZerarValor Then
                                                        XObsL.Valor = 0
                                                    Else
                                                        XObsL.Valor = mCdec(RetornaValorFormatado(compl.total, False))
                                                    End If
                                                    xMoventra.ListaObsLancada.Add(XObsL)
                                                    obslan = True
                                                    ' A matched observation is written to OBS with its
                                                    ' registered description instead of the complement
                                                    ' title.
                                                    xMoventra.OBS += IIf(xMoventra.OBS.Length > 0, "\", "") + mCstr(compl.quantity) + " " + ObsLancada.DESCRICAO.Trim
                                                End If

                                            End If
                                        End If

                                        If obslan = False Then
                                            xMoventra.OBS += IIf(xMoventra.OBS.Length > 0, "\", "") + mCstr(compl.quantity) + " " + mCstr(compl.title)
                                        End If

                                        ' Complement totals are added to the line value. Example:
                                        ' a price of 20.00 with complements of 3.00 and 2.00 gives
                                        ' 25.00. Complements queued during flattening had price_un
                                        ' and total set to "0", so they add nothing.
                                        If ZerarValor Then
                                            xMoventra.VALOR = 0
                                            xMoventra.VALORREAL = 0
                                        Else
                                            xMoventra.VALOR += FormatNumber(mCdec(RetornaValorFormatado(compl.total, False)), 2)
                                            xMoventra.VALORREAL += FormatNumber(mCdec(RetornaValorFormatado(compl.total, False)), 2)
                                        End If

                                    Next
                                End If
                            Next
                        End If
                        ContQuant += xMoventra.QUANT

                        ' A record takes the current letter before the threshold test, so the
                        ' record that completes a group still belongs to that group.
                        xMoventra.INDICEAGRU = Chr(J)
                        ' Example: lines of 0.5 and 0.5 reach 1.0, so the second line still takes
                        ' the current letter and the next record starts a new one.
                        If ContQuant >= 0.96 Then
                            J = J + 1
                            ContQuant = 0
                        End If
                        TMoventra.Add(xMoventra)

                    ElseIf XItem.ComplementCategories IsNot Nothing Then

                        ' When the item's ref has digits but is not a product, each complement
                        ' that is a product becomes its own record and the item itself gets none.
                        For Each complCat In XItem.ComplementCategories
                            If complCat.Complements IsNot Nothing Then
                                ' TContguposcomp starts at 1 and is recounted for every new letter
                                ' met in this category.
                                Dim TContguposcomp As Decimal = 1
                                Dim ContguposcompOLD As String = ""
                                ' XOBS holds the titles of non-product complements seen earlier in
                                ' the category, so each record carries only the titles that came
                                ' before it.
                                Dim XOBS As String = ""
                                For Each compl In complCat.Complements
                                    If compl.ref.Length > 0 Then
                                        ProdTaltaTix = New ProdutoTaltatix
                                        ' XRefProd is a ByVal parameter, so reusing it here does
                                        ' not change the caller's Id.
                                        XRefProd = compl.ref
                                        ' The complement's ref is looked up as stored, without
                                        ' reducing it to digits.
                                        ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                                        If ProdTaltaTix.CODIGO > 0 Then
                                            ' This counts the complements that share this
                                            ' complement's group letter, recounting whenever the
                                            ' letter changes, and the item quantity is divided
                                            ' among them. Example: quantity 1 and two complements
                                            ' with letter "B" give 0.5 each.
                                            If ContguposcompOLD <> compl.IndiceAgru Then
                                                TContguposcomp = complCat.Complements.Where(Function(x) x.IndiceAgru = compl.IndiceAgru).Count
                                                ContguposcompOLD = compl.IndiceAgru
                                            End If

                                            Dim xMoventra As New MovEntra
                                            xMoventra.idvinculo = compl.IdVinculo
                                            xMoventra.NUMERO = Contador
                                            ' The value is decided in this order: free complement,
                                            ' then ZerarValor, then the complement's own price,
                                            ' then the parent's price.
                                            If compl.Gratis Then
                                                xMoventra.VALOR = 0
                                                xMoventra.VALORREAL = 0
                                            ElseIf ZerarValor Then
                                                xMoventra.VALOR = 0
                                                xMoventra.VALORREAL = 0
                                            ElseIf mCdec(compl.price_un) > 0 Then
                                                xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(compl.price_un, False)), 2)
                                                xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(compl.price_un, False)), 2)
                                            Else
                                                xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                                                xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                                            End If
                                            ' Keeps the divisor at 1 or more.
                                            If TContguposcomp = 0 Then
                                                TContguposcomp = 1
                                            End If
                                            xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                                            xMoventra.QUANT = FormatNumber(mCdec(RetornaValorFormatado(XItem.quantity, False)) / TContguposcomp, 2)
                                            xMoventra.Aplicacao = "I"
                                            xMoventra.CLIENTE = XEntrega.CLIENTE
                                            xMoventra.DATAC = XEntrega.DATAC
                                            xMoventra.EMPRESA = "1"
                                            xMoventra.FUNCIONAR = Operador
                                            xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            xMoventra.NomeVended = NomeOperador
                                            xMoventra.OBS = XOBS
                                            xMoventra.PROCESSADO = "N"
                                            xMoventra.CANCELA = ""
                                            xMoventra.CODOBS = ""
                                            xMoventra.COMBO = ""
                                            xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                                            xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                                            xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                                            xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                                            xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                                            xMoventra.GRUPO = ""
                                            xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                                            xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                                            xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                                            xMoventra.IMPRESSE = "X"
                                            xMoventra.IMPRESSO = "X"
                                            xMoventra.IMPRESSI = "X"
                                            xMoventra.impresseWinVideo = "X"
                                            xMoventra.impressoWinVideo = "X"
                                            xMoventra.MAIOR = ProdTaltaTix.Maior
                                            xMoventra.MAQUINO = VMaquina
                                            xMoventra.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                                            xMoventra.TIPO = "0"
                                            xMoventra.WINVIDEO = ""
                                            xMoventra.DESCRITIVO = compl.title
                                            NovoProd = True


                                            ContQuant += xMoventra.QUANT
                                            xMoventra.INDICEAGRU = Chr(J)
                                            If ContQuant >= 0.96 Then
                                                J = J + 1
                                                ContQuant = 0
                                            End If
                                            TMoventra.Add(xMoventra)
                                        Else
                                            XOBS += IIf(XOBS.Trim.Length > 0, "\", "") + compl.title
                                        End If


                                    End If
                                Next
                            End If
                        Next
                    End If
                Else

                    ' When the item's ref has no digits, product complements become records valued
                    ' at the parent price. Each complement's quantity is divided by the number of
                    ' complements in its category, referenced or not. Example: three complements
                    ' and quantity 1 give 0.33 each.
                    If XItem.ComplementCategories IsNot Nothing Then

                        For Each complCat In XItem.ComplementCategories
                            If complCat.Complements IsNot Nothing Then
                                ' The divisor is fixed for the whole category and counts every
                                ' complement in it, with or without a reference.
                                Dim TContguposcomp As Decimal = CDec(complCat.Complements.Count)
                                Dim XOBS As String = ""
                                For Each compl In complCat.Complements
                                    If compl.ref.Length > 0 Then
                                        Dim ProdTaltaTix As New ProdutoTaltatix
                                        XRefProd = compl.ref
                                        ProdTaltaTix = ProdTaltaTix.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                                        If ProdTaltaTix.CODIGO > 0 Then
                                            Dim xMoventra As New MovEntra
                                            xMoventra.idvinculo = compl.IdVinculo
                                            xMoventra.NUMERO = Contador
                                            If ZerarValor Then
                                                xMoventra.VALOR = 0
                                                xMoventra.VALORREAL = 0
                                            Else
                                                ' Without ZerarValor, every product complement here
                                                ' is valued at the parent's price, whatever its own
                                                ' price.
                                                xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                                                xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(XItem.price, False)), 2)
                                            End If

                                            xMoventra.PRODUTO = ProdTaltaTix.CODIGO
                                            ' Example: a complement quantity of 2 in a category of
                                            ' four complements gives 0.5.
                                            xMoventra.QUANT = FormatNumber(mCdec(RetornaValorFormatado(compl.quantity, False)) / TContguposcomp, 2)
                                            xMoventra.Aplicacao = "I"
                                            xMoventra.CLIENTE = XEntrega.CLIENTE
                                            xMoventra.DATAC = XEntrega.DATAC
                                            xMoventra.EMPRESA = "1"
                                            xMoventra.FUNCIONAR = Operador
                                            xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            xMoventra.NomeVended = NomeOperador
                                            xMoventra.OBS = XOBS
                                            xMoventra.PROCESSADO = "N"
                                            xMoventra.CANCELA = ""
                                            xMoventra.CODOBS = ""
                                            xMoventra.COMBO = ""
                                            xMoventra.COZA = mCstr(ProdTaltaTix.COZINHA)
                                            xMoventra.COZB = mCstr(ProdTaltaTix.COZINHE)
                                            xMoventra.COZC = mCstr(ProdTaltaTix.COZINHI)
                                            xMoventra.DEPART = mCstr(ProdTaltaTix.DEPART)
                                            xMoventra.FISCAL = mCstr(ProdTaltaTix.FISCAL)
                                            xMoventra.GRUPO = ""
                                            xMoventra.IMPRA = mCstr(ProdTaltaTix.IMPRESSO)
                                            xMoventra.IMPRB = mCstr(ProdTaltaTix.IMPRESSE)
                                            xMoventra.IMPRC = mCstr(ProdTaltaTix.IMPRESSI)
                                            xMoventra.IMPRESSE = "X"
                                            xMoventra.IMPRESSO = "X"
                                            xMoventra.IMPRESSI = "X"
                                            xMoventra.impresseWinVideo = "X"
                                            xMoventra.impressoWinVideo = "X"
                                            xMoventra.MAIOR = ProdTaltaTix.Maior
                                            xMoventra.MAQUINO = VMaquina
                                            xMoventra.NOMEPROD = mCstr(ProdTaltaTix.NOME)
                                            xMoventra.TIPO = "0"
                                            xMoventra.WINVIDEO = ""
                                            xMoventra.DESCRITIVO = compl.title
                                            ContQuant += xMoventra.QUANT
                                            xMoventra.INDICEAGRU = Chr(J)
                                            NovoProd = True
                                            If ContQuant >= 0.96 Then
                                                J = J + 1
                                                ContQuant = 0
                                            End If
                                            TMoventra.Add(xMoventra)
                                        Else
                                            XOBS += IIf(XOBS.Trim.Length > 0, "\", "") + compl.title
                                        End If

                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            ' A pizza option whose digits resolve to a product is recorded as its own line with
            ' its unit price and quantity.
            If ZYAdic IsNot Nothing Then

                Dim ProdTaltaTixX As New ProdutoTaltatix
                ' XOBS is never filled in this path, so the option's record has empty notes.
                Dim XOBS As String = ""
                ' Only the digits of the option's reference are looked up.
                XRefProd = RetornaSomenteNumero(ZYAdic.ref)
                If XRefProd.Length > 0 Then

                    ProdTaltaTixX = ProdTaltaTixX.RetornaProduto(XRefProd, 1, "", 0, "", Nothing, False, False)
                    If ProdTaltaTixX.CODIGO > 0 Then
                        Dim xMoventra As New MovEntra
                        xMoventra.NUMERO = Contador
                        ' idvinculo comes from the option's own IdVinculo.
                        xMoventra.idvinculo = ZYAdic.IdVinculo
                        If ZerarValor Then
                            xMoventra.VALOR = 0
                            xMoventra.VALORREAL = 0
                        Else
                            ' The option is valued at its unit price, not its total, unless
                            ' ZerarValor is set.
                            xMoventra.VALOR = FormatNumber(mCdec(RetornaValorFormatado(ZYAdic.price_un, False)), 2)
                            xMoventra.VALORREAL = FormatNumber(mCdec(RetornaValorFormatado(ZYAdic.price_un, False)), 2)
                        End If

                        xMoventra.PRODUTO = ProdTaltaTixX.CODIGO
                        ' The option's quantity is kept to two decimals.
                        xMoventra.QUANT = FormatNumber(mCdec(RetornaValorFormatado(ZYAdic.quantity, False)), 2)
                        xMoventra.Aplicacao = "I"
                        xMoventra.CLIENTE = XEntrega.CLIENTE
                        xMoventra.DATAC = XEntrega.DATAC
                        xMoventra.EMPRESA = "1"
                        xMoventra.FUNCIONAR = Operador
                        xMoventra.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        xMoventra.NomeVended = NomeOperador
                        xMoventra.OBS = XOBS
                        xMoventra.PROCESSADO = "N"
                        xMoventra.CANCELA = ""
                        xMoventra.CODOBS = ""
                        xMoventra.COMBO = ""
                        xMoventra.COZA = mCstr(ProdTaltaTixX.COZINHA)
                        xMoventra.COZB = mCstr(ProdTaltaTixX.COZINHE)
                        xMoventra.DEPART = mCstr(ProdTaltaTixX.DEPART)
                        xMoventra.FISCAL = mCstr(ProdTaltaTixX.FISCAL)
                        xMoventra.GRUPO = ""
                        xMoventra.IMPRA = mCstr(ProdTaltaTixX.IMPRESSO)
                        xMoventra.IMPRB = mCstr(ProdTaltaTixX.IMPRESSE)
                        xMoventra.IMPRESSE = "X"
                        xMoventra.IMPRESSO = "X"
                        xMoventra.impresseWinVideo = "X"
                        xMoventra.impressoWinVideo = "X"
                        xMoventra.MAIOR = ProdTaltaTixX.Maior
                        xMoventra.MAQUINO = VMaquina
                        xMoventra.NOMEPROD = mCstr(ProdTaltaTixX.NOME)
                        xMoventra.TIPO = "0"
                        xMoventra.WINVIDEO = ""
                        xMoventra.DESCRITIVO = ZYAdic.title
                        ContQuant += xMoventra.QUANT
                        xMoventra.INDICEAGRU = Chr(J)
                        NovoProd = True
                        If ContQuant >= 0.96 Then
                            J = J + 1
                            ContQuant = 0
                        End If
                        TMoventra.Add(xMoventra)
                    End If
                End If
            End If

            ' True means at least one record was appended. Callers use it to attach pending
            ' observations or to restore the group letter.
            Return NovoProd
        Catch ex As Exception

        End Try
    End Function


End Class
End Namespace
