' Converts one iFood Merchant order into this program's delivery record (Entrega), its movement
' lines (MovEntra) and a matched or newly inserted customer, and manages the OAuth codes and token
' the integration needs. RetornaEntregaIFoodMerchant maps the order in stages: order type and
' mode, payments, address, customer, totals and fees, benefits, then items and options. Those
' become ItemPadrao and SubItemPadrao lists, which AlinhaRegistrosItensPadrao and
' GeraRegistrosMoventra turn into the final rows. RetornaTokenIFoodMerchant chooses between asking
' for a new user code, refreshing the token and exchanging the stored authorization code, using
' the module-level V...IFoodMerchant variables as shared state. GravaUserCode,
' GravaCodigoAutorizacao and RetornaUserCode keep that state in the Config table, and the exchange
' step relies on a code and verifier that an earlier user-code round saved there.
Imports System.Data.SqlClient
Imports System.Net
Imports Newtonsoft.Json
Imports Integracao.IFoodMerchantAPI
Imports RestSharp

Namespace IFoodMerchantAPI

    ''' <summary>
    ''' The class has no fields of its own. Its methods work on their arguments and on module-level
    ''' variables, so any instance behaves like any other, which is why RetornaTokenIFoodMerchant
    ''' freely creates a temporary Funcoes to call the persistence methods.
    ''' </summary>
    Public Class Funcoes


        ''' <summary>
        ''' This fills XEntrega, TMoventra and XCliente by reference and returns no value. Any
        ''' exception is rethrown to the caller, so a half-filled delivery is not passed on.
        ''' XEntrega.OBS and XEntrega.CodFinalizadoraIFood must not be Nothing on entry, because
        ''' their Length and Trim are read.
        ''' </summary>
        Public Function RetornaEntregaIFoodMerchant(ByVal XPedido As Order, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes, Optional ByRef ListaTermin1 As List(Of Termin1) = Nothing)

            Try

                ' Once any payment method is not prepaid, ErroNota turns True and SITUACAOPGTO is
                ' no longer overwritten. For example, methods [prepaid, cash] give "S" and then
                ' "N", and [cash, prepaid] stop at "N", so one non-prepaid method leaves the
                ' delivery marked "N".
                Dim ErroNota As Boolean = False
                ' VLDesconto stays 0 and is copied into DESCONTO further down, so DESCONTO starts
                ' from zero and only non-iFood benefit sponsorships add to it.
                Dim VLDesconto As Double = 0.0
                Dim CodFinal As String = ""
                Dim CodCartao As String = ""
                Dim SitFinal As Boolean = False
                Dim IncrementarTotaldoPedido As Boolean = True
                Dim IncrementarTotaldoPedido2 As Boolean = True
                ' Only the INDOOR delivery mode changes these two flags, and it sets
                ' ProcessarIndoor to True when it clears ProcessarDelivery. The gate below
                ' therefore lets every order type through to payments, customer and items.
                Dim ProcessarDelivery As Boolean = True
                Dim ProcessarIndoor As Boolean = False
                Dim ObsLancada As New List(Of ObsLancada)

                ' When XPedido is Nothing, no branch runs and the ByRef arguments return exactly
                ' as the caller passed them.
                If XPedido IsNot Nothing Then

                    If XPedido.merchant IsNot Nothing Then
                        XEntrega.NomeLoja = mCstr(XPedido.merchant.name)
                    End If

                    ' This is the fallback delivery time: now plus the configured minutes. The
                    ' branches below replace it with the order's own date/time whenever the
                    ' matching sub-object exists.
                    XEntrega.DATAENTREGA = Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
                    ' orderType is trimmed and upper-cased before the comparison, so " delivery "
                    ' matches. delivery.mode further down is only upper-cased, not trimmed.
                    If mCstr(XPedido.orderType).Trim.ToUpper = "DELIVERY" Then
                        If XPedido.delivery IsNot Nothing Then
                            If mCstr(XPedido.delivery.pickupcode).Trim.Length > 0 Then
                                XEntrega.CodigoColeta = XPedido.delivery.pickupcode.Trim
                            End If
                        End If
                        ' For DELIVERY, DEFAULT and PICKUP modes, FORMA, FORMACARTAO and OBS are
                        ' reset to empty strings. The payment loop and the observation logic then
                        ' append onto a clean value instead of whatever the caller left in the
                        ' object.
                        If mCstr(XPedido.delivery.mode).ToUpper = "DELIVERY" Or mCstr(XPedido.delivery.mode).ToUpper = "DEFAULT" Or mCstr(XPedido.delivery.mode).ToUpper = "PICKUP" Then
                            XEntrega.FORMACARTAO = ""
                            XEntrega.FORMA = ""
                            XEntrega.Plataforma = "IFood"
                            XEntrega.OBS = ""
                            XEntrega.TipoDelivery = ""
                            ProcessarDelivery = True
                            XEntrega.RETIRARBALCAO = "N"
                        ElseIf mCstr(XPedido.delivery.mode).ToUpper = "INDOOR" Then
                            XEntrega.FORMACARTAO = ""
                            XEntrega.FORMA = ""
                            XEntrega.Plataforma = "IFood"
                            ProcessarIndoor = True
                            ProcessarDelivery = False
                            If mCstr(XPedido.extraInfo).Trim.Length > 0 Then
                                XEntrega.OBS = mCstr(XPedido.extraInfo)
                            Else
                                XEntrega.OBS = "Balcão"
                            End If
                            XEntrega.RETIRARBALCAO = "S"
                            XEntrega.OBS = "Vem Buscar"
                        End If


                        ' The order's deliveryDateTime replaces the fallback time. Delivery
                        ' observations are joined to existing OBS text with a backslash, e.g. "Vem
                        ' Buscar" plus "sem cebola" gives "Vem Buscar\sem cebola", or they become
                        ' OBS alone when OBS is blank.
                        If XPedido.delivery IsNot Nothing Then
                            XEntrega.DATAENTREGA = mCstr(XPedido.delivery.deliveryDateTime)
                            If XEntrega.OBS.Trim.Length > 0 And mCstr(XPedido.delivery.observations).Trim.Length > 0 Then
                                XEntrega.OBS += "\" & mCstr(XPedido.delivery.observations)
                            ElseIf mCstr(XPedido.delivery.observations).Trim.Length > 0 Then
                                XEntrega.OBS = mCstr(XPedido.delivery.observations)
                            End If

                        Else
                            XEntrega.DATAENTREGA = Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
                        End If



                    ElseIf mCstr(XPedido.orderType).Trim.ToUpper = "INDOOR" Then
                        XEntrega.RETIRARBALCAO = "N"
                        XEntrega.OBS = mCstr(XPedido.indoor.observations)
                        If XPedido.indoor IsNot Nothing Then
                            XEntrega.DATAENTREGA = mCstr(XPedido.indoor.deliveryDateTime)
                        Else
                            XEntrega.DATAENTREGA = Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
                        End If
                        XEntrega.Mesa = mCstr(XPedido.indoor.table)
                    ElseIf mCstr(XPedido.orderType).Trim.ToUpper = "TAKEOUT" Then
                        XEntrega.DATAENTREGA = Now.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
                        XEntrega.RETIRARBALCAO = "S"
                        XEntrega.OBS = "Vem Buscar"
                        If XPedido.takeout IsNot Nothing Then
                            XEntrega.DATAENTREGA = mCstr(XPedido.takeout.takeoutDateTime)
                            If mCstr(XPedido.takeout.mode).Trim.ToUpper = "PICKUP_AREA" Then
                                XEntrega.LocalParaRetirar = mCstr(XPedido.takeout.observations)
                            End If
                        End If

                    End If

                    If ProcessarDelivery = True Or ProcessarIndoor = True Then


                        If XPedido.payments IsNot Nothing Then

                            If XPedido.payments.methods IsNot Nothing Then


                                If XPedido.payments.methods.Count > 0 Then

                                    ' ValorTotalTroco adds up every method's value. After the loop
                                    ' it becomes TROCO only if no cash method set a change-for
                                    ' amount.
                                    Dim ValorTotalTroco As Double = 0.0

                                    ' Every payment method appends one segment to FORMA, one card
                                    ' code to FORMACARTAO and one method name to
                                    ' CodFinalizadoraIFood, always in the order iFood lists them.
                                    For Each Met In XPedido.payments.methods

                                        Dim temp As Double = 0.0


                                        If ErroNota = False Then
                                            XEntrega.SITUACAOPGTO = IIf(mBool(Met.prepaid) = True, "S", "N")
                                        End If

                                        If ErroNota = False And mCstr(XEntrega.SITUACAOPGTO) = "N" Then
                                            ErroNota = True
                                        End If

                                        ' The description handed to PegaCodigoFinalizadora is
                                        ' built as follows: a card gives "brand type", CASH gives
                                        ' the method alone, and anything else gives "method type".
                                        ' The finalizer code chosen for the method depends on this
                                        ' text.
                                        Dim VDescCartao As String = ""
                                        If Met.card IsNot Nothing Then
                                            VDescCartao = mCstr(Met.card.brand) & " " & mCstr(Met.type)
                                        ElseIf mCstr(Met.method).ToUpper.Trim = "CASH" Then
                                            VDescCartao = mCstr(Met.method)
                                        Else
                                            VDescCartao = mCstr(Met.method) & " " & mCstr(Met.type)
                                        End If

                                        ' TipoPgtoDelivery is "0" for prepaid and "1" otherwise.
                                        ' It is overwritten for every method, so the last method
                                        ' decides it, whereas the first non-prepaid method decides
                                        ' SITUACAOPGTO.
                                        XEntrega.TipoPgtoDelivery = IIf(mBool(Met.prepaid) = True, "0", "1")

                                        ' Both calls differ only in the final flag ("S" for
                                        ' prepaid, "N" otherwise). CodCartao is read after the
                                        ' call and appended to FORMACARTAO, so it carries whatever
                                        ' the call leaves in it for this method.
                                        If Met.prepaid = True Then
                                            CodFinal = PegaCodigoFinalizadora(VDescCartao.Trim, CodCartao, "IFood", mCdec(RetornaValorFormatado(Met.value)), temp, SitFinal, "S")
                                        Else
                                            CodFinal = PegaCodigoFinalizadora(VDescCartao.Trim, CodCartao, "IFood", mCdec(RetornaValorFormatado(Met.value)), temp, SitFinal, "N")
                                        End If

                                        If Met.cash IsNot Nothing Then
                                            ' When a cash method has a positive change-for amount,
                                            ' the FORMA segment records that amount rather than
                                            ' the method's value, and TROCO takes the same amount.
                                            If mCdec(RetornaValorFormatado(Met.cash.changeFor)) > 0 Then

                                                ' Each FORMA segment is the finalizer code followed
                                                ' by the amount with two decimals, no digit grouping
                                                ' and a comma decimal, right-aligned in 8
                                                ' characters. For example, code "01" and 50 give "01
                                                ' 50,00". A value wider than 8 characters keeps only
                                                ' its rightmost 8.
                                                XEntrega.FORMA += CodFinal & Microsoft.VisualBasic.Right(Space(6) & Microsoft.VisualBasic.Trim(FormatNumber(mCdec(RetornaValorFormatado(Met.cash.changeFor)), 2, , , TriState.False).Replace(".", ",")), 8)
                                                XEntrega.TROCO = mCdec(RetornaValorFormatado(Met.cash.changeFor))

                                                ' ValorTroco is the change to hand back, and it is
                                                ' computed only when the order total is positive and
                                                ' not above the change-for amount. For example,
                                                ' changeFor 50.00 and orderAmount 42.50 give
                                                ' ValorTroco 7.50 while TROCO stays 50.00.
                                                If XPedido.total IsNot Nothing AndAlso mCdec(XPedido.total.orderAmount) > 0 And (mCdec(RetornaValorFormatado(Met.cash.changeFor)) >= mCdec(XPedido.total.orderAmount)) Then
                                                    XEntrega.ValorTroco = mCdec(RetornaValorFormatado(Met.cash.changeFor)) - mCdec(XPedido.total.orderAmount)
                                                End If

                                                ValorTotalTroco += mCdec(RetornaValorFormatado(Met.value))
                                                IncrementarTotaldoPedido = True
                                                IncrementarTotaldoPedido2 = False

                                            Else

                                                XEntrega.FORMA += CodFinal & Microsoft.VisualBasic.Right(Space(6) & Microsoft.VisualBasic.Trim(FormatNumber(mCdec(RetornaValorFormatado(Met.value)), 2, , , TriState.False).Replace(".", ",")), 8)
                                                ValorTotalTroco += mCdec(RetornaValorFormatado(Met.value))
                                                IncrementarTotaldoPedido = False
                                                IncrementarTotaldoPedido2 = True

                                            End If


                                        Else

                                            XEntrega.FORMA += CodFinal & Microsoft.VisualBasic.Right(Space(6) & Microsoft.VisualBasic.Trim(FormatNumber(mCdec(RetornaValorFormatado(Met.value)), 2, , , TriState.False).Replace(".", ",")), 8)
                                            ValorTotalTroco += mCdec(RetornaValorFormatado(Met.value))
                                            IncrementarTotaldoPedido = False
                                            IncrementarTotaldoPedido2 = True

                                        End If

                                        ' FORMACARTAO is the plain concatenation of every method's
                                        ' card code, with no separator, in payment order.
                                        XEntrega.FORMACARTAO += CodCartao

                                        ' CodFinalizadoraIFood becomes a comma-separated list of
                                        ' raw method names, e.g. "CREDIT,CASH" for two methods.
                                        If XEntrega.CodFinalizadoraIFood.Length > 0 Then
                                            XEntrega.CodFinalizadoraIFood += "," & mCstr(Met.method)
                                        Else
                                            XEntrega.CodFinalizadoraIFood = mCstr(Met.method)
                                        End If

                                    Next


                                    ' TROCO still being 0 here means no cash method had a positive
                                    ' change-for amount, so the summed method values are stored
                                    ' instead.
                                    If XEntrega.TROCO = 0 Then
                                        XEntrega.TROCO = ValorTotalTroco
                                    End If

                                End If
                            End If
                        End If

                        If XPedido.delivery IsNot Nothing Then


                            ' The address is copied only when deliveryAddress exists, and
                            ' coordinates only when present. Orders without them keep the address
                            ' fields the caller passed in, which then also reach a new customer
                            ' record.
                            If XPedido.delivery.deliveryAddress IsNot Nothing Then

                                XEntrega.BAIRRO = mCstr(XPedido.delivery.deliveryAddress.neighborhood)
                                XEntrega.Cidade = mCstr(XPedido.delivery.deliveryAddress.city)
                                XEntrega.Endereco = mCstr(XPedido.delivery.deliveryAddress.formattedAddress)
                                XEntrega.Reference = mCstr(XPedido.delivery.deliveryAddress.reference)
                                XEntrega.Complement = mCstr(XPedido.delivery.deliveryAddress.complement)
                                XEntrega.CEP = mCstr(XPedido.delivery.deliveryAddress.postalCode)
                                XEntrega.UF = mCstr(XPedido.delivery.deliveryAddress.state)

                                If XPedido.delivery.deliveryAddress.coordinates IsNot Nothing Then
                                    XEntrega.Latitude = mCstr(XPedido.delivery.deliveryAddress.coordinates.latitude)
                                    XEntrega.Longitude = mCstr(XPedido.delivery.deliveryAddress.coordinates.longitude)
                                End If

                            End If

                        End If

                        ' A second pass over delivery.mode sets the pickup flag from the mode
                        ' itself. PICKUP and TAKEOUT append " - Vem Buscar" to existing OBS text,
                        ' e.g. "sem cebola - Vem Buscar", or set it alone. INDOOR and other modes
                        ' leave the earlier values untouched.
                        If XPedido.delivery IsNot Nothing Then
                            If mCstr(XPedido.delivery.mode).ToUpper = "DELIVERY" Or mCstr(XPedido.delivery.mode).ToUpper = "DEFAULT" Then
                                XEntrega.RETIRARBALCAO = "N"
                            ElseIf mCstr(XPedido.delivery.mode).ToUpper = "PICKUP" Then
                                XEntrega.RETIRARBALCAO = "S"
                                If XEntrega.OBS.Trim.Length > 0 Then
                                    XEntrega.OBS += " - Vem Buscar"
                                Else
                                    XEntrega.OBS = "Vem Buscar"
                                End If
                            ElseIf mCstr(XPedido.delivery.mode).ToUpper = "TAKEOUT" Then
                                XEntrega.RETIRARBALCAO = "S"
                                If XEntrega.OBS.Trim.Length > 0 Then
                                    XEntrega.OBS += " - Vem Buscar"
                                Else
                                    XEntrega.OBS = "Vem Buscar"
                                End If
                            End If
                        End If

                        If XPedido.customer IsNot Nothing Then
                            If XPedido.customer.phone IsNot Nothing Then
                                XEntrega.FONE = mCstr(XPedido.customer.phone.number)
                                XEntrega.FoneIFood = mCstr(XPedido.customer.phone.localizer)
                            End If
                            XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.id)
                            ' The document number is cut down to digits and limited to 18
                            ' characters. Its digit count selects the check: 11 digits are tested
                            ' as CPF, 14 as CNPJ.
                            XEntrega.cpf = Mid(RetornaSomenteNumero(mCstr(XPedido.customer.documentNumber)), 1, 18).Trim
                            If XEntrega.cpf.Length > 0 Then

                                Dim TipoCPf As Boolean = IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False)
                                Dim TipoCNPF As Boolean = IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False)
                                Dim VMsg As String = ""

                                ' A document that fails CONSISTECPFCNPJ is cleared. Only a valid
                                ' document then takes part in the customer lookup below and is
                                ' saved on a new customer.
                                If CONSISTECPFCNPJ(XEntrega.cpf, TipoCPf, TipoCNPF, "", "", VMsg) = False Then
                                    XEntrega.cpf = ""
                                End If

                            End If
                            XEntrega.NOMCLIENTE = mCstr(XPedido.customer.name)
                            XEntrega.Nome = mCstr(XPedido.customer.name)
                        End If

                        ' The fields from here down are fixed starting values for a newly imported
                        ' order: not settled, not printed, not dispatched, no courier, no distance
                        ' and no platform fee until the fee loop adds one.
                        XEntrega.Aplicacao = "I"
                        XEntrega.NumeroPedidoDelivery = mCstr(XPedido.id)
                        XEntrega.DisplayId = mCstr(XPedido.displayId)
                        XEntrega.BAIXA = "N"
                        XEntrega.CELULAR = ""
                        XEntrega.DATAC = Now
                        XEntrega.DESCONTO = VLDesconto '4 - Desconto 
                        XEntrega.TaxaBigEntrega = 0.0
                        XEntrega.EMPRESA = "W"
                        XEntrega.Expedido = "N"
                        XEntrega.Entregador = 0
                        XEntrega.FIADO = "0"
                        XEntrega.formacliente = ""
                        XEntrega.FUNCIONAP = ""
                        XEntrega.FUNCIONARI = Operador
                        ' HORA is the first five characters of the time-of-day string, i.e.
                        ' "HH:mm". For example, 14:07:33.12 gives "14:07".
                        XEntrega.HORA = Mid(Now.TimeOfDay().ToString, 1, 5)
                        XEntrega.IdCartaoTicket = ""
                        XEntrega.IDENTREGA = 0
                        XEntrega.IMPRESSO = "N"
                        XEntrega.KM = 0.0
                        XEntrega.motivo = ""
                        XEntrega.OBSCLI = ""
                        XEntrega.PorcentTaxa = 0.0
                        XEntrega.SitCancela = ""

                        If XPedido.total IsNot Nothing Then

                            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XPedido.total.subTotal))

                            If VCodLoja = 1174 Then
                                'A loja está passando o Frete somado ao valor dos produtos
                                XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.total.deliveryFee))
                            Else
                                XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.total.deliveryFee))
                            End If

                            XEntrega.TIPO = "0" 'Se for Delivery sempre '0'  em nen um outro momento entra com Tipo 2 para diferenciar de um K1
                            ' TOTAL starts as iFood's orderAmount. iFood-sponsored benefits later
                            ' add their value to it, because they are recorded as an extra
                            ' payment.
                            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.total.orderAmount))
                            XEntrega.DescontoDadoPelaPlataforma = 0.0 '12/07/2022 Incluido conferir se vai gerar problema em algum lugar

                            ' Only fees with a positive value count. For each liability, the IFOOD
                            ' share goes to TaxaBigEntrega and any other share to TARIFA, as
                            ' percentage × value or as the full value when no positive percentage
                            ' is given. For example, a fee of 2.00 split IFOOD 60% / other 40%
                            ' adds 1.20 and 0.80. A fee with no liabilities goes entirely to
                            ' TARIFA.
                            If XPedido.additionalFees IsNot Nothing Then
                                For Each AddFees In XPedido.additionalFees
                                    If mCdec(RetornaValorFormatado(AddFees.value)) > 0 Then 'Acho que Taxas podem somar ao total
                                        If AddFees.liabilities IsNot Nothing AndAlso AddFees.liabilities.Count > 0 Then
                                            For Each Liab In AddFees.liabilities
                                                If mCstr(Liab.name).ToUpper = "IFOOD" Then
                                                    If mCdec(RetornaValorFormatado(Liab.percentage)) > 0 Then
                                                        XEntrega.TaxaBigEntrega += mCdec(RetornaValorFormatado(AddFees.value)) * (mCdec(RetornaValorFormatado(Liab.percentage)) / 100)
                                                    Else
                                                        XEntrega.TaxaBigEntrega += mCdec(RetornaValorFormatado(AddFees.value))
                                                    End If
                                                Else
                                                    If mCdec(RetornaValorFormatado(Liab.percentage)) > 0 Then
                                                        XEntrega.TARIFA += mCdec(RetornaValorFormatado(AddFees.value)) * (mCdec(RetornaValorFormatado(Liab.percentage)) / 100)
                                                    Else
                                                        XEntrega.TARIFA += mCdec(RetornaValorFormatado(AddFees.value))
                                                    End If
                                                End If
                                            Next
                                        Else
                                            XEntrega.TARIFA += mCdec(RetornaValorFormatado(AddFees.value))
                                        End If
                                        'SE TIVER PARRESPONSIBLE O primeiro  é o IFOOD 100% dependendo do pagamento começar a verificar o percentual referente a quem possa ser HIPER iFood responsible
                                    End If
                                Next
                            End If


                            'isNewCustomer2Days 'RepeatPurchase Recorrente 'FirstPurchase Primeira Compra

                        End If

                        ' Each positive sponsorship of a positive benefit is handled on its own.
                        ' Targets are compared exactly (case and spaces matter), sponsor names
                        ' after Trim/ToUpper, and targets other than DELIVERY_FEE, ITEM and CART
                        ' change nothing.
                        If XPedido.benefits IsNot Nothing Then
                            If XPedido.benefits.Count > 0 Then 'Beneficio

                                For Each Bene In XPedido.benefits
                                    If mCdec(RetornaValorFormatado(Bene.value)) > 0 Then
                                        For Each Spon In Bene.sponsorshipValues
                                            Dim incluiroutrasfinalizadoras As Boolean = False
                                            If mCdec(RetornaValorFormatado(Spon.value)) > 0 Then

                                                ' An iFood-sponsored share is treated as a payment
                                                ' rather than a discount, while a share from any
                                                ' other sponsor is added to DESCONTO. Both branches
                                                ' of the TOTAL comparison add the same amount, so
                                                ' TOTAL does not limit the discount.
                                                If mCstr(Bene.target) = "DELIVERY_FEE" And mCstr(Spon.name).Trim.ToUpper = "IFOOD" Then
                                                    incluiroutrasfinalizadoras = True
                                                ElseIf mCstr(Bene.target) = "DELIVERY_FEE" And mCstr(Spon.name).Trim.ToUpper <> "IFOOD" Then
                                                    If XEntrega.TOTAL >= mCdec(RetornaValorFormatado(Spon.value)) Then
                                                        XEntrega.DESCONTO += mCdec(RetornaValorFormatado(Spon.value))
                                                    Else
                                                        XEntrega.DESCONTO += mCdec(RetornaValorFormatado(Spon.value))
                                                    End If
                                                ElseIf (mCstr(Bene.target) = "ITEM" Or mCstr(Bene.target) = "CART") And mCstr(Spon.name).Trim.ToUpper = "IFOOD" Then
                                                    incluiroutrasfinalizadoras = True
                                                ElseIf (mCstr(Bene.target) = "ITEM" Or mCstr(Bene.target) = "CART") And mCstr(Spon.name).Trim.ToUpper <> "IFOOD" Then 'verificar se Cart entra nos desconto
                                                    If XEntrega.TOTAL >= mCdec(RetornaValorFormatado(Spon.value)) Then
                                                        XEntrega.DESCONTO += mCdec(RetornaValorFormatado(Spon.value))
                                                    Else
                                                        XEntrega.DESCONTO += mCdec(RetornaValorFormatado(Spon.value))
                                                    End If
                                                End If

                                                ' The iFood share becomes an extra FORMA segment
                                                ' with the fixed code "03" plus the amount in the
                                                ' same 8-character layout, and TOTAL grows by it.
                                                ' For example, an ITEM benefit with IFOOD 6.00 and
                                                ' another sponsor 4.00 appends "03    6,00", adds
                                                ' 6.00 to TOTAL and adds 4.00 to DESCONTO.
                                                If incluiroutrasfinalizadoras = True Then
                                                    Dim OrigemBeneficio = "BENEFITS IFOOD"
                                                    Dim SitFinalBeneficio As Boolean = False

                                                    CodFinal = PegaCodigoFinalizadora("000", CodCartao, "IFood", 0, 0, SitFinalBeneficio, "S", OrigemBeneficio)

                                                    XEntrega.FORMA = XEntrega.FORMA.Trim & "03" & Microsoft.VisualBasic.Right(Space(6) & Microsoft.VisualBasic.Trim(FormatNumber(mCdec(RetornaValorFormatado(Spon.value)), 2, , , TriState.False).Replace(".", ",")), 8)

                                                    ' The card code from the benefit lookup is
                                                    ' left-padded to three characters by ColocaZero
                                                    ' before it is appended, keeping FORMACARTAO entries
                                                    ' aligned for benefit payments.
                                                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO.Trim & ColocaZero(CodCartao.Trim, 3)
                                                    XEntrega.TOTAL += mCdec(RetornaValorFormatado(Spon.value))
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If

                        ' The customer is looked up by integration id, document and phone, taken
                        ' from the delivery as filled above. A returned CODIGO of 0 is taken to
                        ' mean no match and leads to insertion.
                        XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", XEntrega.cpf, XEntrega.FONE, "")

                        ' A new customer is built from the delivery's address, phone and name,
                        ' with an empty number, RG and notes, status "A" and no loyalty. CLIENTE
                        ' is set only when InsereCliente returns a positive id, so otherwise
                        ' CLIENTE keeps its incoming value.
                        If mCint(XCliente.CODIGO) = 0 Then

                            XCliente.BAIRRO = XEntrega.BAIRRO
                            XCliente.CELULAR = XEntrega.FONE
                            XCliente.CEP = XEntrega.CEP
                            XCliente.CIDADE = XEntrega.Cidade
                            XCliente.CPF = XEntrega.cpf
                            XCliente.EMAIL = XEntrega.EMAIL
                            XCliente.ENDER = XEntrega.Endereco
                            XCliente.ENDERENT = XEntrega.Endereco
                            XCliente.NUMERO = ""
                            XCliente.ESTADO = XEntrega.UF
                            XCliente.FIDELIZACAO = 0.0
                            XCliente.FIDELIZADO = "N"
                            XCliente.IdClienteIFoodMerchant = mCstr(XEntrega.IdClienteIntegracao)
                            XCliente.FONE = mCstr(XEntrega.FONE)
                            XCliente.NOME = mCstr(XEntrega.NOMCLIENTE)
                            XCliente.OBSCLI = ""
                            XCliente.RG = ""
                            XCliente.SITUACAO = "A"
                            Dim ClienteInserido As Int64 = XCliente.InsereCliente(XCliente, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "")

                            If ClienteInserido > 0 Then
                                XEntrega.CLIENTE = ClienteInserido
                            End If

                        Else

                            ' For an existing customer, the registered CPF and phone replace what
                            ' came in the order, so the delivery carries the stored data. Only the
                            ' customer's NOME in memory takes the order's name.
                            XEntrega.CLIENTE = XCliente.CODIGO
                            XEntrega.cpf = XCliente.CPF
                            XEntrega.FONE = XCliente.FONE
                            XCliente.NOME = mCstr(XEntrega.NOMCLIENTE)

                        End If


                        ' Vinc is incremented before each order item, so the first item and its
                        ' options get IdVinculo 2, the next 3, and so on. Every unit line and
                        ' sub-item of an item shares the item's Vinc.
                        Dim Vinc As Integer = 1
                        ' ICaracter is raised before each unit line and before each "P"-coded
                        ' option, and Chr turns it into the group letter. For example, two units
                        ' with no P options give "A" and "B", while one unit with a P option gives
                        ' "A" for the item and "B" for that option and the options after it.
                        Dim ICaracter As Integer = 64 'Comecando 65 Caracter 'A' restrição ultilizar até 90 letra 'Z'

                        Dim TMovItens As New List(Of ItemPadrao)


                        ' This first pass normalizes external codes in place on the order. Numeric
                        ' and "O" codes are assigned back unchanged, and only codes that pass the
                        ' "P" checks are reduced to their digits, e.g. "P123" becomes "123",
                        ' before the building pass reads them.
                        If XPedido.items IsNot Nothing Then
                            For Each Item In XPedido.items

                                If TemNumeroESomenteNumero(mCstr(Item.externalCode)) = True And RetornaSomenteNumero(mCstr(Item.externalCode)).Length > 0 Then
                                    Item.externalCode = Item.externalCode
                                ElseIf TemNumeroESomenteLetraO(mCstr(Item.externalCode)) = True And RetornaSomenteNumeroLetraO(mCstr(Item.externalCode)).Length > 0 Then
                                    Item.externalCode = Item.externalCode
                                ElseIf TemNumeroESomenteLetraP(mCstr(Item.externalCode)) = True And RetornaSomenteNumeroLetraP(mCstr(Item.externalCode)).Length > 0 Then
                                    Item.externalCode = RetornaSomenteNumero(Item.externalCode)
                                End If

                                'Visa Limpar o Código Numérico Do Subitem
                                If Item.options IsNot Nothing Then
                                    For Each Opt In Item.options

                                        If TemNumeroESomenteNumero(mCstr(Opt.externalCode)) = True And RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0 Then
                                            Opt.externalCode = Opt.externalCode
                                        ElseIf TemNumeroESomenteLetraO(mCstr(Opt.externalCode)) = True And RetornaSomenteNumeroLetraO(mCstr(Opt.externalCode)).Length > 0 Then
                                            Opt.externalCode = Opt.externalCode
                                        ElseIf TemNumeroESomenteLetraP(mCstr(Opt.externalCode)) = True And RetornaSomenteNumeroLetraP(mCstr(Opt.externalCode)).Length > 0 Then
                                            Opt.externalCode = RetornaSomenteNumero(Opt.externalCode)
                                        End If

                                    Next
                                End If

                            Next
                        End If


                        ' The building pass turns every order item into one or more ItemPadrao
                        ' entries with their option sub-items. The whole list is then aligned and
                        ' converted in one go after the loop.
                        If XPedido.items IsNot Nothing Then
                            For Each Item In XPedido.items
                                Vinc = Vinc + 1  'Adiciona a varável

                                Dim Igual1X As Boolean = False
                                Dim ProdutoDados As New ProdutoTaltatix
                                ' An item is kept as a single line (Igual1X) when its quantity has
                                ' a fractional part or its numeric code maps to a product whose
                                ' TIPO is "KG". For example, 0.750 or 1.5 give one line with that
                                ' quantity, while 3 of a non-KG product gives three lines of
                                ' quantity 1.
                                If (mCdec(RetornaValorFormatado(Item.quantity)) > 0 AndAlso (mCdec(RetornaValorFormatado(Item.quantity)) - Int(mCdec(RetornaValorFormatado(Item.quantity)))) > 0) OrElse (TemNumeroESomenteNumero(Item.externalCode) = True AndAlso RetornaSomenteNumero(Item.externalCode).Length > 0 AndAlso ProdutoDados.RetornaProduto(Item.externalCode, 1, "", 0, "", ProdutoDados).CODIGO > 0 AndAlso ProdutoDados.TIPO.Trim.ToUpper = "KG") Then
                                    Igual1X = True
                                End If

                                ' The loop runs from 1 to the quantity, so a quantity of 0 on a
                                ' non-KG item produces no lines and the item is dropped from the
                                ' movement.
                                For Quant As Integer = 1 To IIf(Igual1X = True, 1, mCdec(RetornaValorFormatado(Item.quantity)))

                                    Dim TSubItemPadrao As New List(Of SubItemPadrao)
                                    Dim ItemPadrao As New ItemPadrao


                                    ICaracter = ICaracter + 1

                                    ItemPadrao.IndiceAgru = Chr(ICaracter)
                                    ' CodigoPDV is kept only for purely numeric codes or codes
                                    ' starting with "O" or "P" that pass their checks and contain
                                    ' digits. An "O" prefix also marks the line as an observation
                                    ' code, and any other code leaves CodigoPDV empty.
                                    If (TemNumeroESomenteNumero(mCstr(Item.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Item.externalCode)).Length > 0) Or (Mid(mCstr(Item.externalCode).Trim.ToUpper, 1, 1) = "O" And TemNumeroESomenteLetraO(mCstr(Item.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Item.externalCode)).Length > 0) Or (Mid(mCstr(Item.externalCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(Item.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Item.externalCode)).Length > 0) Then
                                        If Mid(mCstr(Item.externalCode).Trim.ToUpper, 1, 1) = "O" Then
                                            ItemPadrao.CodigoPdvDeObservacao = True
                                        End If
                                        ItemPadrao.CodigoPDV = mCstr(Item.externalCode).Trim
                                    Else
                                        ItemPadrao.CodigoPDV = ""
                                    End If


                                    ItemPadrao.Quantidade = IIf(Igual1X, mCdec(RetornaValorFormatado(Item.quantity)), 1)  'Por enquant

                                    ' This guard matters for a KG item with quantity 0: Igual1X
                                    ' lets it through once, and this sets its quantity to 1
                                    ' instead of 0, which keeps the price divisions below away
                                    ' from a zero divisor.
                                    If ItemPadrao.Quantidade = 0 Then
                                        ItemPadrao.Quantidade = 1
                                    End If


                                    ' The unit price is taken from the first usable source:
                                    ' totalPrice ÷ quantity, else price, else unitPrice. For
                                    ' example, totalPrice 45 with quantity 3 gives 15, and each of
                                    ' the three unit lines then gets ValorTotal 15.
                                    If mCdec(RetornaValorFormatado(Item.totalPrice)) > 0 And mCdec(Item.quantity) > 0 Then
                                        ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Item.totalPrice)) / mCdec(Item.quantity)
                                    ElseIf mCdec(RetornaValorFormatado(Item.price)) > 0 Then
                                        ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Item.price))
                                    ElseIf mCdec(RetornaValorFormatado(Item.unitPrice)) > 0 Then
                                        ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Item.unitPrice))
                                    End If

                                    ' This recovery runs only when totalPrice is positive but the
                                    ' choice above left the unit price at 0. Otherwise ValorTotal
                                    ' is unit price × Quantidade. For example, a 0.750 kg line
                                    ' priced 30 gets a unit of 40 and a ValorTotal back at 30.
                                    If mCdec(RetornaValorFormatado(Item.totalPrice)) > 0 And ItemPadrao.PrecoUnitario = 0 Then
                                        If Igual1X = True Then
                                            ItemPadrao.ValorTotal = mCdec(RetornaValorFormatado(Item.totalPrice))
                                            ItemPadrao.PrecoUnitario = ItemPadrao.ValorTotal / ItemPadrao.Quantidade
                                        ElseIf mCdec(RetornaValorFormatado(Item.quantity)) > 0 Then
                                            ItemPadrao.ValorTotal = mCdec(RetornaValorFormatado(Item.totalPrice)) / mCdec(RetornaValorFormatado(Item.quantity))
                                        End If
                                        ItemPadrao.PrecoUnitario = ItemPadrao.ValorTotal / ItemPadrao.Quantidade
                                    ElseIf ItemPadrao.PrecoUnitario > 0 Then
                                        ItemPadrao.ValorTotal = ItemPadrao.PrecoUnitario * ItemPadrao.Quantidade
                                    End If

                                    ItemPadrao.IdVinculo = Vinc
                                    ItemPadrao.Nome = mCstr(Item.name)
                                    ItemPadrao.Descricao = mCstr(Item.name)
                                    ItemPadrao.Obs = mCstr(Item.observations)


                                    ' Options go through three passes: count the pizza parts,
                                    ' prefix pizza flavour names with their fraction, then build
                                    ' one sub-item per option unit. The second pass relies on the
                                    ' total from the first.
                                    If Item.options IsNot Nothing Then

                                        Dim QuantPizza As Integer = 0

#Region "Aparece Qtde de Divisao Pizza"

                                        ' QuantPizza sums the quantities of options whose numeric
                                        ' code maps to a product with Vinculo "PIZZAS". For
                                        ' example, two flavours of quantity 1 give 2 and select
                                        ' halves below.
                                        For Each Opt In Item.options
                                            If TemNumeroESomenteNumero(mCstr(Opt.externalCode)) = True Then
                                                If RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0 Then
                                                    If ProdutoDados.RetornaProduto(Opt.externalCode, 1, "", 0, "", ProdutoDados).CODIGO > 0 Then
                                                        If ProdutoDados.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                            QuantPizza += mCdec(Opt.quantity)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

#End Region

                                        ' For 2 to 5 pizza parts, the fraction ("1/2 " to "1/5 ")
                                        ' is prefixed to the option name, but only when the
                                        ' product allows that fraction and the name does not
                                        ' already contain it. Every pizza option is flagged
                                        ' EhPizza, even without a prefix, and the pricing below
                                        ' reads that flag.
                                        For Each Opt In Item.options
                                            If TemNumeroESomenteNumero(Opt.externalCode) = True Then
                                                If RetornaSomenteNumero(Opt.externalCode).Length > 0 Then
                                                    If ProdutoDados.RetornaProduto(Opt.externalCode, 1, "", 0, "", ProdutoDados).CODIGO > 0 Then
                                                        If ProdutoDados.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                            If QuantPizza = 2 And Opt.name.IndexOf("1/2") < 0 And ProdutoDados.VendaFracaoMeio = True Then
                                                                Opt.name = "1/2 " & Opt.name
                                                            ElseIf QuantPizza = 3 And Opt.name.IndexOf("1/3") < 0 And ProdutoDados.VendaFracaoTerco = True Then
                                                                Opt.name = "1/3 " & Opt.name
                                                            ElseIf QuantPizza = 4 And Opt.name.IndexOf("1/4") < 0 And ProdutoDados.VendaFracaoQuarto = True Then
                                                                Opt.name = "1/4 " & Opt.name
                                                            ElseIf QuantPizza = 5 And Opt.name.IndexOf("1/5") < 0 And ProdutoDados.VendaFracaoQuinto = True Then
                                                                Opt.name = "1/5 " & Opt.name
                                                            End If
                                                            Opt.EhPizza = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next


                                        For Each Opt In Item.options

                                            ' Each unit of an option's quantity becomes its own
                                            ' sub-item with Quantidade 1. An option with quantity
                                            ' 0 yields no sub-item.
                                            For Unidade As Integer = 1 To mCdec(Opt.quantity) Step 1

                                                Dim SubItemPadrao As New SubItemPadrao

                                                If (TemNumeroESomenteNumero(mCstr(Opt.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0) Or (Mid(mCstr(Opt.externalCode).Trim.ToUpper, 1, 1) = "O" And TemNumeroESomenteLetraO(mCstr(Opt.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0) Or (Mid(mCstr(Opt.externalCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(Opt.externalCode).Trim) = True And RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0) Then
                                                    If Mid(mCstr(Opt.externalCode).Trim.ToUpper, 1, 1) = "O" Then
                                                        SubItemPadrao.CodigoPdvDeObservacao = True
                                                    End If
                                                    SubItemPadrao.CodigoPDV = mCstr(Opt.externalCode).Trim
                                                Else
                                                    SubItemPadrao.CodigoPDV = ""
                                                End If

                                                ' A "P"-coded option raises ICaracter, which opens a
                                                ' new group letter. Options without it reuse the
                                                ' current letter, which belongs to the item or to
                                                ' the last P option before them.
                                                If (Mid(mCstr(Opt.externalCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(Opt.externalCode)) = True And RetornaSomenteNumero(mCstr(Opt.externalCode)).Length > 0) Then
                                                    ICaracter = ICaracter + 1
                                                End If

                                                SubItemPadrao.IndiceAgru = Chr(ICaracter)
                                                SubItemPadrao.Quantidade = 1

                                                ' Duplicate option names get " *" appended. The
                                                ' comparison is with sub-items already built for
                                                ' this unit line, so an option of quantity 2 named
                                                ' "Bacon" becomes "Bacon" and then "Bacon *".
                                                Dim TemObs As Boolean = mCstr(Opt.name).Trim.Length > 0
                                                If TemObs And TSubItemPadrao.Where(Function(e) e.Nome.Trim.ToUpper = Opt.name.Trim.ToUpper).ToList.Count > 0 Then
                                                    SubItemPadrao.Nome = mCstr(Opt.name).Trim & " *"
                                                Else
                                                    SubItemPadrao.Nome = mCstr(Opt.name).Trim
                                                End If
                                                SubItemPadrao.Obs = ""

                                                ' And binds tighter than Or, so options carry the
                                                ' price when at least one option has a code and the
                                                ' option prices add up to within 0.05 of the item's
                                                ' totalPrice, or when the item's ValorTotal is 0. In
                                                ' that case the item line's price is zeroed below,
                                                ' so the value lives only on its sub-items.
                                                If Item.options IsNot Nothing AndAlso Item.options.Where(Function(e) mCstr(e.externalCode).Trim.Length > 0).Count > 0 AndAlso Math.Abs(Item.options.Sum(Function(e) e.price) - Item.totalPrice) <= 0.05 Or ItemPadrao.ValorTotal = 0 Then

                                                    If mCdec(RetornaValorFormatado(Opt.unitPrice)) > 0 Then
                                                        SubItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Opt.unitPrice))
                                                    ElseIf mCdec(RetornaValorFormatado(Opt.price)) > 0 Then
                                                        SubItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Opt.price)) / mCdec(RetornaValorFormatado(Opt.quantity))
                                                    End If

                                                    ' For a fraction-named pizza option, ValorTotal
                                                    ' keeps the price of the fraction while
                                                    ' PrecoUnitario is scaled to the whole pizza. For
                                                    ' example, "1/2 " with 25.00 gives ValorTotal 25.00
                                                    ' and PrecoUnitario 50.00.
                                                    If (SubItemPadrao.Nome.Trim.IndexOf("1/2") >= 0 Or SubItemPadrao.Nome.Trim.IndexOf("1/3") >= 0 Or SubItemPadrao.Nome.Trim.IndexOf("1/4") >= 0 Or SubItemPadrao.Nome.Trim.IndexOf("1/5") >= 0) And Opt.EhPizza = True Then
                                                        If SubItemPadrao.Nome.Trim.IndexOf("1/2") >= 0 Then
                                                            SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario
                                                            SubItemPadrao.PrecoUnitario = SubItemPadrao.PrecoUnitario * 2
                                                        ElseIf SubItemPadrao.Nome.Trim.IndexOf("1/3") >= 0 Then
                                                            SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario
                                                            SubItemPadrao.PrecoUnitario = SubItemPadrao.PrecoUnitario * 3
                                                        ElseIf SubItemPadrao.Nome.Trim.IndexOf("1/4") >= 0 Then
                                                            SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario
                                                            SubItemPadrao.PrecoUnitario = SubItemPadrao.PrecoUnitario * 4
                                                        ElseIf SubItemPadrao.Nome.Trim.IndexOf("1/5") >= 0 Then
                                                            SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario
                                                            SubItemPadrao.PrecoUnitario = SubItemPadrao.PrecoUnitario * 5
                                                        Else
                                                            SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario
                                                            SubItemPadrao.PrecoUnitario = SubItemPadrao.PrecoUnitario / mCdec(RetornaValorFormatado(Opt.quantity))
                                                        End If
                                                    Else
                                                        ' For any other option, ValorTotal is the unit price
                                                        ' times the option's quantity from iFood.
                                                        SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario * mCdec(RetornaValorFormatado(Opt.quantity))
                                                    End If

                                                    ItemPadrao.ValorTotal = 0.0
                                                    ItemPadrao.PrecoUnitario = 0.0
                                                End If

                                                ' A positive option price adds its unit price in
                                                ' parentheses, formatted with two decimals, to the
                                                ' sub-item's Obs, e.g. "(3,50)". This does not
                                                ' happen when VCodLoja is 751.
                                                If mCdec(Opt.price) > 0 AndAlso VCodLoja <> 751 Then 's o valor for maior que zero Retira Title
                                                    SubItemPadrao.Obs = "(" & FormatNumber(mCdec(Opt.unitPrice), 2).Trim & ")"
                                                End If

                                                SubItemPadrao.IdVinculo = Vinc
                                                SubItemPadrao.Descricao = mCstr(Opt.name)
                                                TSubItemPadrao.Add(SubItemPadrao)

                                            Next
                                        Next

                                    End If

                                    ' ListaSubItens is assigned only when at least one sub-item
                                    ' was built, so lines without options keep whatever default
                                    ' ItemPadrao gives that list.
                                    If TSubItemPadrao IsNot Nothing AndAlso TSubItemPadrao.Count > 0 Then
                                        ItemPadrao.ListaSubItens = TSubItemPadrao
                                    End If

                                    TMovItens.Add(ItemPadrao)


                                Next

                            Next

                            Dim TmpItemPadrao As New ItemPadrao
                            ' The list is aligned under the "IFOODMERCHANT" rule set before
                            ' conversion. GeraRegistrosMoventra then builds the movement rows for
                            ' the delivery's customer and replaces the caller's TMoventra only
                            ' here, i.e. only when the order has items.
                            TmpItemPadrao.AlinhaRegistrosItensPadrao(TMovItens, "IFOODMERCHANT", False)

                            TMoventra = TmpItemPadrao.GeraRegistrosMoventra(TMovItens, XEntrega.CLIENTE, True)


                        End If

                    End If
                End If


            Catch ex As Exception
                ' A bare Throw keeps the original exception and stack trace for the caller.
                Throw
            End Try

        End Function

        ''' <summary>
        ''' Returns the share of a pizza that one part represents and adds the counted pizza parts
        ''' to the ByRef NumeroPartesDaPizza, so the caller's starting value counts towards the
        ''' total. On any exception the error is discarded and the function returns 0.
        ''' </summary>
        Public Function RetornaNumeroPartesPizzaIFoodMerchant(ByVal TSubItem As List(Of options), ByRef NumeroPartesDaPizza As Double) As Double

            Try

                ' FracaoDaPizza is overwritten by every examined option, so after the loop it
                ' holds the value of the last option examined, or of the non-pizza option that
                ' ended the loop.
                Dim ValorFracaoDePizzaAnterior = 0.0
                Dim FracaoDaPizza = 0.0
                Dim VRFCalculoPercFracao As Double = 0.0

                For Each Sub1 In TSubItem

                    ' Options whose trimmed code contains an uppercase "O" anywhere, or that have
                    ' no digits, are skipped and affect neither the part count nor the fraction.
                    If mCstr(Sub1.externalCode).Trim.IndexOf("O") = -1 And RetornaSomenteNumero(mCstr(Sub1.externalCode)).Trim.Length > 0 Then

                        Dim ProdutoTaltatix As New ProdutoTaltatix
                        ProdutoTaltatix = ProdutoTaltatix.RetornaProduto(RetornaSomenteNumero(Sub1.externalCode), 1, "", 0, "", Nothing)

                        ' The fraction comes from the first three characters of the name, as
                        ' written by the prefixing step in RetornaEntregaIFoodMerchant, with "3/4"
                        ' also recognized. Without a prefix, the option's quantity stands in for
                        ' the fraction.
                        If Mid(mCstr(Sub1.name), 1, 3) = "1/2" Then
                            FracaoDaPizza = 0.5
                        ElseIf Mid(mCstr(Sub1.name), 1, 3) = "1/3" Then
                            FracaoDaPizza = 0.333
                        ElseIf Mid(mCstr(Sub1.name), 1, 3) = "1/4" Then
                            FracaoDaPizza = 0.25
                        ElseIf Mid(mCstr(Sub1.name), 1, 3) = "1/5" Then
                            FracaoDaPizza = 0.2
                        ElseIf Mid(mCstr(Sub1.name), 1, 3) = "3/4" Then
                            FracaoDaPizza = 0.75
                        Else
                            FracaoDaPizza = mCdec(Sub1.quantity)
                        End If

                        ' Pizza products add their quantity to the part count. A non-pizza option
                        ' whose fraction is 0.96 or more stops the scan, so options after it are
                        ' not counted.
                        If ProdutoTaltatix.CODIGO > 0 And ProdutoTaltatix.Vinculo.ToUpper = "PIZZAS" Then
                            NumeroPartesDaPizza += mCdec(Sub1.quantity)
                        ElseIf FracaoDaPizza >= 0.96 Then
                            Exit For
                        End If

                    End If

                Next

                ' Part counts from 1 to 5 map to 1, 0.5, 0.333, 0.25 and 0.2. Any other count
                ' leaves 0 unless a fraction overrides it below.
                If NumeroPartesDaPizza = 1 Then
                    VRFCalculoPercFracao = 1
                ElseIf NumeroPartesDaPizza = 2 Then
                    VRFCalculoPercFracao = 0.5
                ElseIf NumeroPartesDaPizza = 3 Then
                    VRFCalculoPercFracao = 0.333
                ElseIf NumeroPartesDaPizza = 4 Then
                    VRFCalculoPercFracao = 0.25
                ElseIf NumeroPartesDaPizza = 5 Then
                    VRFCalculoPercFracao = 0.2
                End If

                ' A positive fraction from the last examined option takes precedence over the
                ' count-based value. For example, "1/2 " and "1/2 " options each of quantity 1
                ' count 2 parts and return 0.5, while a plain option of quantity 1 returns 1.
                If FracaoDaPizza > 0 Then
                    VRFCalculoPercFracao = FracaoDaPizza
                End If

                Return VRFCalculoPercFracao

            Catch ex As Exception

            End Try

        End Function

        ''' <summary>
        ''' Returns True when a usable access token is in XTokenIFoodMerchant or was obtained and
        ''' stored. Returns False when a step failed, in which case MsgRetornoToken usually carries
        ''' the reason; on a successful user-code request it carries the verification URL instead.
        ''' </summary>
        Public Function RetornaTokenIFoodMerchant(ByRef XTokenIFoodMerchant As Token, Optional ForcarGerarUserCode As Boolean = False, Optional ByRef MsgRetornoToken As String = "") As Boolean 'BUSCAR NOVO USER CODE

            Try

                Dim VGerarCodigoAutorizarIFoodMerchant As Boolean = False
                Dim VResgatarNovoCodigoAutorizar As Boolean = False
                Dim VBuscarNovoToken As Boolean = False
                Dim ErroExecutarCodigoComando As Boolean = False


                ' There are three routes. With no stored authorization code, or when forced, a new
                ' user code is requested. With code, verifier and refresh token all present, the
                ' token is reused or refreshed. With any of them missing, the stored user code is
                ' exchanged for a token.
                If mCstr(VCodigoAutorizacaoIFoodMerchant).Trim.Length = 0 Or ForcarGerarUserCode = True Then
                    VGerarCodigoAutorizarIFoodMerchant = True 'Criar Codigo de Autorização
                Else

                    If (ForcarGerarUserCode = False And VCodigoAutorizacaoIFoodMerchant.Trim.Length > 0) Then

                        'Se Codigo Autorização > 0 AndAlso CODIGO DE USER CODE > 0 Then  VERIFICA TOKEN E BUSCA O TOKEN' Da Ordem
                        If VCodigoAutorizacaoIFoodMerchant.Trim.Length = 0 Or VAuthorizationCodeVerifierIFoodMerchant.Trim.Length = 0 Or VRefreshTokenIFoodMerchant.Trim.Length = 0 Then ' Se Algum for Vazio para Buscar um NOVO Codigo

                            VResgatarNovoCodigoAutorizar = True 'Resgatar COD AUT
                            VBuscarNovoToken = False 'BUSCAR NOVO USER CODE

                        ElseIf VCodigoAutorizacaoIFoodMerchant.Trim.Length > 0 And VAuthorizationCodeVerifierIFoodMerchant.Trim.Length > 0 And VRefreshTokenIFoodMerchant.Trim.Length > 0 Then

                            ' The current token is reused, with no network call, when it has an
                            ' access token and expires more than 180 seconds from now. For
                            ' example, an expiry at 10:05:00 checked at 10:02:30 falls inside the
                            ' margin and triggers a refresh.
                            If XTokenIFoodMerchant Is Nothing OrElse
                               mCstr(XTokenIFoodMerchant.accessToken).Trim.Length = 0 OrElse
                               mCdate(XTokenIFoodMerchant.DataExpiracao).Trim.Length = 0 OrElse
                               XTokenIFoodMerchant.DataExpiracao <= Now.AddSeconds(180) Then
                                VBuscarNovoToken = True
                            Else
                                RetornaTokenIFoodMerchant = True
                                Exit Function
                            End If

                        End If
                    Else
                        VResgatarNovoCodigoAutorizar = True 'Resgatar COD AUT
                        VBuscarNovoToken = False 'BUSCAR NOVO USER CODE
                    End If

                End If

                Dim response As IRestResponse
                Dim StatusRetornoCodi As String = ""
                Dim mmUserCode As New UserCode


                If VGerarCodigoAutorizarIFoodMerchant Then

                    ' ServicePointManager applies to the whole process, so setting TLS 1.2 here
                    ' affects every later connection made through that class, not only this
                    ' request.
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                    Dim ClientUserCode As New RestClient("https://merchant-api.ifood.com.br/authentication/v1.0/oauth/userCode")
                    Dim Rqt As New RestRequest(Method.POST)

                    Rqt.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    ' The body is sent as one raw form-encoded string carrying the client id. The
                    ' parameter name plays no part in the content.
                    Rqt.AddParameter("undefined", "clientId=" & VClientIdIFoodMerchant & "&undefined=", ParameterType.RequestBody)
                    response = ClientUserCode.Execute(Rqt)

                    ' Status codes 200 to 205 count as success. Any other status ends this route
                    ' with an error message holding the status and response body.
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then 'GERENCIAR O SUCCESS

                        mmUserCode = JsonConvert.DeserializeObject(Of UserCode)(response.Content)

                        ' The user code is shown to the operator, and the verification URL is
                        ' returned through MsgRetornoToken and opened in the browser selected by
                        ' the XR... flags. If no flag is set, no browser is started.
                        MsgBox("IFoodMerchant -  " & mmUserCode.userCode(), MsgBoxStyle.Information)

                        MsgRetornoToken = mmUserCode.verificationUrlComplete

                        If XRGoogleChrome = True Then
                            Process.Start("chrome.exe", mmUserCode.verificationUrlComplete)
                        ElseIf XRMozilla = True Then
                            Process.Start("firefox.exe", mmUserCode.verificationUrlComplete)
                        ElseIf XRMicrosoftEdge = True Then
                            Process.Start("msedge.exe", mmUserCode.verificationUrlComplete)
                        End If

                        XFrmSenha = ""

                        ' The in-memory code and verifier are cleared before the prompt, so an
                        ' empty or cancelled entry leaves them blank and the error branch below
                        ' runs.
                        VCodigoAutorizacaoIFoodMerchant = ""
                        VAuthorizationCodeVerifierIFoodMerchant = ""
                        Dim Frm As New FrmSenha
                        Frm.Timer1.Enabled = True
                        Frm.Timer1.Interval = 120000
                        Frm.Label1.Text = "Codigo Autorização"
                        Frm.TxSenha.PasswordChar = Nothing
                        Frm.Text = "Codigo Autorização IFood Merchant"
                        ' The modal FrmSenha dialog reports the typed code through the global
                        ' XFrmSenha, which is reset to an empty string just before so an old value
                        ' cannot be mistaken for new input.
                        Frm.ShowDialog()

                        If XFrmSenha.Trim.Length > 0 Then
                            VCodigoAutorizacaoIFoodMerchant = XFrmSenha
                            ' The verifier must come from the same userCode response whose code
                            ' the operator confirmed, because the token exchange sends the two
                            ' together.
                            VAuthorizationCodeVerifierIFoodMerchant = mmUserCode.authorizationCodeVerifier
                        End If

                        If mCstr(VCodigoAutorizacaoIFoodMerchant).Trim.Length > 0 Then
                            ' The typed code replaces userCode before saving, so Config stores the
                            ' operator's code alongside the verifier. After a successful save,
                            ' VResgatarNovoCodigoAutorizar makes the same call continue to the
                            ' token exchange.
                            mmUserCode.userCode = VCodigoAutorizacaoIFoodMerchant
                            Dim TmpFuncoes As New Funcoes
                            If TmpFuncoes.GravaUserCode(mmUserCode) = True Then
                                VCodigoAutorizacaoIFoodMerchant = XFrmSenha
                                VResgatarNovoCodigoAutorizar = True
                            Else
                                ErroExecutarCodigoComando = True
                                MsgRetornoToken = "Falha ao Gravar Codigo Autorização IFoodMerchant (UserCode) "
                            End If
                        Else
                            ErroExecutarCodigoComando = True
                            MsgRetornoToken = "Código de Autorização IFoodMerchant >> " & VCodigoAutorizacaoIFoodMerchant & " Indefinido"
                        End If

                    Else
                        ErroExecutarCodigoComando = True
                        MsgRetornoToken = "Erro No EndPoint >> https://merchant-api.ifood.com.br/authentication/v1.0/oauth/userCode/" & VClientIdIFoodMerchant & "  -  " & response.StatusCode.ToString() & " - " & response.Content
                    End If

                End If

                ' The refresh step runs only if no earlier step failed. Its body sends the refresh
                ' token together with client credentials and the stored code and verifier.
                If VBuscarNovoToken = True And ErroExecutarCodigoComando = False Then

                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                    Dim ClientToken As New RestClient("https://merchant-api.ifood.com.br/authentication/v1.0/oauth/token")
                    Dim Rqt As New RestRequest(Method.POST)

                    Rqt.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    Rqt.AddParameter("undefined", "grantType=refresh_token&clientId=" & VClientIdIFoodMerchant & "&clientSecret=" & VClientSecretIFoodMerchant & "&authorizationCode=" & VCodigoAutorizacaoIFoodMerchant & "&authorizationCodeVerifier=" & VAuthorizationCodeVerifierIFoodMerchant & "&refreshToken=" & VRefreshTokenIFoodMerchant & "&undefined=", ParameterType.RequestBody)
                    response = ClientToken.Execute(Rqt)

                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then 'GERENCIAR O SUCCESS

                        'Refres Toker
                        XTokenIFoodMerchant = JsonConvert.DeserializeObject(Of Token)(response.Content)
                        ' The expiry time is now plus expiresIn seconds (e.g. 3600 gives one hour
                        ' from now). The 180-second check above compares against this value.
                        XTokenIFoodMerchant.DataExpiracao = Now.AddSeconds(mCint(XTokenIFoodMerchant.expiresIn))

                        Dim TmpFuncoes As New Funcoes
                        ' The new refresh token, access token and expiry are saved in Config so
                        ' they are available after a restart, and the exchange is logged.
                        TmpFuncoes.GravaCodigoAutorizacao(XTokenIFoodMerchant.refreshToken, XTokenIFoodMerchant.accessToken, XTokenIFoodMerchant.DataExpiracao)

                        InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "oauth - " & StatusRetornoCodi, 2, "Eventos", "", "", "Status", "", response.StatusCode.ToString(), "", "", "", "", "", "", "", "", "", "")


                    Else
                        'Podemos Optar por Fazer novo Token e Continuar 
                        'Criar User Code
                        VResgatarNovoCodigoAutorizar = True
                    End If

                End If

                If VResgatarNovoCodigoAutorizar Then

                    Dim TmpFuncoes As New Funcoes
                    ' The code and verifier are read back from Config, as written by
                    ' GravaUserCode. An empty stored code sets the error flag without any request.
                    mmUserCode = TmpFuncoes.RetornaUserCode
                    VUsercodeIFoodMerchant = mmUserCode.userCode

                    If VUsercodeIFoodMerchant.Trim.Length > 0 Then

                        Dim XTmpClient As New RestClient()
                        Dim rqt As New RestRequest()

                        Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                        XTmpClient = New RestClient("https://merchant-api.ifood.com.br/authentication/v1.0/oauth/token")
                        rqt = New RestRequest(Method.POST)
                        rqt.AddHeader("Content-Type", "application/x-www-form-urlencoded")


                        'grantType:                         authorization_code
                        'clientId:                          {{clientId}}
                        'clientSecret:                      {{clientSecret}}
                        'authorizationCode:                 {{authorizationCode}}
                        'authorizationCodeVerifier:         {{authorizationCodeVerifier}}
                        'refreshToken:                     {{refreshToken}}

                        rqt.AddParameter("undefined", "grantType=authorization_code&clientId=" & VClientIdIFoodMerchant & "&clientSecret=" & VClientSecretIFoodMerchant & "&authorizationCode=" & VCodigoAutorizacaoIFoodMerchant & "&authorizationCodeVerifier=" & VAuthorizationCodeVerifierIFoodMerchant & "&undefined=", ParameterType.RequestBody)
                        response = XTmpClient.Execute(rqt)

                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then 'GERENCIAR O SUCCESS

                            XTokenIFoodMerchant = JsonConvert.DeserializeObject(Of Token)(response.Content)
                            XTokenIFoodMerchant.DataExpiracao = Now.AddSeconds(mCint(XTokenIFoodMerchant.expiresIn))


                            ' The in-memory code, verifier and refresh token take the stored
                            ' values only when the token save changed at least one row. After
                            ' that, the 738 checks select the refresh path on later calls.
                            If TmpFuncoes.GravaCodigoAutorizacao(XTokenIFoodMerchant.refreshToken, XTokenIFoodMerchant.accessToken, XTokenIFoodMerchant.DataExpiracao) = True Then
                                VCodigoAutorizacaoIFoodMerchant = mmUserCode.userCode
                                VAuthorizationCodeVerifierIFoodMerchant = mmUserCode.authorizationCodeVerifier
                                VRefreshTokenIFoodMerchant = XTokenIFoodMerchant.refreshToken
                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "oauth - " & StatusRetornoCodi, 2, "Eventos", "", "", "Status", "", response.StatusCode.ToString(), "", "", "", "", "", "", "", "", "", "")
                            End If
                        Else
                            ' A rejected exchange clears the in-memory code and verifier, so the
                            ' next call finds no authorization code and starts a new user-code
                            ' request.
                            ErroExecutarCodigoComando = True
                            MsgRetornoToken = "Executar - Gerar UserCode"
                            VCodigoAutorizacaoIFoodMerchant = ""
                            VAuthorizationCodeVerifierIFoodMerchant = ""
                        End If
                    Else
                        ErroExecutarCodigoComando = True
                    End If

                End If

                ' Any failed step returns False here, and reaching the end otherwise returns True.
                ' An exception is only shown in a message box, and the function then returns the
                ' default False.
                If ErroExecutarCodigoComando = True Then
                    RetornaTokenIFoodMerchant = False
                    Exit Function
                End If


                RetornaTokenIFoodMerchant = True

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' The UPDATE has no WHERE clause, so it writes every row of Config. It returns True when
        ''' at least one row changed, and False for an empty table.
        ''' </summary>
        Public Function GravaCodigoAutorizacao(ByVal refreshToken As String, ByVal AccessToken As String, ByVal DataExpiracao As Date) As Boolean

            Dim cm As New SqlCommand

            Try

                cm.CommandText = "Update Config Set RefreshTokenIFoodMerchant=@RefreshTokenIFoodMerchant,AccessTokenIFoodMerchant=@AccessTokenIFoodMerchant,DataExpiracaoTokenIFoodMerchant=@DataExpiracaoTokenIFoodMerchant"
                cm.Parameters.Clear()
                cm.Parameters.Add("@RefreshTokenIFoodMerchant", SqlDbType.VarChar).Value = refreshToken
                cm.Parameters.Add("@AccessTokenIFoodMerchant", SqlDbType.VarChar).Value = AccessToken
                cm.Parameters.Add("@DataExpiracaoTokenIFoodMerchant", SqlDbType.DateTime).Value = DataExpiracao
                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()

                If cm.ExecuteNonQuery > 0 Then
                    GravaCodigoAutorizacao = True
                Else
                    GravaCodigoAutorizacao = False
                End If

            Catch ex As Exception
                ' The new exception keeps only the message, so callers see neither the original
                ' exception type nor its stack.
                Throw New Exception(ex.Message)
            Finally
                ' The Finally block closes the connection whether the update succeeded or threw.
                cm.Connection.Close()
            End Try

        End Function

        ''' <summary>
        ''' Saves the user code and its verifier to every Config row, for RetornaUserCode and the
        ''' token exchange to read back. Returns True only when at least one row changed.
        ''' </summary>
        Public Function GravaUserCode(ByVal UserCode As UserCode) As Boolean

            Dim cm As New SqlCommand

            Try

                cm.CommandText = "Update Config Set CodigoAutorizacaoIFoodMerchant=@CodigoAutorizacaoIFoodMerchant,authorizationCodeVerifierIFoodMerchant=@authorizationCodeVerifierIFoodMerchant"
                cm.Parameters.Clear()
                cm.Parameters.Add("@CodigoAutorizacaoIFoodMerchant", SqlDbType.VarChar).Value = UserCode.userCode
                cm.Parameters.Add("@authorizationCodeVerifierIFoodMerchant", SqlDbType.VarChar).Value = UserCode.authorizationCodeVerifier
                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()

                If cm.ExecuteNonQuery > 0 Then
                    GravaUserCode = True
                Else
                    GravaUserCode = False
                End If

            Catch ex As Exception
                Throw New Exception(ex.Message)
            Finally
                cm.Connection.Close()
            End Try

        End Function

        ''' <summary>
        ''' Reads the code and verifier from the first row Config returns. With no rows, nothing is
        ''' assigned and the function returns Nothing.
        ''' </summary>
        Public Function RetornaUserCode() As UserCode

            Dim cm As New SqlCommand
            Dim TmpUserCode As New UserCode


            Try


                cm.CommandText = "Select * From Config"

                cm.Connection = New SqlConnection(ConexaoTaltatix)
                cm.Connection.Open()
                ' The Using block disposes the reader before the Finally block closes the
                ' connection, and also releases it when reading throws.
                Using rsRetorno As SqlDataReader = cm.ExecuteReader

                    If rsRetorno.HasRows Then
                        rsRetorno.Read()

                        TmpUserCode.authorizationCodeVerifier = mCstr(rsRetorno("authorizationCodeVerifierIFoodMerchant"))
                        TmpUserCode.userCode = mCstr(rsRetorno("CodigoAutorizacaoIFoodMerchant"))

                        RetornaUserCode = TmpUserCode

                    End If

                End Using

            Catch ex As Exception
                Throw New Exception(ex.Message)
            Finally
                cm.Connection.Close()
            End Try

        End Function


    End Class

End Namespace
