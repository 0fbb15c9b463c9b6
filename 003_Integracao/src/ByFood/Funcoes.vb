' Converts one external delivery order (Pedido) into this system's records. RetornaEntregaByFood
' fills the ByRef delivery header XEntrega, looks up or inserts the customer in Xcliente, and
' builds TMoventra from the order items. Items go through two loops: the first rewrites item and
' sub-item prices in place on the Pedido, and the second expands each item into ItemPadrao and
' SubItemPadrao objects with grouping letters. The customer step runs before item generation
' because XEntrega.CLIENTE is passed to GeraRegistrosMoventra. The remaining classes are data
' shapes for the order payload, the token exchange and the per-group fraction prices.
Imports System.Security.Cryptography
Imports Integracao.ByFood
Namespace ByFood
''' <summary>
''' Holds the conversion routine and declares no fields, so each call works only on its arguments
''' and the shared helper functions.
''' </summary>
Public Class Funcoes
    ''' <summary>
    ''' Results come back only through XEntrega, TMoventra and Xcliente. Ped.customer is
    ''' dereferenced unchecked, and so is Ped.deliveryAddress when the type is DELIVERY. Item prices
    ''' in Ped are rewritten in place, so a second conversion of the same Pedido would start from
    ''' the altered prices. Any exception is rethrown to the caller.
    ''' </summary>
    Public Function RetornaEntregaByFood(Ped As Pedido, ByRef XEntrega As Integracao.Entrega, ByRef TMoventra As List(Of MovEntra), ByRef Xcliente As Clientes)
        Try
            Dim CodigoFinalizadora As String = ""
            Dim CodigoFinalizadoraCartao As String = ""
            Dim CEPCliente As String
            Dim EstadoCliente As String
            Dim ObsCliente As String
            Dim PedidoPago As Boolean = False
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "ByFood"
            XEntrega.TipoDelivery = mCstr(Ped.type)
            ' Totem orders use the day sequence as the display id; other orders leave DisplayId as
            ' it came in.
            If mBool(Ped.isTotem) AndAlso mCstr(Ped.sequenceDay).Trim.Length > 0 Then
                XEntrega.DisplayId = Ped.sequenceDay
            End If
            ' Only the first payment's code selects the finalizer code; any later payments are not
            ' read for it.
            Dim FormaPGtoTaltatix As String = ""
            If Not Ped.payments Is Nothing AndAlso Ped.payments.Count > 0 Then
                FormaPGtoTaltatix = mCstr(Ped.payments(0).code)
            End If
            ' The type comparison ignores case; any other value, including empty, takes the
            ' counter-pickup branch.
            If mCstr(Ped.type).ToUpper = "DELIVERY" Then

                XEntrega.RETIRARBALCAO = "N"


                XEntrega.BAIRRO = mCstr(Ped.deliveryAddress.neighboardhood)
                XEntrega.Cidade = mCstr(Ped.deliveryAddress.city)
                ' Example: street "Rua A", number "10" and complement "Apto 2" give "Rua A ,10 -
                ' Apto 2". An empty number or complement drops its separator as well.
                XEntrega.Endereco = mCstr(Ped.deliveryAddress.streetName) + IIf(mCstr(Ped.deliveryAddress.streetNumber).Length > 0, " ," + Ped.deliveryAddress.streetNumber, "") + IIf(mCstr(Ped.deliveryAddress.complement).Length > 0, " - " + Ped.deliveryAddress.complement, "")
                XEntrega.Complement = mCstr(Ped.deliveryAddress.complement)
                XEntrega.Reference = mCstr(Ped.deliveryAddress.reference)
                XEntrega.OBSCLI = mCstr(Ped.deliveryAddress.reference)
                XEntrega.UF = mCstr(Ped.deliveryAddress.state)
                XEntrega.CEP = mCstr(Ped.deliveryAddress.postalCode)

                ' CodigoFinalizadoraCartao and PedidoPago are passed in here and read later for
                ' FORMACARTAO and SITUACAOPGTO. This method assigns them nowhere else after their
                ' declarations.
                CodigoFinalizadora = PegaCodigoFinalizadora(FormaPGtoTaltatix, CodigoFinalizadoraCartao, "ByFood", 0, 0, PedidoPago, "", "", "", False)
                CEPCliente = mCstr(Ped.deliveryAddress.postalCode)
                EstadoCliente = mCstr(Ped.deliveryAddress.state)
                ObsCliente = mCstr(Ped.deliveryAddress.reference)

            Else

                XEntrega.RETIRARBALCAO = "S"
                XEntrega.BAIRRO = ""
                XEntrega.Cidade = ""
                XEntrega.Endereco = ""
                XEntrega.Complement = ""
                XEntrega.Reference = ""
                XEntrega.OBSCLI = "Vem Buscar"
                ' This "01" is replaced four lines below by the PegaCodigoFinalizadora result.
                CodigoFinalizadora = "01"
                CEPCliente = ""
                EstadoCliente = ""
                ObsCliente = ""
                XEntrega.OBS = "Vem Buscar"
                CodigoFinalizadora = PegaCodigoFinalizadora(FormaPGtoTaltatix, CodigoFinalizadoraCartao, "ByFood", 0, 0, PedidoPago, "", "", "", False)
                XEntrega.TROCO = 0

            End If
            ' TROCO takes the first payment's value on both branches, replacing the zero set for
            ' pickup; with no payments it is zero.
            If Not Ped.payments Is Nothing AndAlso Ped.payments.Count > 0 Then
                XEntrega.TROCO = mCdec(RetornaValorFormatado(Ped.payments(0).value, False))
            Else
                XEntrega.TROCO = 0
            End If
            ' Only a positive fee is converted; zero or negative gives TARIFA 0.
            If mCdec(Ped.deliveryFee) > 0 Then
                XEntrega.TARIFA = mCdec(RetornaValorFormatado(Ped.deliveryFee, False))
            Else
                XEntrega.TARIFA = 0
            End If
            XEntrega.BAIXA = "N"
            XEntrega.CELULAR = mCstr(Ped.customer.phone)
            XEntrega.EMAIL = mCstr(Ped.customer.email)
            If (mCstr(Ped.createdAt).Length > 0) Then
                XEntrega.DATAC = mCstr(Ped.createdAt)
                XEntrega.DATAENTREGA = mCstr(Ped.createdAt)
                ' When a preparation time is present, the delivery date and HORA move forward by
                ' it. Example: created at 19:40:00 with "1200" seconds gives HORA "20:00" and
                ' DATAENTREGA 20:00 of the same day.
                If mCint(RetornaSomenteNumero(Ped.preparationTimeInSeconds), 0) > 0 Then
                    Dim DataAgendamento As Date = Nothing
                    ' The string-to-Date assignment uses VB implicit conversion under the current
                    ' culture; text it cannot parse throws and leaves through the Catch.
                    DataAgendamento = mCstr(Ped.createdAt)
                    DataAgendamento = DataAgendamento.AddSeconds(mCint(RetornaSomenteNumero(Ped.preparationTimeInSeconds), 0))
                    XEntrega.HORA = ColocaZero(DataAgendamento.Hour.ToString.Trim(), 2) + ":" + ColocaZero(DataAgendamento.Minute.ToString.Trim(), 2)
                    XEntrega.DATAENTREGA = DataAgendamento
                End If
            Else

                ' Without createdAt, both dates are today at midnight, and HORA is filled by the
                ' later clock-time check.
                XEntrega.DATAC = Now.Date()
                XEntrega.DATAENTREGA = Now.Date()

            End If
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.FONE = mCstr(Ped.customer.phone)

            XEntrega.cpf = mCstr(Ped.customer.taxPayerIdentificationNumber).Trim()

            If XEntrega.cpf.Length > 0 Then
                ' The document is validated as CPF when it has 11 digits and as CNPJ when it has
                ' 14. If CONSISTECPFCNPJ rejects it, the field is cleared and the order still
                ' proceeds.
                If Not CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False), "", "", "") Then
                    XEntrega.cpf = ""
                End If
            End If

            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' This is the negation of the scheduling condition above, so HORA takes the current
            ' hh:mm exactly when it was not computed from the preparation time.
            If mCstr(Ped.createdAt).Length = 0 OrElse mCint(RetornaSomenteNumero(Ped.preparationTimeInSeconds), 0) <= 0 Then
                XEntrega.HORA = Mid(Now.TimeOfDay.ToString(), 1, 5)
            End If
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0

            XEntrega.NOMCLIENTE = mCstr(Ped.customer.name)
            XEntrega.Nome = mCstr(Ped.customer.name)

            ' FORMA is the finalizer code followed by an amount right-aligned in 8 characters,
            ' e.g. TROCO 45.5 formatted to two decimals and left-padded with spaces. When TROCO is
            ' zero, the order total is used instead.
            If XEntrega.TROCO > 0 Then
                XEntrega.FORMA = CodigoFinalizadora & Microsoft.VisualBasic.Right(Space(6) & FormatNumber(XEntrega.TROCO, 2), 8)
            ElseIf Not Ped.totalPrice Is Nothing Then
                XEntrega.FORMA = CodigoFinalizadora & Microsoft.VisualBasic.Right(Space(6) & Trim(mCdec(RetornaValorFormatado(Ped.totalPrice, False))), 8)
            Else
                XEntrega.FORMA = ""
            End If
            XEntrega.FORMACARTAO = CodigoFinalizadoraCartao

            XEntrega.PorcentTaxa = 0

            ' This yields the same value already set in both branches of the type check above.
            XEntrega.RETIRARBALCAO = IIf(mCstr(Ped.type).ToUpper = "DELIVERY", "N", "S")
            XEntrega.SitCancela = ""

            If Not Ped.payments Is Nothing AndAlso Ped.payments.Count > 0 Then
                ' Paid status follows the first payment's prepaid flag; PedidoPago is consulted
                ' only when there are no payments.
                XEntrega.SITUACAOPGTO = IIf(Ped.payments(0).prepaid, "S", "N")
            Else
                XEntrega.SITUACAOPGTO = IIf(PedidoPago, "S", "N")
            End If

            If Not Ped.totalPrice Is Nothing Then
                ' The value is read from subTotal, while the presence check is made on totalPrice.
                XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(Ped.subTotal, False))
            Else
                XEntrega.SUBTOTAL = 0
            End If
            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(Ped.discount, False))
            If Not Ped.totalPrice Is Nothing Then
                XEntrega.TOTAL = mCdec(RetornaValorFormatado(Ped.totalPrice, False))
            Else
                XEntrega.TOTAL = 0
            End If
            XEntrega.NumeroPedidoDelivery = mCstr(Ped.shortReference)

            Dim IdClienteByFood As String = ""

            ' The customer key is the platform customer id, falling back to email; if both are
            ' empty, the lookup runs with an empty key.
            If mCstr(Ped.customer.id).Length > 0 Then
                IdClienteByFood = Ped.customer.id
            ElseIf mCstr(Ped.customer.email).Length > 0 Then
                IdClienteByFood = Ped.customer.email
            End If
            ' The key goes in RetornaCliente's twelfth argument. A returned CODIGO of 0 means no
            ' match, and a new customer is built from the delivery data gathered above.
            Xcliente = Xcliente.RetornaCliente(0, 0, 0, 0, "", "", "", 0, "", "", "", IdClienteByFood, "", "", "", "", "", "", "", "", "", "", "", "", "")
            If mCint(Xcliente.CODIGO, 0) = 0 Then
                Xcliente.BAIRRO = XEntrega.BAIRRO
                Xcliente.CELULAR = XEntrega.CELULAR
                Xcliente.CEP = CEPCliente
                Xcliente.CIDADE = XEntrega.Cidade
                Xcliente.CPF = XEntrega.cpf
                Xcliente.EMAIL = mCstr(Ped.customer.email)
                Xcliente.ENDER = XEntrega.Endereco
                Xcliente.ENDERENT = XEntrega.Endereco
                Xcliente.ESTADO = EstadoCliente
                Xcliente.FIDELIZACAO = 0
                Xcliente.FIDELIZADO = "N"
                ' Only the id is stored here, so a customer keyed by the email fallback is
                ' inserted with an empty IdClienteByFood.
                Xcliente.IdClienteByFood = mCstr(Ped.customer.id)
                Xcliente.FONE = XEntrega.FONE
                Xcliente.NOME = XEntrega.NOMCLIENTE
                Xcliente.OBSCLI = ObsCliente
                Xcliente.RG = ""
                Xcliente.SITUACAO = "A"
                ' If InsereCliente returns zero or less, XEntrega.CLIENTE keeps whatever value it
                ' had.
                Dim IdNovoCliente As Long = Xcliente.InsereCliente(Xcliente, 0, 0, 0, 0, "", "", "", "", "", mCstr(Ped.customer.id), "", "", "", "", "", "", "", "", "", "", "", "", "")
                If IdNovoCliente > 0 Then
                    XEntrega.CLIENTE = IdNovoCliente
                End If
            Else
                XEntrega.CLIENTE = Xcliente.CODIGO
            End If

            ' Both counters are incremented before use. The first item therefore gets IdVinculo 2,
            ' and the first unit gets IndiceAgru Chr(65), "A", then "B" and so on, counted across
            ' all items of the order.
            Dim CodigoPedido As Integer = 1
            Dim CodigoAgrup As Integer = 64

            Dim ListaItemRemoverPadrao As New List(Of String)
            'COMANDO DELIVERY
            Dim ListaItensPadrao As New List(Of ItemPadrao)
            If Not Ped.items Is Nothing Then
                For Each ITem In Ped.items
                    ' First pass. For an item without an external code whose sub-items carry a
                    ' price, a total equal to subItemsPrice zeroes the item's own price and total.
                    ' When the sub-item totals add up to subItemsPrice, that amount is cleared so
                    ' it is not added again later.
                    If mCstr(ITem.externalCode).Trim.Length = 0 AndAlso mCdec(RetornaValorFormatado(ITem.subItemsPrice, False)) > 0 AndAlso Not ITem.subItems Is Nothing Then
                        If mCdec(RetornaValorFormatado(ITem.totalPrice, False)) = mCdec(RetornaValorFormatado(ITem.subItemsPrice, False)) Then
                            ITem.price = "0"
                            ITem.totalPrice = "0"

                        End If
                        ' Sums each sub-item's totalPrice and compares as Double. Example:
                        ' sub-items 10 and 5 with subItemsPrice 15 set subItemsPrice to "0".
                        If Convert.ToDouble(ITem.subItems.Sum(Function(x) mCdec(RetornaValorFormatado(x.totalPrice, False)))) = Convert.ToDouble(mCdec(RetornaValorFormatado(ITem.subItemsPrice, False))) Then
                            ITem.subItemsPrice = "0"
                        End If

                    ElseIf RetornaSomenteNumero(mCstr(ITem.externalCode)).Trim.Length > 0 AndAlso mCdec(RetornaValorFormatado(ITem.subItemsPrice, False)) > 0 AndAlso Not ITem.subItems Is Nothing Then
                        'Transforma o valor dos itens complementares em itens vencendores
                        ITem.price = mCdec(RetornaValorFormatado(ITem.price, False)) + (mCdec(RetornaValorFormatado(ITem.subItemsPrice, False)) / mCdec(RetornaValorFormatado(ITem.quantity, False)))
                        ' Example: price 30, subItemsPrice 10 and quantity 2 give a unit price of
                        ' 35. The sub-items below are zeroed so their value is counted only inside
                        ' the item.
                        ITem.subItemsPrice = 0
                        For Each SubItens In ITem.subItems
                            SubItens.price = "0"
                            SubItens.totalPrice = "0"
                        Next
                    End If
                Next
                ' Second pass. Each source item becomes one ItemPadrao per whole unit, or a single
                ' one when weighed, and all of them share IdVinculo CodigoPedido.
                For Each ITem In Ped.items
                    CodigoPedido += 1
                    Dim TipoPesoProduto As Boolean = False
                    'Verifica se e um produto KG para que possa gerar separado cada item
                    Dim ProdutoTaltaTix As New ProdutoTaltatix

                    ' Weighed when the quantity has a fractional part (e.g. 1.25), or when a
                    ' numeric external code resolves to a product whose TIPO is "KG". AndAlso
                    ' binds tighter than OrElse, and OrElse short-circuits, so the product lookup
                    ' runs only when the fractional test is false.
                    If mCdec(RetornaValorFormatado(ITem.quantity, False)) > 0 AndAlso mCdec(RetornaValorFormatado(ITem.quantity, False)) - Int(mCdec(RetornaValorFormatado(ITem.quantity, False))) > 0 OrElse (TemNumeroESomenteNumero(ITem.externalCode) AndAlso RetornaSomenteNumero(ITem.externalCode).Length > 0 AndAlso ProdutoTaltaTix.RetornaProduto(ITem.externalCode, 1, "", 0, "", ProdutoTaltaTix, False, False).CODIGO > 0 AndAlso ProdutoTaltaTix.TIPO.Trim.ToUpper = "KG") Then
                        TipoPesoProduto = True
                    End If
                    ' Quantity 3 gives three ItemPadrao of quantity 1, a weighed 1.25 gives one of
                    ' 1.25, and quantity 0 gives none. A fractional bound never reaches here,
                    ' because such items are already weighed.
                    For I As Integer = 1 To IIf(TipoPesoProduto, 1, mCdec(RetornaValorFormatado(ITem.quantity, False)))

                        Dim ItemPadrao As New ItemPadrao
                        Dim ListaSubItens As New List(Of SubItemPadrao)

                        CodigoAgrup += 1
                        ' Each unit gets its own grouping letter, and its sub-items share it
                        ' unless a P-coded sub-item advances the counter.
                        ItemPadrao.IndiceAgru = Chr(CodigoAgrup)


                        If TemNumeroESomenteNumero(mCstr(ITem.externalCode)) AndAlso RetornaSomenteNumero(mCstr(ITem.externalCode)).Length > 0 Then
                            ItemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(ITem.externalCode))
                        Else
                            ItemPadrao.CodigoPDV = ""
                        End If

                        ' A name starting with "1/2", "1/3", "1/4" or "1/5" sets that fraction as
                        ' the quantity, whatever was ordered. Other non-weighed units are 1, and a
                        ' weighed quantity of 0 becomes 1.
                        If Mid(mCstr(ITem.name).Trim, 1, 3) = "1/2" Then
                            ItemPadrao.Quantidade = 0.5
                        ElseIf Mid(mCstr(ITem.name).Trim, 1, 3) = "1/3" Then
                            ItemPadrao.Quantidade = 0.333
                        ElseIf Mid(mCstr(ITem.name).Trim, 1, 3) = "1/4" Then
                            ItemPadrao.Quantidade = 0.25
                        ElseIf Mid(mCstr(ITem.name).Trim, 1, 3) = "1/5" Then
                            ItemPadrao.Quantidade = 0.2
                        Else
                            ItemPadrao.Quantidade = IIf(TipoPesoProduto, mCdec(RetornaValorFormatado(ITem.quantity, False)), 1)
                            If ItemPadrao.Quantidade = 0 Then
                                ItemPadrao.Quantidade = 1
                            End If
                        End If

                        ' The unit price is price plus subItemsPrice, which the first pass may
                        ' have zeroed; otherwise it falls back to totalPrice divided by quantity.
                        If mCdec(RetornaValorFormatado(ITem.price, False)) > 0 Then
                            ItemPadrao.PrecoUnitario = (mCdec(RetornaValorFormatado(ITem.price, False)) + mCdec(RetornaValorFormatado(ITem.subItemsPrice, False)))
                        ElseIf mCdec(RetornaValorFormatado(ITem.totalPrice, False)) > 0 And mCdec(RetornaValorFormatado(ITem.quantity, False)) > 0 Then
                            ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(ITem.totalPrice, False)) / mCdec(RetornaValorFormatado(ITem.quantity, False))
                        End If
                        ' If no unit price was found but a total exists, ValorTotal comes from
                        ' totalPrice, whole when weighed and per unit otherwise, and the unit
                        ' price is derived back from it.
                        If mCdec(RetornaValorFormatado(ITem.totalPrice, False)) > 0 And ItemPadrao.PrecoUnitario = 0 Then

                            If TipoPesoProduto Then
                                ItemPadrao.ValorTotal = mCdec(RetornaValorFormatado(ITem.totalPrice, False))
                                ItemPadrao.PrecoUnitario = ItemPadrao.ValorTotal / ItemPadrao.Quantidade
                            Else
                                If mCdec(RetornaValorFormatado(ITem.quantity, False)) > 0 Then
                                    ItemPadrao.ValorTotal = mCdec(RetornaValorFormatado(ITem.totalPrice, False)) / mCdec(RetornaValorFormatado(ITem.quantity, False))
                                End If
                            End If
                            ItemPadrao.PrecoUnitario = ItemPadrao.ValorTotal / ItemPadrao.Quantidade


                        ElseIf ItemPadrao.PrecoUnitario > 0 Then
                            ' Example: price 20 on a "1/2" item gives ValorTotal 20 × 0.5 = 10.
                            ItemPadrao.ValorTotal = ItemPadrao.PrecoUnitario * ItemPadrao.Quantidade
                        End If
                        ItemPadrao.IdVinculo = CodigoPedido

                        ItemPadrao.Nome = mCstr(ITem.name)
                        ItemPadrao.Descricao = mCstr(ITem.name)

                        ' Pickup orders start every observation with "Vem Buscar", joined to the
                        ' item's own notes by a backslash, e.g. "Vem Buscar\sem cebola".
                        If XEntrega.RETIRARBALCAO = "S" Then
                            ItemPadrao.Obs = "Vem Buscar"
                        End If
                        If mCstr(ItemPadrao.Obs).Trim.Length > 0 And mCstr(ITem.observations).Trim.Length > 0 Then
                            ItemPadrao.Obs = mCstr(ItemPadrao.Obs) & "\" & mCstr(ITem.observations)
                        ElseIf mCstr(ITem.observations).Trim.Length > 0 Then
                            ItemPadrao.Obs = mCstr(ITem.observations)
                        End If

                        If Not ITem.subItems Is Nothing Then

                            ' Applies the same name-prefix rule as for items and stores the result
                            ' on the sub-item for the passes below.
                            For Each SubItens In ITem.subItems
                                If Mid(mCstr(SubItens.name).Trim, 1, 3) = "1/2" Then
                                    SubItens.Quantidade = 0.5
                                ElseIf Mid(mCstr(SubItens.name).Trim, 1, 3) = "1/3" Then
                                    SubItens.Quantidade = 0.333
                                ElseIf Mid(mCstr(SubItens.name).Trim, 1, 3) = "1/4" Then
                                    SubItens.Quantidade = 0.25
                                ElseIf Mid(mCstr(SubItens.name).Trim, 1, 3) = "1/5" Then
                                    SubItens.Quantidade = 0.2
                                Else
                                    SubItens.Quantidade = mCdec(RetornaValorFormatado(SubItens.quantity, False))
                                End If

                            Next
                            ' Consecutive type "7" sub-items with fractional Quantidade are
                            ' gathered into groups lettered from "A". A group closes once its
                            ' fractions reach 0.96, which lets three thirds (0.999) close one. The
                            ' highest price seen in each group is kept in ListaIndicePreco.
                            Dim SomadorPrecoMaior As Double = 0
                            Dim SomaParaQuantidadeTotal As Double = 0
                            Dim CodigoIteracao As Integer = 65
                            'Agora vamos mudar o valor do primeiro item fracionado para o primeiro quando a quantidade for maior que 1, sempre inserindo aa ele o valor do preco maior.
                            Dim ListaIndicePreco As New List(Of IndiceValorFracionado)
                            For Each SubItens In ITem.subItems
                                If SubItens.type = "7" And mCdec(RetornaValorFormatado(SubItens.quantity, False)) > 0 And mCdec(RetornaValorFormatado(SubItens.Quantidade, False)) < 1 Then
                                    SubItens.TemItensComPrecoDaMaior = True
                                    SomaParaQuantidadeTotal += mCdec(RetornaValorFormatado(SubItens.Quantidade, False))
                                    If mCdec(RetornaValorFormatado(SubItens.price, False)) > SomadorPrecoMaior Then
                                        SomadorPrecoMaior = mCdec(RetornaValorFormatado(SubItens.price, False))
                                        ' When a higher price appears in the same group, the entry
                                        ' for the current letter is updated in place, so the list
                                        ' holds at most one entry per letter.
                                        Dim Indice As Integer = ListaIndicePreco.FindIndex(Function(e) e.Indice = Chr(CodigoIteracao))
                                        If Indice >= 0 Then
                                            ListaIndicePreco(Indice).Valor = SomadorPrecoMaior
                                        Else
                                            ListaIndicePreco.Add(New IndiceValorFracionado() With {.Indice = Chr(CodigoIteracao), .Valor = SomadorPrecoMaior})
                                        End If
                                    End If
                                    SubItens.IndiceValorFracionado = Chr(CodigoIteracao)
                                    ' Resetting the price here keeps the next group's maximum
                                    ' independent. Example: halves at 40 and 50 sum to 1.0, group
                                    ' "A" records 50, and the next fraction starts group "B".
                                    If SomaParaQuantidadeTotal >= 0.96 Then
                                        CodigoIteracao += 1
                                        SomaParaQuantidadeTotal = 0
                                        SomadorPrecoMaior = 0
                                    End If
                                End If
                            Next
                            ' Every sub-item in a group is repriced to the group's highest price.
                            ' Two halves at 40 and 50 both become 50, and with Quantidade 0.5 each
                            ' one contributes 25.
                            For Each IndicePreco In ListaIndicePreco
                                For Each SubItens In ITem.subItems
                                    If SubItens.TemItensComPrecoDaMaior And SubItens.IndiceValorFracionado = IndicePreco.Indice Then
                                        SubItens.price = IndicePreco.Valor.ToString
                                        SubItens.totalPrice = IndicePreco.Valor.ToString
                                    End If
                                Next
                            Next

                            For Each SubItens In ITem.subItems
                                ' Creates one record per whole unit of the sub-item's quantity, so
                                ' quantity 2 gives two records and quantity 0 gives none.
                                For J As Integer = 1 To mCdec(RetornaValorFormatado(SubItens.quantity, False))
                                    Dim SubItemPadrao As New SubItemPadrao

                                    If XEntrega.RETIRARBALCAO = "S" Then
                                        SubItemPadrao.Obs = "Vem Buscar"
                                    End If

                                    If mCstr(SubItemPadrao.Obs).Trim.Length > 0 And mCstr(SubItens.Obs).Trim.Length > 0 Then
                                        SubItemPadrao.Obs = mCstr(SubItemPadrao.Obs) & "\" & mCstr(SubItens.Obs)
                                    ElseIf mCstr(SubItens.Obs).Trim.Length > 0 Then
                                        SubItemPadrao.Obs = mCstr(SubItens.Obs)
                                    End If

                                    ' Codes that are purely numeric, or digits with only the
                                    ' letter O or only the letter P as judged by the helpers, keep
                                    ' just their digits as CodigoPDV.
                                    If (TemNumeroESomenteNumero(mCstr(SubItens.externalCode)) AndAlso RetornaSomenteNumero(SubItens.externalCode).Length > 0) Or (TemNumeroESomenteLetraO(mCstr(SubItens.externalCode)) AndAlso RetornaSomenteNumero(SubItens.externalCode).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(SubItens.externalCode)) AndAlso RetornaSomenteNumero(SubItens.externalCode).Length > 0) Then
                                        SubItemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(SubItens.externalCode))
                                    Else
                                        SubItemPadrao.CodigoPDV = ""
                                    End If

                                    ' A code starting with P opens a new grouping letter. This
                                    ' sub-item and the later ones are then lettered apart from
                                    ' their parent, and the next ItemPadrao continues from the
                                    ' shared counter.
                                    If Mid(mCstr(SubItens.externalCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(SubItens.externalCode)) And RetornaSomenteNumero(mCstr(SubItens.externalCode)).Length > 0 Then
                                        CodigoAgrup += 1
                                    End If

                                    SubItemPadrao.IndiceAgru = Chr(CodigoAgrup)

                                    ' Records are capped at quantity 1 because the J loop already
                                    ' expands whole units; fractions keep their value, e.g. 0.5.
                                    If SubItens.Quantidade < 1 Then
                                        SubItemPadrao.Quantidade = SubItens.Quantidade
                                    Else
                                        SubItemPadrao.Quantidade = 1
                                    End If


                                    ' With a positive price, ValorTotal is price times the
                                    ' record's quantity, e.g. 50 × 0.5 = 25; the other branches
                                    ' apply only when price is zero.
                                    If mCdec(RetornaValorFormatado(SubItens.price, False)) > 0 Then
                                        SubItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(SubItens.price, False))
                                    ElseIf mCdec(RetornaValorFormatado(SubItens.totalPrice, False)) > 0 And mCdec(SubItens.Quantidade) > 0 Then
                                        SubItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(SubItens.totalPrice, False)) / mCdec(RetornaValorFormatado(SubItens.quantity, False))

                                    End If
                                    If mCdec(RetornaValorFormatado(SubItens.totalPrice, False)) > 0 And SubItemPadrao.PrecoUnitario = 0 Then
                                        SubItemPadrao.ValorTotal = mCdec(RetornaValorFormatado(SubItens.totalPrice, False)) * SubItemPadrao.Quantidade / mCdec(RetornaValorFormatado(SubItens.quantity, False))
                                    ElseIf SubItemPadrao.PrecoUnitario = 0 Then
                                        SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario * SubItemPadrao.Quantidade / mCdec(RetornaValorFormatado(SubItens.quantity, False))
                                    Else
                                        SubItemPadrao.ValorTotal = SubItemPadrao.PrecoUnitario * SubItemPadrao.Quantidade
                                    End If
                                    SubItemPadrao.IdVinculo = CodigoPedido
                                    SubItemPadrao.Nome = mCstr(SubItens.name)
                                    SubItemPadrao.Descricao = mCstr(SubItens.name)
                                    ' Priced sub-items show their unit price, formatted to two
                                    ' decimals in parentheses, in the observation, e.g. "(50,00)"
                                    ' or "Vem Buscar\(50,00)" under a comma-decimal culture.
                                    If mCdec(RetornaValorFormatado(SubItens.price, False)) > 0 Then
                                        If mCstr(SubItemPadrao.Obs).Trim.Length > 0 Then
                                            SubItemPadrao.Obs = SubItemPadrao.Obs & "\(" & FormatNumber(mCdec(RetornaValorFormatado(SubItens.price, False)), 2).Trim & ")"
                                        Else
                                            SubItemPadrao.Obs = "(" & FormatNumber(mCdec(RetornaValorFormatado(SubItens.price, False)), 2).Trim & ")"
                                        End If
                                    End If

                                    ListaSubItens.Add(SubItemPadrao)
                                Next
                            Next
                            ItemPadrao.ListaSubItens = ListaSubItens
                        End If
                        ListaItensPadrao.Add(ItemPadrao)

                    Next

                Next
                ' Alignment runs over the whole list before GeraRegistrosMoventra builds TMoventra
                ' with the customer code resolved above. When Ped.items is Nothing neither call
                ' runs, and TMoventra keeps its incoming value.
                Dim classeitens As New ItemPadrao
                classeitens.AlinhaRegistrosItensPadrao(ListaItensPadrao, "", False)
                TMoventra = classeitens.GeraRegistrosMoventra(ListaItensPadrao, XEntrega.CLIENTE, True)

            End If
            ' The return value carries nothing; callers read the ByRef arguments.
            Return Nothing
        Catch ex As Exception
            ' A Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try


    End Function

