' Converts one AiqFome order into this system's delivery header (Entrega), customer record and
' item movement rows (MovEntra), and declares the plain data shapes for the token exchange and the
' order listing. RetornaEntregaAiqFome runs in a fixed order. It fills XEntrega from the user,
' address and payment blocks, resolves payment and coupon codes through PegaCodigoFinalizadora,
' then finds or inserts the customer. Only after that does it expand the items into ItemPadrao
' rows and turn them into MovEntra. The customer step must come before the item step because
' GeraRegistrosMoventra receives XEntrega.CLIENTE. Everything else in the namespace is a property
' bag with no logic.
Namespace AiqFome
Public Class Funcoes
    ''' <summary>
    ''' Results come back through the ByRef arguments: XEntrega is filled in place, while TMoventra
    ''' and XCliente are replaced.
    ''' </summary>
    Function RetornaEntregaAiqFome(XOrder As DataPedidoDetail, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
        Try
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "AiqFome"
            XEntrega.TipoDelivery = ""
            XEntrega.NumeroPedidoDelivery = mCstr(XOrder.id)
            If XOrder.user IsNot Nothing Then
                XEntrega.CELULAR = mCstr(XOrder.user.mobile_phone)
                XEntrega.FONE = mCstr(XOrder.user.phone_number)
                XEntrega.NOMCLIENTE = mCstr(XOrder.user.name & " " & XOrder.user.surname)
                XEntrega.Nome = mCstr(XOrder.user.name & " " & XOrder.user.surname)
            End If
            ' Runs after the user block, so when an address exists its mobile and phone numbers
            ' replace the ones taken from the user.
            If XOrder.user IsNot Nothing AndAlso XOrder.user.address IsNot Nothing Then
                XEntrega.BAIRRO = mCstr(XOrder.user.address.neighborhood_name)
                XEntrega.Cidade = mCstr(XOrder.user.address.city_name)
                ' Builds "street, number" from trimmed parts, so "Rua A " and " 10" become "Rua A,
                ' 10". Empty parts still leave the ", " separator.
                XEntrega.Endereco = mCstr(XOrder.user.address.street_name).Trim & ", " & mCstr(XOrder.user.address.number).Trim
                XEntrega.Complement = mCstr(XOrder.user.address.complement).Trim
                XEntrega.UF = mCstr(XOrder.user.address.state_uf)
                XEntrega.Reference = mCstr(XOrder.user.address.reference)
                XEntrega.CELULAR = mCstr(XOrder.user.address.mobile_phone)
                XEntrega.FONE = mCstr(XOrder.user.address.phone)
            End If
            XEntrega.BAIXA = "N"
            XEntrega.RETIRARBALCAO = IIf(XOrder.is_pickup = True, "S", "N")
            ' The customer's e-mail serves as the integration id, and the customer lookup below
            ' searches by it. Without a user it is empty.
            XEntrega.IdClienteIntegracao = If(XOrder.user IsNot Nothing, mCstr(XOrder.user.email), "")
            XEntrega.cpf = ""
            If mCstr(XOrder.created_at).Length > 0 Then
                ' Reads created_at by position: year at characters 1-4, month at 6-7, day at 9-10
                ' and time at 12-19. It rebuilds these as day/month/year time before CDate. CDate
                ' parses with the current culture, so the rebuilt text only lands on the right day
                ' where day-first dates are the culture's order.
                XEntrega.DATAC = CDate(Mid(XOrder.created_at, 9, 2) & "/" & Mid(XOrder.created_at, 6, 2) & "/" & Mid(XOrder.created_at, 1, 4) & " " & Mid(XOrder.created_at, 12, 8))
                XEntrega.DATAENTREGA = CDate(Mid(XOrder.created_at, 9, 2) & "/" & Mid(XOrder.created_at, 6, 2) & "/" & Mid(XOrder.created_at, 1, 4) & " " & Mid(XOrder.created_at, 12, 8))
            Else
                ' Without a creation time, both dates fall back to the moment of processing.
                XEntrega.DATAC = CDate(Now.ToShortDateString & " " & Mid(Now.ToShortTimeString, 1, 8))
                XEntrega.DATAENTREGA = CDate(Now.ToShortDateString & " " & Mid(Now.ToShortTimeString, 1, 8))
            End If
            XEntrega.EMPRESA = "W"
            XEntrega.Latitude = ""
            XEntrega.Longitude = ""
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' HORA is the processing time as HH:mm, not the order's time.
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            Dim xVCodFinal As String = ""
            Dim xVCodFinalCartao As String = ""
            Dim xConsiderouNoFluxoCaixa As Boolean = False
            Dim xVValorTaxa As Double
            XEntrega.OBS = mCstr(XOrder.order_observations)
            XEntrega.PorcentTaxa = 0
            XEntrega.SitCancela = ""
            ' Each amount passes through RetornaValorFormatado, then mCdec, then CDbl. A missing
            ' payment block yields zero for subtotal, delivery fee, total and change.
            XEntrega.SUBTOTAL = If(XOrder.payment_method IsNot Nothing, CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.subtotal, False))), CDbl(0))
            XEntrega.TARIFA = If(XOrder.payment_method IsNot Nothing, CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.delivery_tax, False))), CDbl(0))
            XEntrega.TIPO = "0"
            XEntrega.TOTAL = If(XOrder.payment_method IsNot Nothing, CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.total, False))), CDbl(0))
            XEntrega.TROCO = If(XOrder.payment_method IsNot Nothing, CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.change, False))), CDbl(0))
            If XOrder.payment_method IsNot Nothing Then
                Dim XVDescricaoCartao As String = ""
                Dim XVHashVenda As String = ""
                ' The returned finalizer code becomes the prefix of the FORMA payment string.
                ' xVCodFinalCartao is appended to FORMACARTAO below. Unlike the amounts above,
                ' total is passed here without RetornaValorFormatado.
                xVCodFinal = PegaCodigoFinalizadora(Trim(mCstr(XOrder.payment_method.name)), xVCodFinalCartao, "AiqFome", CDbl(mCdec(XOrder.payment_method.total)), xVValorTaxa, xConsiderouNoFluxoCaixa, XVDescricaoCartao, XVHashVenda, "", False)
                If XOrder.payment_method.service_fee IsNot Nothing Then
                    ' The store's service fee is added to the delivery fee. The platform's share
                    ' goes to TaxaBigEntrega, which only affects TOTAL when the coupon branch
                    ' recomputes it.
                    XEntrega.TARIFA += CDbl(mCdec(XOrder.payment_method.service_fee.store))
                    XEntrega.TaxaBigEntrega = CDbl(mCdec(XOrder.payment_method.service_fee.aiq))
                End If
            Else
                Dim XVDescricaoCartao As String = ""
                Dim XVHashVenda As String = ""
                xVCodFinal = PegaCodigoFinalizadora("", xVCodFinalCartao, "AiqFome", CDbl(0), xVValorTaxa, xConsiderouNoFluxoCaixa, XVDescricaoCartao, XVHashVenda, "", False)
            End If
            ' A pre-paid order is marked "S", any other case "N".
            XEntrega.SITUACAOPGTO = IIf(XOrder.payment_method IsNot Nothing AndAlso XOrder.payment_method.pre_paid = True, "S", "N")
            ' FORMA is the finalizer code followed by an amount right-aligned in 8 characters.
            ' With change present, the change amount is written; otherwise the total is. For
            ' example, 45.9 formats to "45.90" (separator per culture), Space(6) makes it 11
            ' characters, and Right keeps "   45.90". Amounts longer than 8 characters lose their
            ' leftmost digits.
            If XEntrega.TROCO > 0 Then
                XEntrega.FORMA = xVCodFinal & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2), 8)
                XEntrega.FORMACARTAO += xVCodFinalCartao
            Else
                If XOrder.payment_method IsNot Nothing AndAlso mCdec(XOrder.payment_method.total) > 0 Then
                    ' TriState.False turns off digit grouping, so 1234.5 becomes "1234.50" and not
                    ' "1.234,50" or "1,234.50". That keeps more values inside the 8-character
                    ' slot.
                    XEntrega.FORMA = xVCodFinal & Right(Space(6) & Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                    XEntrega.FORMACARTAO += xVCodFinalCartao
                End If
            End If
            ' A positive coupon is resolved as its own finalizer under the "AiqFomeDesc"
            ' description and the order's coupon hash. The codes are cleared first so the earlier
            ' payment code is not reused.
            If XOrder.payment_method IsNot Nothing AndAlso mCdec(RetornaValorFormatado(XOrder.payment_method.coupon_value, False)) > 0 Then
                xVCodFinalCartao = ""
                xVCodFinal = ""
                If XOrder.payment_method IsNot Nothing Then
                    Dim XVDescricaoCartao As String = "AiqFomeDesc"
                    Dim XVHashVenda As String = ""
                    xVCodFinal = PegaCodigoFinalizadora(XVDescricaoCartao, xVCodFinalCartao, "AiqFome", CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.coupon_value, False))), xVValorTaxa, True, "", XVHashVenda, mCstr(XOrder.coupon_hash), False)
                Else
                    Dim XVDescricaoCartao As String = "AiqFomeDesc"
                    Dim XVHashVenda As String = ""
                    xVCodFinal = PegaCodigoFinalizadora(XVDescricaoCartao, xVCodFinalCartao, "AiqFome", CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.coupon_value, False))), xVValorTaxa, True, "", XVHashVenda, mCstr(XOrder.coupon_hash), False)
                End If
                ' If a code came back, the coupon becomes one more payment segment in FORMA.
                ' Otherwise its value is added to DESCONTO instead.
                If xVCodFinal.Trim().Length > 0 Then
                    XEntrega.FORMA += xVCodFinal & Right(Space(6) & FormatNumber(RetornaValorFormatado(XOrder.payment_method.coupon_value, False), 2), 8)
                    XEntrega.FORMACARTAO += xVCodFinalCartao
                Else
                    XEntrega.DESCONTO += CDbl(mCdec(RetornaValorFormatado(XOrder.payment_method.coupon_value, False)))
                End If
                ' Recomputed only when a coupon exists. For example, SUBTOTAL 40, TARIFA 5,
                ' TaxaBigEntrega 1 and DESCONTO 10 give 36. When the coupon went into FORMA,
                ' DESCONTO is unchanged by it.
                XEntrega.TOTAL = XEntrega.SUBTOTAL + XEntrega.TARIFA + XEntrega.TaxaBigEntrega - XEntrega.DESCONTO
            End If
            'cadastro do cliente
            XCliente = XCliente.RetornaCliente(, , , , , , , , , , XEntrega.IdClienteIntegracao)
            ' A CODIGO of zero means no customer matched the integration id. A new one is then
            ' built from the delivery fields and inserted.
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
                XCliente.ESTADO = XEntrega.UF
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                XCliente.IdClienteAiqFome = XEntrega.IdClienteIntegracao
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = ""
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                Dim XNovoCliente As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "")
                ' If the insert does not return a positive code, CLIENTE keeps whatever value
                ' XEntrega already had.
                If XNovoCliente > 0 Then
                    XEntrega.CLIENTE = XNovoCliente
                End If
            Else
                ' For an existing customer, the stored CPF replaces the empty one set earlier.
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
            End If
            ' XIdVinculo is incremented before each order line, so the first line gets 2. Every
            ' unit and subitem of one line shares that id.
            Dim XIdVinculo As Integer = 1
            ' The index starts at 64 and is incremented before use, so the first group letter is
            ' Chr(65) = "A". Letters keep advancing past "Z" into the following characters.
            Dim IndiceChar As Integer = 64
            Dim XProdutosSemEstoque As New List(Of String)
            If XOrder.items IsNot Nothing Then
                Dim TItens As New List(Of ItemPadrao)
                'Itens 
                For Each XItens In XOrder.items
                    XIdVinculo += 1
                    ' Each unit of an order line becomes its own ItemPadrao with Quantidade 1. The
                    ' quantity is converted to Integer, so a quantity of zero produces no rows for
                    ' that line.
                    Dim XQtdAjustada As Integer = mCdec(XItens.quantity)
                    For Xind = 1 To XQtdAjustada
                        Dim Tsubitem As New List(Of SubItemPadrao)
                        Dim XItemAux As New ItemPadrao
                        ' Each unit gets a new group letter. For example, a line of quantity 2
                        ' with no "P" additionals yields groups "A" and "B".
                        IndiceChar += 1
                        XItemAux.IndiceAgru = Microsoft.VisualBasic.Chr(IndiceChar)
                        ' The SKU becomes the PDV code only when TemNumeroESomenteNumero accepts
                        ' it and RetornaSomenteNumero leaves digits. Otherwise the code is empty.
                        If TemNumeroESomenteNumero(mCstr(XItens.sku)) AndAlso RetornaSomenteNumero(mCstr(XItens.sku)).Length > 0 Then
                            XItemAux.CodigoPDV = RetornaSomenteNumero(mCstr(XItens.sku))
                        Else
                            XItemAux.CodigoPDV = ""
                        End If
                        XItemAux.Quantidade = 1
                        ' The price is set only when positive; otherwise it keeps the ItemPadrao
                        ' default.
                        If mCdec(RetornaValorFormatado(XItens.unit_value, False)) > 0 Then
                            XItemAux.PrecoUnitario = CDbl(mCdec(RetornaValorFormatado(XItens.unit_value, False)))
                        End If
                        XItemAux.ValorTotal = XItemAux.PrecoUnitario
                        XItemAux.IdVinculo = XIdVinculo
                        XItemAux.Nome = mCstr(XItens.name)
                        XItemAux.Descricao = mCstr(XItens.name)
                        XItemAux.Obs = mCstr(XItens.observations)
                        If XItens.order_additional_items IsNot Nothing Then
                            For Each XSubItens In XItens.order_additional_items
                                Dim XSubItensAux As New SubItemPadrao
                                ' AndAlso binds tighter than Or, so this reads as three (shape
                                ' check AndAlso digits present) alternatives. Because Or does not
                                ' short-circuit, all three are evaluated every time.
                                If (TemNumeroESomenteNumero(mCstr(XSubItens.sku))) AndAlso RetornaSomenteNumero(XSubItens.sku).Length > 0 Or (TemNumeroESomenteLetraO(mCstr(XSubItens.sku))) AndAlso RetornaSomenteNumero(XSubItens.sku).Length > 0 Or (TemNumeroESomenteLetraP(mCstr(XSubItens.sku))) AndAlso RetornaSomenteNumero(XSubItens.sku).Length > 0 Then
                                    XSubItensAux.CodigoPDV = RetornaSomenteNumero(mCstr(XSubItens.sku))
                                Else
                                    XSubItensAux.CodigoPDV = ""
                                End If
                                ' An additional whose SKU starts with "P" and passes
                                ' TemNumeroESomenteLetraP advances the group letter. That
                                ' additional, the subitems after it, and the next unit all move to
                                ' a new group.
                                If (Mid(mCstr(XSubItens.sku).Trim().ToUpper(), 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(XSubItens.sku)) And RetornaSomenteNumero(mCstr(XSubItens.sku)).Length > 0) Then
                                    IndiceChar += 1
                                End If
                                XSubItensAux.IndiceAgru = Microsoft.VisualBasic.Chr(IndiceChar)
                                XSubItensAux.Quantidade = 1
                                If mCdec(RetornaValorFormatado(XSubItens.value, False)) > 0 Then
                                    XSubItensAux.PrecoUnitario = CDbl(mCdec(RetornaValorFormatado(XSubItens.value, False)))
                                End If
                                XSubItensAux.ValorTotal = XSubItensAux.PrecoUnitario
                                XSubItensAux.IdVinculo = XIdVinculo
                                XSubItensAux.Nome = mCstr(XSubItens.name)
                                XSubItensAux.Descricao = mCstr(XSubItens.name)
                                XSubItensAux.Obs = ""
                                ' All three subitem lists set this flag to True.
                                XSubItensAux.AdicionarValorDoSubItemNoItemQuandoZerarOSubItem = True
                                Tsubitem.Add(XSubItensAux)
                            Next
                        End If
                        If XItens.order_item_subitems IsNot Nothing Then
                            Dim ProdutoTaltatixAux As New ProdutoTaltatix
                            Dim XQtdeSabores As Integer = 0
                            ' Counts the subitems whose numeric SKU resolves through
                            ' RetornaProduto to a product with a positive CODIGO and Vinculo
                            ' "PIZZAS". Vinculo is read from ProdutoTaltatixAux, which is passed
                            ' into RetornaProduto, and AndAlso guarantees that read happens after
                            ' the lookup. If 2 of 3 subitems qualify, all three receive
                            ' QtdeSabores 2.
                            XQtdeSabores = XItens.order_item_subitems.Where(Function(e) RetornaSomenteNumero(mCstr(e.sku)).Length > 0 AndAlso ProdutoTaltatixAux.RetornaProduto(RetornaSomenteNumero(e.sku), 1, "", 0, "", ProdutoTaltatixAux, False, False).CODIGO > 0 AndAlso ProdutoTaltatixAux.Vinculo.Trim().ToUpper() = "PIZZAS").Count()
                            For Each XSubItens In XItens.order_item_subitems
                                Dim XSubItensAux As New SubItemPadrao
                                If TemNumeroESomenteNumero(mCstr(XSubItens.sku)) AndAlso RetornaSomenteNumero(XSubItens.sku).Length > 0 Then
                                    XSubItensAux.CodigoPDV = RetornaSomenteNumero(mCstr(XSubItens.sku))
                                Else
                                    XSubItensAux.CodigoPDV = ""
                                End If
                                ' These subitems take the current group letter, which may already
                                ' have been advanced by a "P" additional. Unlike the other two
                                ' lists, no price is set here.
                                XSubItensAux.IndiceAgru = Microsoft.VisualBasic.Chr(IndiceChar)
                                XSubItensAux.Quantidade = 1
                                XSubItensAux.IdVinculo = XIdVinculo
                                XSubItensAux.Nome = mCstr(XSubItens.name)
                                XSubItensAux.Descricao = mCstr(XSubItens.name)
                                XSubItensAux.Obs = mCstr(XSubItens.description)
                                XSubItensAux.QtdeSabores = XQtdeSabores
                                XSubItensAux.AdicionarValorDoSubItemNoItemQuandoZerarOSubItem = True
                                Tsubitem.Add(XSubItensAux)
                            Next
                        End If
                        'Produto adicional deste aplicativo
                        If XItens.order_mandatory_items IsNot Nothing Then
                            ' Mandatory items follow the additional-item rules, except that only
                            ' digit-only SKUs map to a code and they never advance the group
                            ' letter.
                            For Each XSubItens In XItens.order_mandatory_items
                                Dim XSubItensAux As New SubItemPadrao
                                If TemNumeroESomenteNumero(mCstr(XSubItens.sku)) AndAlso RetornaSomenteNumero(XSubItens.sku).Length > 0 Then
                                    XSubItensAux.CodigoPDV = RetornaSomenteNumero(mCstr(XSubItens.sku))
                                Else
                                    XSubItensAux.CodigoPDV = ""
                                End If
                                If mCdec(RetornaValorFormatado(XSubItens.value, False)) > 0 Then
                                    XSubItensAux.PrecoUnitario = CDbl(mCdec(RetornaValorFormatado(XSubItens.value, False)))
                                End If
                                XSubItensAux.ValorTotal = XSubItensAux.PrecoUnitario
                                XSubItensAux.IndiceAgru = Microsoft.VisualBasic.Chr(IndiceChar)
                                XSubItensAux.Quantidade = 1
                                XSubItensAux.IdVinculo = XIdVinculo
                                XSubItensAux.Nome = mCstr(XSubItens.name)
                                XSubItensAux.Descricao = mCstr(XSubItens.name)
                                XSubItensAux.Obs = ""
                                XSubItensAux.AdicionarValorDoSubItemNoItemQuandoZerarOSubItem = True
                                Tsubitem.Add(XSubItensAux)
                            Next
                        End If
                        ' Without any subitems, ListaSubItens keeps its default.
                        If Tsubitem IsNot Nothing AndAlso Tsubitem.Count > 0 Then
                            XItemAux.ListaSubItens = Tsubitem
                        End If
                        TItens.Add(XItemAux)
                    Next
                Next
                Dim XItemPadrao As New ItemPadrao
                ' The aligned list is passed straight to GeraRegistrosMoventra, which needs the
                ' customer code resolved above. When the order has no items, TMoventra is left as
                ' the caller passed it.
                XItemPadrao.AlinhaRegistrosItensPadrao(TItens, "", False)
                TMoventra = XItemPadrao.GeraRegistrosMoventra(TItens, XEntrega.CLIENTE, True)
            End If
        Catch ex As Exception
            ' Callers receive a plain Exception carrying only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
