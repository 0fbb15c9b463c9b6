' Converts an Americanas marketplace order into this program's delivery record, customer record
' and item movement records, and declares the plain data classes that carry orders, customers,
' addresses, store data, tokens and small request bodies. RetornaEntregaAmericanas reads an Order
' and fills the delivery first, because the customer lookup and the item records both depend on
' values it sets there. It then finds or inserts the customer and expands each product unit into a
' standard item with its add-ons. Finally it hands the item list to ItemPadrao to build the
' MovEntra records. Results leave only through the ByRef arguments.
Imports RestSharp

Namespace Americanas
    Public Class Funcoes


        ''' <summary>
        ''' Fills XEntrega, XCliente and TMoventra in place from XPedido and sets no return value.
        ''' Any exception ends the mapping without being rethrown, so the caller sees the arguments
        ''' as filled up to the step that failed.
        ''' </summary>
        Function RetornaEntregaAmericanas(ByVal XPedido As Integracao.Americanas.Order, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
            Try
                XEntrega.Aplicacao = "I"
                XEntrega.Plataforma = "Americanas"
                XEntrega.TipoDelivery = ""
                ' The marketplace order id is kept as the delivery's external order number.
                XEntrega.NumeroPedidoDelivery = XPedido.id


                If XPedido.customer IsNot Nothing Then
                    XEntrega.cpf = mCstr(XPedido.customer.cpf)
                    XEntrega.CELULAR = mCstr(XPedido.customer.phone)
                    XEntrega.FONE = mCstr(XPedido.customer.phone)
                    XEntrega.Nome = mCstr(XPedido.customer.name)
                    XEntrega.NOMCLIENTE = mCstr(XPedido.customer.name)
                    ' The integration id is picked in priority order: cpf, then email, then phone,
                    ' then name. For example, an empty cpf with email "a@b" gives "a@b". This id
                    ' is the key used below to find or create the customer, so changing the order
                    ' changes which customer an order matches.
                    If mCstr(XPedido.customer.cpf).Length > 0 Then
                        XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.cpf)
                    Else
                        If mCstr(XPedido.customer.email).Length > 0 Then
                            XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.email)
                        Else
                            If mCstr(XPedido.customer.phone).Length > 0 Then
                                XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.phone)
                            Else
                                XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.name)
                            End If
                        End If
                    End If
                End If
                If XPedido.customer_address IsNot Nothing Then
                    XEntrega.BAIRRO = mCstr(XPedido.customer_address.neighborhood)
                    ' The company's city and state are used only when the field is Nothing. An
                    ' empty string is copied as it stands.
                    If XPedido.customer_address.city IsNot Nothing Then
                        XEntrega.Cidade = mCstr(XPedido.customer_address.city)
                    Else
                        XEntrega.Cidade = CIDADEEMPRESA
                    End If
                    ' Street and number are joined with " - ". When both are empty the address is
                    ' the bare separator.
                    XEntrega.Endereco = mCstr(XPedido.customer_address.street) & " - " & mCstr(XPedido.customer_address.number)
                    XEntrega.Complement = mCstr(XPedido.customer_address.complement)
                    XEntrega.CEP = mCstr(XPedido.customer_address.zip_code)
                    If XPedido.customer_address.state IsNot Nothing Then
                        XEntrega.UF = mCstr(XPedido.customer_address.state)
                    Else
                        XEntrega.UF = UFEMPRESA
                    End If
                End If

                XEntrega.BAIXA = "N"
                ' Rebuilds the date part of created_at by position. It expects a value shaped
                ' YYYY-MM-DD..., and characters 9-10, 6-7 and 1-4 become DD/MM/YYYY, which CDate
                ' then parses with the current culture. The time of day in created_at is dropped.
                ' A value of any other shape can make CDate throw, which ends the mapping.
                XEntrega.DATAC = CDate(Mid(XPedido.created_at, 9, 2) & "/" & Mid(XPedido.created_at, 6, 2) & "/" & Mid(XPedido.created_at, 1, 4))
                XEntrega.DATAENTREGA = XEntrega.DATAC
                XEntrega.EMPRESA = "W"
                XEntrega.Expedido = "N"
                XEntrega.FIADO = "N"
                XEntrega.formacliente = ""
                XEntrega.FUNCIONAP = ""
                XEntrega.FUNCIONARI = Operador
                ' The hour is the machine's current local time. TimeSpan text is cut to its first
                ' five characters, hh:mm, rather than taken from the order.
                XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                XEntrega.IdCartaoTicket = ""
                XEntrega.IMPRESSO = "N"
                XEntrega.KM = 0
                Dim FormaPgto As String = ""
                Dim BandeiraCartao As String = ""
                Dim TrocoPara As Double
                Dim Impresso As String = False
                XEntrega.OBS = ""
                XEntrega.PorcentTaxa = 0
                ' Three pickup methods, compared case-insensitively, mark the order as collected
                ' at the counter. They also append the pickup note to OBS.
                If mCstr(XPedido.delivery_method).ToUpper = "TAKEOUT" Or mCstr(XPedido.delivery_method).ToUpper = "TAKEOUT_LOCAL" Or mCstr(XPedido.delivery_method).ToUpper = "TAKEOUT_MARKETPLACE" Then
                    XEntrega.RETIRARBALCAO = "S"
                    XEntrega.OBS = XEntrega.OBS & "\Vem Buscar"
                Else
                    XEntrega.RETIRARBALCAO = "N"
                End If
                XEntrega.SitCancela = ""
                ' Fee, tip and amount arrive as strings and are converted through
                ' RetornaValorFormatado and mCdec before any arithmetic.
                XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.delivery_fee, True))
                XEntrega.Gorjeta = mCdec(RetornaValorFormatado(XPedido.tip, True))

                ' TOTAL adds fee and tip to the order amount, and SUBTOTAL removes them again.
                ' With amount 50, fee 5 and tip 2, TOTAL is 57 and SUBTOTAL is 50.
                XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.amount, True)) + XEntrega.TARIFA + XEntrega.Gorjeta
                XEntrega.SUBTOTAL = XEntrega.TOTAL - XEntrega.TARIFA - XEntrega.Gorjeta
                XEntrega.TROCO = 0
                XEntrega.TIPO = "0"
                XEntrega.DESCONTO = 0

                ' Only the exact, case-sensitive value PAGAMENTO_ONLINE marks the delivery as
                ' already paid.
                If XPedido.payment_method = "PAGAMENTO_ONLINE" Then
                    XEntrega.SITUACAOPGTO = "S"
                Else
                    XEntrega.SITUACAOPGTO = "N"
                End If

                ' PegaCodigoFinalizadora returns the payment code and fills BandeiraCartao and
                ' TrocoPara through its arguments. With TROCO set to zero above, the amount passed
                ' is TOTAL.
                FormaPgto = PegaCodigoFinalizadora(mCstr(XPedido.payment_method), BandeiraCartao, "Americanas", IIf(XEntrega.TROCO > 0, XEntrega.TROCO, XEntrega.TOTAL), TrocoPara, Impresso, "", "", "", False)
                If XEntrega.TROCO > 0 Then
                    ' FORMA is the payment code followed by the amount in a fixed 8-character,
                    ' right-aligned slot. FormatNumber gives 2 decimals with no digit grouping,
                    ' six spaces are prefixed, and the rightmost 8 characters are kept. For
                    ' example, 57 becomes "   57.00", or "   57,00" depending on the culture. Text
                    ' longer than 8 characters loses its leading characters.
                    XEntrega.FORMA = FormaPgto & Microsoft.VisualBasic.Right(Space(6) & FormatNumber(XEntrega.TROCO, 2, , , TriState.False).Trim, 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & BandeiraCartao
                ElseIf XEntrega.TOTAL > 0 Then
                    ' This is the same 8-character layout as above, built from TOTAL. When TOTAL
                    ' is zero or less, neither branch runs and FORMA keeps its previous value.
                    XEntrega.FORMA = FormaPgto & Microsoft.VisualBasic.Right(Space(6) & FormatNumber(XEntrega.TOTAL, 2, , , TriState.False).Trim, 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & BandeiraCartao
                End If

                ' Looks the customer up by the integration id chosen above and replaces XCliente
                ' with the result. The code then treats a CODIGO of zero, using mCint with default
                ' 0, as "not found".
                XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "")

                Dim IdCliente As Int64
                ' For a new customer, the record is built from the delivery fields just filled,
                ' and the integration id is stored so the next order from the same buyer finds it.
                ' CLIENTE is set only when InsereCliente returns a positive id. Otherwise it keeps
                ' whatever value it had.
                If mCint(XCliente.CODIGO, 0) = 0 Then
                    XCliente.BAIRRO = XEntrega.BAIRRO
                    XCliente.CELULAR = XEntrega.CELULAR
                    XCliente.CEP = mCstr(XEntrega.CEP)
                    XCliente.CIDADE = XEntrega.Cidade
                    XCliente.CPF = XEntrega.cpf
                    XCliente.EMAIL = mCstr(XEntrega.EMAIL)
                    XCliente.ENDER = XEntrega.Endereco
                    ' The delivery address stored on the customer also carries the complement,
                    ' joined with " - ".
                    XCliente.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                    XCliente.NUMERO = ""
                    XCliente.ESTADO = mCstr(XEntrega.UF)
                    XCliente.FIDELIZACAO = 0
                    XCliente.FIDELIZADO = "N"
                    XCliente.IdClienteAmericanas = XEntrega.IdClienteIntegracao
                    XCliente.FONE = XEntrega.FONE
                    XCliente.NOME = XEntrega.NOMCLIENTE
                    XCliente.OBSCLI = ""
                    XCliente.RG = ""
                    XCliente.SITUACAO = "A"
                    IdCliente = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "")
                    If IdCliente > 0 Then XEntrega.CLIENTE = IdCliente
                Else
                    ' For a known customer, the delivery takes the stored code and CPF, replacing
                    ' the CPF read from the order.
                    XEntrega.CLIENTE = XCliente.CODIGO
                    XEntrega.cpf = XCliente.CPF
                End If

                ' Grouping letters come from Chr(ContInd). Starting at 64 makes the first item's
                ' letter "A" (65). Each unit item takes the next letter, so two units give "A" and
                ' "B". Past 90 the sequence continues beyond "Z" into other characters.
                Dim ContInd As Integer = 64
                ' ContRegistro counts products, not units. All units and add-ons of one product
                ' therefore share the same IdVinculo.
                Dim ContRegistro = 0
                Dim ListaItens As New List(Of ItemPadrao)
                For Each Prod As Integracao.Americanas.products In XPedido.products
                    ContRegistro = ContRegistro + 1
                    ' Each unit becomes its own item with quantity 1. A quantity of 3 yields three
                    ' items. The Decimal limit is converted to Integer for the loop, so fractional
                    ' quantities are rounded, and zero or negative quantities produce no items.
                    For K As Integer = 1 To mCdec(Prod.quantity)
                        Dim ItemPadrao As New ItemPadrao
                        Dim ListaSubItens As New List(Of SubItemPadrao)
                        ' A PDV code is taken from the sku only when TemNumeroESomenteNumero
                        ' accepts it. Otherwise the code is left empty.
                        If TemNumeroESomenteNumero(mCstr(Prod.sku)) Then
                            ItemPadrao.CodigoPDV = RetornaSomenteNumero(mCstr(Prod.sku))
                        Else
                            ItemPadrao.CodigoPDV = ""
                        End If
                        ' A positive promotion price wins over the regular price. Because quantity
                        ' is 1, the unit price is also the item total.
                        If mCdec(RetornaValorFormatado(Prod.promotion_price, True)) > 0 Then
                            ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Prod.promotion_price, True))
                        Else
                            ItemPadrao.PrecoUnitario = mCdec(RetornaValorFormatado(Prod.price, True))
                        End If
                        ContInd = ContInd + 1
                        ItemPadrao.IndiceAgru = Chr(ContInd)
                        ItemPadrao.Quantidade = 1
                        ItemPadrao.ValorTotal = ItemPadrao.PrecoUnitario
                        ItemPadrao.IdVinculo = ContRegistro
                        ItemPadrao.Nome = mCstr(Prod.name)

                        ItemPadrao.Descricao = mCstr(Prod.description)
                        ItemPadrao.Obs = mCstr(Prod.note)
                        If Prod.inputs IsNot Nothing Then
                            ' The add-ons are expanded again for every unit of the parent. A
                            ' product of quantity 2 with an add-on of quantity 3 gives two items,
                            ' each with three sub-items of quantity 1.
                            For Each Adicional As inputs In Prod.inputs
                                For D As Integer = 1 To mCdec(Adicional.quantity)
                                    Dim ItemPadraoSub As New SubItemPadrao
                                    ' VB evaluates And before Or, so this reads (numeric-only and
                                    ' has digits) or (O-pattern and has digits) or (P-pattern and
                                    ' has digits). Any one of the three accepts the sku.
                                    If TemNumeroESomenteNumero(mCstr(Adicional.sku)) And RetornaSomenteNumero(mCstr(Adicional.sku)).Length > 0 Or TemNumeroESomenteLetraO(mCstr(Adicional.sku)) And RetornaSomenteNumero(mCstr(Adicional.sku)).Length > 0 Or TemNumeroESomenteLetraP(mCstr(Adicional.sku)) And RetornaSomenteNumero(mCstr(Adicional.sku)).Length > 0 Then
                                        ItemPadraoSub.CodigoPDV = RetornaSomenteNumero(mCstr(Adicional.sku))
                                    Else
                                        ItemPadraoSub.CodigoPDV = ""
                                    End If
                                    ' An add-on whose sku starts with "P" and passes the P check
                                    ' gets a fresh grouping letter. That letter is also consumed
                                    ' for the next items. Other add-ons share their parent's
                                    ' letter.
                                    If Mid(mCstr(Adicional.sku).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(Adicional.sku)) And RetornaSomenteNumero(mCstr(Adicional.sku)).Length > 0 Then
                                        ContInd = ContInd + 1
                                    End If
                                    ItemPadraoSub.IndiceAgru = Chr(ContInd)
                                    ' Add-on price is the listed price only. Promotion prices are
                                    ' not considered here.
                                    ItemPadraoSub.PrecoUnitario = mCdec(RetornaValorFormatado(Adicional.price, True))
                                    ItemPadraoSub.Quantidade = 1
                                    ItemPadraoSub.ValorTotal = ItemPadraoSub.PrecoUnitario
                                    ItemPadraoSub.IdVinculo = ContRegistro
                                    ItemPadraoSub.Nome = mCstr(Adicional.description)
                                    ItemPadraoSub.Descricao = mCstr(Adicional.description)
                                    ListaSubItens.Add(ItemPadraoSub)
                                Next

                            Next
                            ' Sub-items are attached only when at least one was produced, so items
                            ' without add-ons keep their default ListaSubItens.
                            If ListaSubItens IsNot Nothing AndAlso ListaSubItens.Count > 0 Then
                                ItemPadrao.ListaSubItens = ListaSubItens
                            End If

                        End If
                        ListaItens.Add(ItemPadrao)
                    Next
                Next

                ' ItemCard serves only to call the two list methods. Its own fields are not
                ' filled.
                Dim ItemCard As New ItemPadrao

                ' Alignment runs over the whole list before the MovEntra records are generated
                ' from it, so this order of the two calls must be kept.
                ItemCard.AlinhaRegistrosItensPadrao(ListaItens, "", False)
                ' The generated records replace TMoventra and are tied to the customer code
                ' resolved above.
                TMoventra = ItemCard.GeraRegistrosMoventra(ListaItens, XEntrega.CLIENTE, True)


            Catch ex As Exception
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Holds a single vehicle type value. Property names in these classes match the lower-case
    ''' field names they carry, so renaming them would break name-based mapping.
    ''' </summary>
    Public Class EnvioTipoVeiculo
        Private _vehicle_type_for_delivery As String

        Public Property vehicle_type_for_delivery() As String
            Get
                Return _vehicle_type_for_delivery
            End Get
            Set(ByVal value As String)
                _vehicle_type_for_delivery = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A short order summary with every value kept as a string, including amount and created_at.
    ''' Callers convert these values themselves.
    ''' </summary>
    Public Class Pedido
        Private _id As String
        Private _amount As String
        Private _store_id As String
        Private _status As String
        Private _type As String
        Private _payment_method As String
        Private _delivery_method As String
        Private _created_at As String

        Public Property id() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property

        Public Property amount() As String
            Get
                Return _amount
            End Get
            Set(ByVal value As String)
                _amount = value
            End Set
        End Property

        Public Property store_id() As String
            Get
                Return _store_id
            End Get
            Set(ByVal value As String)
                _store_id = value
            End Set
        End Property

        Public Property status() As String
            Get
                Return _status
            End Get
            Set(ByVal value As String)
                _status = value
            End Set
        End Property

        Public Property type() As String
            Get
                Return _type
            End Get
            Set(ByVal value As String)
                _type = value
            End Set
        End Property

        Public Property payment_method() As String
            Get
                Return _payment_method
            End Get
            Set(ByVal value As String)
                _payment_method = value
            End Set
        End Property

        Public Property delivery_method() As String
            Get
                Return _delivery_method
            End Get
            Set(ByVal value As String)
                _delivery_method = value
            End Set
        End Property

        Public Property created_at() As String
            Get
                Return _created_at
            End Get
            Set(ByVal value As String)
                _created_at = value
            End Set
        End Property

    End Class

    Public Class Orders
        ''' <summary>
        ''' A public field that is not initialised, so it stays Nothing until a list is assigned.
        ''' </summary>
        Public Pedidos As List(Of Pedido)
    End Class

    ''' <summary>
    ''' Carries only the id of a cancellation reason, as a string.
    ''' </summary>
    Public Class MotivoCancelamento
        Private _reason_id As String

        Public Property reason_id() As String
            Get
                Return _reason_id
            End Get
            Set(ByVal value As String)
                _reason_id = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Preparation time, held as a string with no unit or range enforced here.
    ''' </summary>
    Public Class TempoPreparacao
        Private _time As String

        Public Property time() As String
            Get
                Return _time
            End Get
            Set(ByVal value As String)
                _time = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' The full order read by RetornaEntregaAmericanas. Monetary fields such as amount, tip and
    ''' delivery_fee are strings and are converted only during mapping. The nested objects are
    ''' public fields rather than properties. customer and customer_address may be Nothing and are
    ''' checked before use.
    ''' </summary>
    Public Class Order
        Private _id As String
        Private _amount As String
        Private _tip As String
        Private _fee As String
        Private _store_id As String
        Private _store_name As String
        Private _delivery_fee As String
        Private _status As String
        Private _type_order As String
        Private _delivery_method As String
        Private _created_at As String
        Private _payment_method As String

        Public customer As customer
        ''' <summary>
        ''' Unlike the neighbouring public fields, the deliveryman is private and exposed through
        ''' the property below.
        ''' </summary>
        Private _deliveryman As String
        Public store As store
        Public customer_address As customer_address
        Public products As List(Of products)

        Public Property id() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property

        Public Property amount() As String
            Get
                Return _amount
            End Get
            Set(ByVal value As String)
                _amount = value
            End Set
        End Property

        Public Property tip() As String
            Get
                Return _tip
            End Get
            Set(ByVal value As String)
                _tip = value
            End Set
        End Property

        Public Property fee() As String
            Get
                Return _fee
            End Get
            Set(ByVal value As String)
                _fee = value
            End Set
        End Property

        Public Property store_id() As String
            Get
                Return _store_id
            End Get
            Set(ByVal value As String)
                _store_id = value
            End Set
        End Property

        Public Property store_name() As String
            Get
                Return _store_name
            End Get
            Set(ByVal value As String)
                _store_name = value
            End Set
        End Property

        Public Property delivery_fee() As String
            Get
                Return _delivery_fee
            End Get
            Set(ByVal value As String)
                _delivery_fee = value
            End Set
        End Property

        Public Property status() As String
            Get
                Return _status
            End Get
            Set(ByVal value As String)
                _status = value
            End Set
        End Property

        Public Property type_order() As String
            Get
                Return _type_order
            End Get
            Set(ByVal value As String)
                _type_order = value
            End Set
        End Property

        Public Property delivery_method() As String
            Get
                Return _delivery_method
            End Get
            Set(ByVal value As String)
                _delivery_method = value
            End Set
        End Property

        Public Property created_at() As String
            Get
                Return _created_at
            End Get
            Set(ByVal value As String)
                _created_at = value
            End Set
        End Property

        Public Property payment_method() As String
            Get
                Return _payment_method
            End Get
            Set(ByVal value As String)
                _payment_method = value
            End Set
        End Property

        Public Property deliveryman() As String
            Get
                Return _deliveryman
            End Get
            Set(ByVal value As String)
                _deliveryman = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Store identification data. The mapping above does not read it.
    ''' </summary>
    Public Class store
        Private _id As String
        Private _name As String
        Private _ein As String
        Private _tax_model As String
        Private _corporate_name As String

        Public Property id() As String
            Get
                Return _id
            End Get
            Set(ByVal value As String)
                _id = value
            End Set
        End Property

        Public Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property ein() As String
            Get
                Return _ein
            End Get
            Set(ByVal value As String)
                _ein = value
            End Set
        End Property

        Public Property tax_model() As String
            Get
                Return _tax_model
            End Get
            Set(ByVal value As String)
                _tax_model = value
            End Set
        End Property

        Public Property corporate_name() As String
            Get
                Return _corporate_name
            End Get
            Set(ByVal value As String)
                _corporate_name = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Buyer data. cpf, email, phone and name are read in that priority to form the customer's
    ''' integration id.
    ''' </summary>
    Public Class customer
        Private _name As String
        Private _email As String
        Private _cpf As String
        Private _phone As String

        Public Property name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        Public Property email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                _email = value
            End Set
        End Property

        Public Property cpf() As String
            Get
                Return _cpf
            End Get
            Set(ByVal value As String)
                _cpf = value
            End Set
        End Property

        Public Property phone() As String
            Get
                Return _phone
            End Get
            Set(ByVal value As String)
                _phone = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Delivery address. City and state fall back to the company's values when they are Nothing,
    ''' and street and number are joined into one address line.
    ''' </summary>
    Public Class customer_address
        Private _street As String
        Private _number As String
        Private _complement As String
        Private _neighborhood As String
        Private _city As String
        Private _state As String
        Private _zip_code As String

        Public Property street() As String
            Get
                Return _street
            End Get
            Set(ByVal value As String)
                _street = value
            End Set
        End Property

        Public Property number() As String
            Get
                Return _number
            End Get
            Set(ByVal value As String)
                _number = value
            End Set
        End Property

        Public Property complement() As String
            Get
                Return _complement
            End Get
            Set(ByVal value As String)
                _complement = value
            End Set
        End Property

        Public Property neighborhood() As String
            Get
                Return _neighborhood
            End Get
            Set(ByVal value As String)
                _neighborhood = value
            End Set
        End Property

        Public Property city() As String
            Get
                Return _city
            End Get
            Set(ByVal value As String)
                _city = value
            End Set
        End Property

        Public Property state() As String
            Get
                Return _state
            End Get
            Set(ByVal value As String)
                _state = value
            End Set
        End Property

        Public Property zip_code() As String
            Get
                Return _zip_code
            End Get
            Set(ByVal value As String)
                _zip_code = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Holds the access token returned by an authentication call.
    ''' </summary>
    Public Class token
        Private _access_token As String

        Public Property access_token() As String
            Get
                Return _access_token
            End Get
            Set(ByVal value As String)
                _access_token = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Request body for obtaining a token, with grant type, client credentials and scope, all kept
    ''' as plain strings.
    ''' </summary>
    Public Class tokenEnvio
        Private _grant_type As String
        Private _client_id As String
        Private _client_secret As String
        Private _scope As String

        Public Property grant_type() As String
            Get
                Return _grant_type
            End Get
            Set(ByVal value As String)
                _grant_type = value
            End Set
        End Property

        Public Property client_id() As String
            Get
                Return _client_id
            End Get
            Set(ByVal value As String)
                _client_id = value
            End Set
        End Property

        Public Property client_secret() As String
            Get
                Return _client_secret
            End Get
            Set(ByVal value As String)
                _client_secret = value
            End Set
        End Property

        Public Property scope() As String
            Get
                Return _scope
            End Get
            Set(ByVal value As String)
                _scope = value
            End Set
        End Property

    End Class
End Namespace