End Class

''' <summary>
''' Describes one fraction group: Indice is its letter and Valor the highest sub-item price seen in
''' it.
''' </summary>
Public Class IndiceValorFracionado
    Public Property Indice As String
    Public Property Valor As Double
End Class

''' <summary>
''' Amounts and preparation time arrive as strings and are converted at each use through
''' RetornaValorFormatado, mCdec or RetornaSomenteNumero. customer, deliveryAddress, indoor, items
''' and payments are public fields rather than properties.
''' </summary>
Public Class Pedido
    Public Property id As String
    Public Property reference As String
    Public Property shortReference As String
    Public Property sequenceDay As String
    Public Property isTotem As Boolean
    Public Property type As String
    Public Property createdAt As String
    Public Property preparationTimeInSeconds As String
    Public customer As customer
    Public deliveryAddress As deliveryAddress
    Public indoor As indoor
    Public items As List(Of items)
    Public payments As List(Of payments)
    Public Property deliveryFee As String
    Public Property discount As String
    Public Property subTotal As String
    Public Property totalPrice As String
End Class

Public Class customer
    Public Property id As String
    Public Property name As String
    Public Property email As String
    Public Property phone As String
    Public Property taxPayerIdentificationNumber As String
End Class

Public Class deliveryAddress
    Public Property streetName As String
    Public Property streetNumber As String
    Public Property complement As String
    Public Property neighboardhood As String
    Public Property city As String
    Public Property state As String
    Public Property postalCode As String
    Public Property reference As String
End Class

Public Class indoor
    Public Property table As String
    Public Property commander As String
End Class

''' <summary>
''' The conversion's first pass may overwrite price, subItemsPrice and totalPrice on these objects.
''' </summary>
Public Class items
    Public Property externalCode As String
    Public Property name As String
    Public Property observations As String
    Public Property quantity As String
    Public Property price As String
    Public Property subItemsPrice As String
    Public Property totalPrice As String
    Public subItems As List(Of subItems)
End Class

''' <summary>
''' Quantidade, TemItensComPrecoDaMaior and IndiceValorFracionado are set during conversion, from
''' the name prefix or quantity and by the fraction grouping; price and totalPrice may also be
''' overwritten there.
''' </summary>
Public Class subItems
    Public Property externalCode As String
    Public Property name As String
    Public Property type As String
    Public Property quantity As String
    Public Property price As String
    Public Property totalPrice As String
    Public Property Quantidade As Double
    Public Property TemItensComPrecoDaMaior As Boolean
    Public Property IndiceValorFracionado As String
    Public Property Obs As String
End Class

''' <summary>
''' The conversion reads code, value and prepaid from the first entry only.
''' </summary>
Public Class payments
    Public Property code As String
    Public Property name As String
    Public Property value As String
    Public Property prepaid As Boolean
End Class

''' <summary>
''' Shapes a token request carrying a grant type and user credentials.
''' </summary>
Public Class TokenEnvio
    Public Property grant_type As String
    Public Property username As String
    Public Property password As String
End Class

''' <summary>
''' Shapes a token response: a success flag and the token text.
''' </summary>
Public Class TokenRetorno
    Public Property success As Boolean
    Public Property token As String
End Class
End Namespace