''' <summary>
''' Both credentials start as empty strings rather than Nothing.
''' </summary>
Public Class TokenEnvio
    Public Property username As String = ""
    Public Property password As String = ""
End Class

''' <summary>
''' data is a public field, not a property.
''' </summary>
Public Class TokenResposta
    Public data As data
End Class
''' <summary>
''' Every token value here is a string, including the expiry counts. DataHoraExpira is the only
''' DateTime member.
''' </summary>
Public Class data
    Public Property access_token As String
    Public Property expires_in As String
    Public Property refresh_expires_in As String
    Public Property refresh_token As String
    Public Property token_type As String
    Public Property user_token As String
    Public Property DataHoraExpira As DateTime
End Class
Public Class Pedido
    Public Property Data As List(Of DataPedido)
End Class

Public Class OrderID
    Public Property order_id As String
End Class

''' <summary>
''' links and meta are public fields, while the other members are properties.
''' </summary>
Public Class DataPedido
    Public Property order_id As String
    Public Property created_at As String
    Public Property is_ready As Boolean
    Public Property is_read As Boolean
    Public Property is_cancelled As Boolean
    Public Property user_name As String
    Public Property order_delivery_time As String
    Public Property order_is_pickup As Boolean
    Public Property store_id As String
    Public Property store_name As String
    Public links As links
    Public meta As Meta
End Class
Public Class links
    Public Property first As String
    Public Property last As String
    Public Property prev As String
    ''' <summary>
    ''' Brackets are needed because Next is a Visual Basic keyword.
    ''' </summary>
    Public Property [next] As String
End Class
Public Class Meta
    Public Property current_page As String
    Public Property from As String
    Public Property last_page As String
    Public Property path As String
    Public Property per_page As String
    ''' <summary>
    ''' Brackets are needed because To is a Visual Basic keyword.
    ''' </summary>
    Public Property [to] As String
    Public Property total As String
End Class
End Namespace
