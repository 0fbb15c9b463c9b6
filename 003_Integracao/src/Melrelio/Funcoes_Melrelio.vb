' Turns one delivery-platform order into a local delivery record, a customer row and a list of
' stock-movement records. Funcoes.RetornaEntregaMelrelio copies order fields into XEntrega,
' resolves the payment code, finds or inserts the customer by integration id, and then expands
' products and modifiers into grouped items. Those items become TMoventra. The customer step must
' run before item generation because XEntrega.CLIENTE is passed on with the items. The other
' classes are data shapes for user, store, address, coordinates, rating and vendor-status
' payloads.
Namespace Melrelio
Public Class Funcoes
    ''' <summary>
    ''' Results go out only through the ByRef XEntrega and TMoventra. Any exception ends the method
    ''' quietly, leaving XEntrega filled only up to the failing step and TMoventra unchanged.
    ''' </summary>
    Public Function RetornaEntregaMelrelio(ByVal XPedido As Pedido, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra))
        Try

            XEntrega.Aplicacao = "I"

            XEntrega.Plataforma = "Melrelio"

            XEntrega.TipoDelivery = ""

            XEntrega.NumeroPedidoDelivery = mCstr(XPedido.sequential)

            XEntrega.BAIRRO = mCstr(XPedido.address.district)

            XEntrega.BAIXA = "N"

            XEntrega.CELULAR = mCstr(XPedido.user.phone)

            XEntrega.Cidade = mCstr(XPedido.address.city)

            XEntrega.IdClienteIntegracao = mCstr(XPedido.user._id)

            ' The document is kept only if CONSISTECPFCNPJ accepts it. It is checked as a CPF when
            ' it has 11 digits and as a CNPJ when it has 14, so "123.456.789-09" is validated as a
            ' CPF, and any rejected value is blanked.
            XEntrega.cpf = mCstr(XPedido.document).Trim
            If XEntrega.cpf.Length > 0 Then
                If CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False), "", "", "") = False Then
                    XEntrega.cpf = ""
                End If
            End If


            ' Expects a "yyyy-MM-dd..." string: characters 9-10, 6-7 and 1-4 are rebuilt as
            ' dd/MM/yyyy. If that is not a valid date, today's date is used instead.
            If IsDate(Mid(XPedido.Date, 9, 2) + "/" + Mid(XPedido.Date, 6, 2) + "/" + Mid(XPedido.Date, 1, 4)) Then
                XEntrega.DATAC = CDate(Mid(XPedido.Date, 9, 2) + "/" + Mid(XPedido.Date, 6, 2) + "/" + Mid(XPedido.Date, 1, 4))
            Else
                XEntrega.DATAC = CDate(Now.ToShortDateString)
            End If

            ' Only scheduled orders with a non-empty scheduled date get their own delivery date,
            ' using the same day/month/year slicing on mCdate's result. All other orders deliver
            ' on the order date.
            If XPedido.scheduled And mCstr(XPedido.scheduledDate).Trim.Length > 0 Then
                XEntrega.DATAENTREGA = CDate(Mid(mCdate(XPedido.scheduledDate), 9, 2) + "/" + Mid(mCdate(XPedido.scheduledDate), 6, 2) + "/" + Mid(mCdate(XPedido.scheduledDate), 1, 4))
            Else
                XEntrega.DATAENTREGA = XEntrega.DATAC
            End If

            ' Strips commas and turns dots into decimal commas, so "1,234.50" becomes "1234,50".
            ' DESCONTO is assigned again further down from RetornaValorFormatado, so this value
            ' does not survive.
            XEntrega.DESCONTO = CDbl(mCdec(XPedido.discount.Replace(",", "").Replace(".", ",")))

            XEntrega.EMPRESA = "W"

            XEntrega.Endereco = mCstr(XPedido.address.address) + ", " + mCstr(XPedido.address.number)

            XEntrega.Complement = mCstr(XPedido.address.complement)

            If XPedido.address.latlng IsNot Nothing Then
                XEntrega.Latitude = mCstr(XPedido.address.latlng.lat)

                XEntrega.Longitude = mCstr(XPedido.address.latlng.lng)
            End If
            XEntrega.Expedido = "N"

            XEntrega.FIADO = "N"

            XEntrega.FONE = mCstr(XPedido.user.phone)

            XEntrega.formacliente = ""

            XEntrega.FUNCIONAP = ""

            XEntrega.FUNCIONARI = Operador

            ' The first five characters of the time of day give hh:mm.
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)

            XEntrega.IdCartaoTicket = ""

            XEntrega.IMPRESSO = "N"

            XEntrega.KM = 0

            XEntrega.NOMCLIENTE = mCstr(XPedido.user.name)
            XEntrega.Nome = mCstr(XPedido.user.name)
            Dim formapagto As String = ""
            Dim formarecebeu As String = ""
            Dim ForcaFinaliza As Boolean = False
            XEntrega.OBS = mCstr(XPedido.Notes)

            XEntrega.PorcentTaxa = 0.0

            ' Pickup orders are flagged with RETIRARBALCAO "S", and a marker is appended to the
            ' notes.
            If XPedido.delivery Then
                XEntrega.RETIRARBALCAO = "N"
            Else
                XEntrega.RETIRARBALCAO = "S"

                XEntrega.OBS = XEntrega.OBS + "\" + "Vem Buscar"
            End If

            XEntrega.SitCancela = ""

            XEntrega.SUBTOTAL = CDbl(mCdec(RetornaValorFormatado(XPedido.subtotal, False)))

            XEntrega.TARIFA = CDbl(mCdec(RetornaValorFormatado(XPedido.deliveryTax, False)))

            XEntrega.TIPO = "0"

            XEntrega.DESCONTO = CDbl(mCdec(RetornaValorFormatado(XPedido.discount, False)))

            XEntrega.TOTAL = CDbl(mCdec(RetornaValorFormatado(XPedido.total, False)))

            XEntrega.TROCO = CDbl(mCdec(RetornaValorFormatado(XPedido.change, False)))
            ' A positive change amount is turned into the amount tendered. With a total of 42.50
            ' and change of 7.50, TROCO becomes 50.00. This relies on TOTAL already being set
            ' above.
            If XEntrega.TROCO > 0 Then
                XEntrega.TROCO = XEntrega.TROCO + XEntrega.TOTAL
            End If

            ' formarecebeu and ForcaFinaliza are read back after this call, so it fills them in
            ' addition to returning the payment code. The total uses the same comma/dot swap as
            ' the first discount parse.
            formapagto = PegaCodigoFinalizadora(mCstr(XPedido.payment.cod), formarecebeu, "Melrelio", CDbl(XPedido.total.Replace(",", "").Replace(".", ",")), 0.0, ForcaFinaliza, "", "", "", False)
            XEntrega.SITUACAOPGTO = IIf(ForcaFinaliza, "S", "N")


            If XEntrega.TROCO > 0 Then
                ' FORMA is the payment code followed by the amount, right-aligned in 8 characters.
                ' For example, "50,00" becomes "   50,00". Longer amounts lose their leftmost
                ' characters.
                XEntrega.FORMA = formapagto + Right(Space(6) + FormatNumber(XEntrega.TROCO, 2), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + formarecebeu
            Else
                ' With no change, the total is used without digit grouping (TriState.False). When
                ' the total is also zero, FORMA and FORMACARTAO are left untouched.
                If XEntrega.TOTAL > 0 Then

                    XEntrega.FORMA = formapagto + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + formarecebeu
                End If
            End If

            Dim xCli As New Clientes
            ' The customer is looked up only by the platform's customer id. A CODIGO of 0 means no
            ' match, so a new customer is built from the order.
            xCli = xCli.RetornaCliente(0, 0, 0, XEntrega.IdClienteIntegracao, "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            If mCint(xCli.CODIGO, 0) = 0 Then
                xCli.BAIRRO = XEntrega.BAIRRO

                xCli.CELULAR = XEntrega.CELULAR

                xCli.CEP = mCstr(XPedido.address.zip)

                xCli.CIDADE = XEntrega.Cidade

                xCli.CPF = XEntrega.cpf


                xCli.EMAIL = mCstr(XPedido.user.email)

                xCli.ENDER = XEntrega.Endereco

                xCli.ENDERENT = XEntrega.Endereco + " - " + XEntrega.Complement

                ' NUMERO stays blank because the street number is already joined into ENDER.
                xCli.NUMERO = ""

                xCli.ESTADO = mCstr(XPedido.address.state)

                xCli.FIDELIZACAO = 0

                xCli.FIDELIZADO = "N"

                xCli.IdClienteMelrelio = XEntrega.IdClienteIntegracao

                xCli.FONE = XEntrega.FONE

                xCli.NOME = XEntrega.NOMCLIENTE

                xCli.OBSCLI = ""

                xCli.RG = ""

                xCli.SITUACAO = "A"

                Dim XIdCli As Long = xCli.InsereCliente(xCli, 0, 0, 0, XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                ' If the insert does not return a positive id, CLIENTE is left as it was.
                If XIdCli > 0 Then
                    XEntrega.CLIENTE = XIdCli
                End If

            Else
                ' For an existing customer, the stored CPF replaces the one validated from the
                ' order.
                XEntrega.CLIENTE = xCli.CODIGO
                XEntrega.cpf = xCli.CPF
            End If
            Dim xSeq As Integer = 0
            ' Starts at 64 so that the first grouping letter, Chr(65), is "A". It grows by one per
            ' item unit and per P-coded modifier.
            Dim xseqint As Integer = 64
            Dim xAuxCodigo As New List(Of String)
            Dim listaprodutos As New List(Of ItemPadrao)
            If XPedido.products IsNot Nothing Then
                For Each Prod As products In XPedido.products
                    Dim sprodutopesado As Boolean = False
                    Dim XProduto As New ProdutoTaltatix
                    ' A product counts as weighed when its quantity has a fraction (0.75 gives
                    ' 0.75 - 0 > 0), or when its numeric vendor code resolves to a product whose
                    ' TIPO is "KG". Because of AndAlso, RetornaProduto is only called for numeric
                    ' codes.
                    If (mCdec(RetornaValorFormatado(Prod.quantity, False)) > 0 AndAlso mCdec(RetornaValorFormatado(Prod.quantity, False)) - Int(mCdec(RetornaValorFormatado(Prod.quantity, False))) > 0) OrElse (TemNumeroESomenteNumero(Prod.externalVendorCode) AndAlso RetornaSomenteNumero(Prod.externalVendorCode).Length > 0 AndAlso XProduto.RetornaProduto(Prod.externalVendorCode, 1, "", 0, "", XProduto, False, False).CODIGO > 0 AndAlso XProduto.TIPO.Trim.ToUpper = "KG") Then
                        sprodutopesado = True
                    End If
                    ' A non-weighed quantity of 3 yields three items of quantity 1, while a
                    ' weighed product yields one item with the full quantity. A quantity of 0
                    ' yields no items.
                    For i As Integer = 1 To CInt(IIf(sprodutopesado, 1, mCdec(RetornaValorFormatado(Prod.quantity, False))))
                        xseqint += 1
                        xSeq += 1
                        Dim xitem As New ItemPadrao
                        xitem.IndiceAgru = Chr(xseqint)
                        If TemNumeroESomenteNumero(mCstr(Prod.externalVendorCode)) AndAlso RetornaSomenteNumero(mCstr(Prod.externalVendorCode)).Length > 0 Then
                            xitem.CodigoPDV = RetornaSomenteNumero(mCstr(Prod.externalVendorCode))
                        Else
                            xitem.CodigoPDV = ""
                        End If
                        xitem.Quantidade = IIf(sprodutopesado, mCdec(RetornaValorFormatado(Prod.quantity, False)), 1)
                        If mCdec(RetornaValorFormatado(Prod.total, False)) > 0 Then
                            ' Unit price is the line total divided by quantity. A total of 30 over
                            ' 3 units gives 10 per item. A weighed 0.75 with a total of 15 gives
                            ' 20, so ValorTotal is 20 * 0.75 = 15.
                            xitem.PrecoUnitario = CDbl(mCdec(RetornaValorFormatado(Prod.total, False)) / mCdec(RetornaValorFormatado(Prod.quantity, False)))
                        End If
                        xitem.ValorTotal = xitem.PrecoUnitario * xitem.Quantidade
                        ' IdVinculo ties the item to its modifiers, which get the same xSeq.
                        xitem.IdVinculo = xSeq
                        xitem.Nome = mCstr(Prod.name)
                        xitem.Descricao = mCstr(Prod.name)
                        xitem.Obs = mCstr(Prod.notes)


                        Dim listasubitens As New List(Of SubItemPadrao)
                        If Prod.modifiers IsNot Nothing Then
                            For Each submodificador As modifiers In Prod.modifiers
                                ' This loop sits inside the per-unit loop, so every unit copy of
                                ' the product gets the full modifier list. A modifier with
                                ' quantity 2 becomes two subitems of quantity 1, each priced at
                                ' total / quantity.
                                For k As Integer = 1 To CInt(mCdec(RetornaValorFormatado(submodificador.quantity, False)))
                                    Dim xSubItem As New SubItemPadrao
                                    ' The code is kept when any of the three TemNumero checks
                                    ' passes and it contains digits. Only its digits are stored as
                                    ' CodigoPDV.
                                    If (TemNumeroESomenteNumero(mCstr(submodificador.externalVendorCode)) AndAlso RetornaSomenteNumero(submodificador.externalVendorCode).Length > 0) Or (TemNumeroESomenteLetraO(mCstr(submodificador.externalVendorCode)) AndAlso RetornaSomenteNumero(submodificador.externalVendorCode).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(submodificador.externalVendorCode)) AndAlso RetornaSomenteNumero(submodificador.externalVendorCode).Length > 0) Then
                                        xSubItem.CodigoPDV = RetornaSomenteNumero(mCstr(submodificador.externalVendorCode))
                                    Else
                                        xSubItem.CodigoPDV = ""
                                    End If
                                    ' Codes starting with "P" advance the grouping letter, giving
                                    ' that subitem its own letter. For example, with parent "A"
                                    ' and modifier "P12", the subitem gets "B" and the next
                                    ' product starts at "C".
                                    If Mid(mCstr(submodificador.externalVendorCode).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(submodificador.externalVendorCode)) And RetornaSomenteNumero(mCstr(submodificador.externalVendorCode)).Length > 0 Then
                                        xseqint += 1
                                    End If
                                    xSubItem.IndiceAgru = Chr(xseqint)
                                    xSubItem.Quantidade = CDbl(mCdec(1))
                                    If mCdec(RetornaValorFormatado(submodificador.total, False)) > 0 Then
                                        xSubItem.PrecoUnitario = CDbl(mCdec(RetornaValorFormatado(submodificador.total, False)) / mCdec(RetornaValorFormatado(submodificador.quantity, False)))
                                    End If
                                    xSubItem.ValorTotal = xSubItem.PrecoUnitario
                                    xSubItem.IdVinculo = xSeq
                                    xSubItem.Nome = mCstr(submodificador.name)
                                    xSubItem.Descricao = mCstr(submodificador.name)
                                    xSubItem.Obs = mCstr(submodificador.notes)
                                    listasubitens.Add(xSubItem)
                                Next
                            Next
                        End If
                        ' ListaSubItens is only assigned when at least one modifier was produced.
                        If listasubitens IsNot Nothing AndAlso listasubitens.Count > 0 Then
                            xitem.ListaSubItens = listasubitens
                        End If
                        listaprodutos.Add(xitem)
                    Next
                Next
                Dim XItemClass As New ItemPadrao
                ' Items are aligned first and then converted into movement records for the
                ' resolved customer. When the order has no products, TMoventra is not assigned.
                XItemClass.AlinhaRegistrosItensPadrao(listaprodutos, "", False)

                TMoventra = XItemClass.GeraRegistrosMoventra(listaprodutos, XEntrega.CLIENTE, True)

            End If

        Catch ex As Exception

        End Try

    End Function
End Class
''' <summary>
''' Holds a token string plus the user it belongs to.
''' </summary>
Public Class authentication
    Public user As user

    Public Property token As String
End Class
''' <summary>
''' Describes the ordering person. _id, name, email and phone feed the delivery and the customer
''' record, and stores lists the stores linked to that user.
''' </summary>
Public Class user

    Public Property is_staff As Boolean

    Public Property is_active As Boolean

    Public Property _id As String

    Public Property name As String

    Public Property email As String

    Public Property phone As String

    Public Property document As String

    Public Property network As String

    Public Property totalOrders As String

    Public stores() As stores
End Class

''' <summary>
''' Pairs a store's registration details with its address.
''' </summary>
Public Class stores
    Public details As details

    Public address As address
End Class

Public Class details

    Public Property document As String

    Public Property email As String

    Public Property phone As String

    Public Property socialName As String

    Public Property storePhone As String
End Class

''' <summary>
''' When the order is mapped, address and number are joined with ", ", complement is appended to the
''' delivery address, zip fills CEP and state fills ESTADO. latlng may be Nothing and is checked
''' before use.
''' </summary>
Public Class address
    Public latlng As latlng

    Public Property address As String

    Public Property city As String

    Public Property complement As String

    Public Property district As String

    Public Property number As String

    Public Property state As String

    Public Property zip As String

End Class
''' <summary>
''' Coordinates are kept as strings and copied to the delivery unchanged.
''' </summary>
Public Class latlng
    Public Property lat As String

    Public Property lng As String
End Class
''' <summary>
''' Holds a star rating with free-text notes, a reply and a list of improvement entries.
''' </summary>
Public Class rating
    Public improvements() As String

    Public Property stars As String
    Public Property notes As String

    Public Property reply As String
End Class
''' <summary>
''' Holds a vendor name, its failed/finished fields as strings and its status history.
''' </summary>
Public Class externalVendors
    Public Property name As String

    Public Property failed As String

    Public Property finished As String

    Public status() As status
End Class

''' <summary>
''' A single status entry, with its date kept as an unparsed string.
''' </summary>
Public Class status

    Public Property _id As String

    Public Property name As String

    Public Property [date] As String

    Public Property obs As String
End Class
''' <summary>
''' Store data with address, details and the delivery and pickup times as strings.
''' </summary>
Public Class store
    Public Property _id As String

    Public Property name As String

    Public address As address

    Public Property deliveryTime As String

    Public Property toGoTime As String

    Public details As details

End Class
End Namespace
