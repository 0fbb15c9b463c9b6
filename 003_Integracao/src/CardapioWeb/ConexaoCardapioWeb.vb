' Turns an order detail shaped by the entity classes below into the system's delivery record, its
' customer and its movement lines. RetornaEntregaCardapioWeb first fills the Entrega from the
' customer, address, date, fee and payment data, and picks a finalizer code from the payment. It
' then finds the customer by integration id, or inserts one. Last, it expands every item and
' option into ItemPadrao and SubItemPadrao units, which ItemPadrao aligns and turns into MovEntra
' records. Results leave only through the ByRef arguments, and any exception raised inside is
' caught within the method.
Imports System.Runtime.ConstrainedExecution
Imports System.Security.Cryptography
Imports System.Web
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Namespace CardapioWeb
Public Class funcoes
    ''' <summary>
    ''' XEntrega and XCliente must already be instances, because their members are assigned and
    ''' RetornaCliente is called on XCliente directly. TMoventra is replaced, not appended to.
    ''' </summary>
    Public Function RetornaEntregaCardapioWeb(XPedido As DetalhePedido, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
        Try
            Dim VForma As String
            Dim VFormaCartao As String
            Dim VTipoMov As String


            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "CardapioWeb"
            XEntrega.TipoDelivery = ""

            XEntrega.NumeroPedidoDelivery = XPedido.id
            If XPedido.customer IsNot Nothing Then
                XEntrega.CELULAR = mCstr(XPedido.customer.phone)
                XEntrega.FONE = mCstr(XPedido.customer.phone)
                XEntrega.Nome = mCstr(XPedido.customer.name)
                XEntrega.NOMCLIENTE = mCstr(XPedido.customer.name)
                XEntrega.IdClienteIntegracao = mCstr(XPedido.customer.id)
            End If
            If XPedido.delivery_address IsNot Nothing Then
                XEntrega.BAIRRO = mCstr(XPedido.delivery_address.neighborhood)
                ' City and state fall back to the company's own values when the order leaves them
                ' out. Neighborhood, street, number and postal code have no fallback.
                If XPedido.delivery_address.city IsNot Nothing Then
                    XEntrega.Cidade = mCstr(XPedido.delivery_address.city)
                Else
                    XEntrega.Cidade = CIDADEEMPRESA
                End If
                ' Street and number are joined with a dash, so street "Rua A" with number "10"
                ' gives "Rua A - 10".
                XEntrega.Endereco = mCstr(XPedido.delivery_address.street) & " - " & mCstr(XPedido.delivery_address.number)
                XEntrega.Complement = mCstr(XPedido.delivery_address.complement)
                XEntrega.CEP = mCstr(XPedido.delivery_address.postal_code)
                If XPedido.delivery_address.state IsNot Nothing Then
                    XEntrega.UF = mCstr(XPedido.delivery_address.state)
                Else
                    XEntrega.UF = UFEMPRESA
                End If
            End If
            XEntrega.BAIXA = "N"


            ' created_at is read by position: characters 1-4, 6-7 and 9-10 are rebuilt in
            ' day/month/year order for CDate. Its time part is ignored, and HORA below comes from
            ' the local clock instead.
            XEntrega.DATAC = CDate(Mid(XPedido.created_at, 9, 2) & "/" & Mid(XPedido.created_at, 6, 2) & "/" & Mid(XPedido.created_at, 1, 4))
            XEntrega.DATAENTREGA = XEntrega.DATAC
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' The first five characters of the current time of day give hours and minutes.
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            VForma = ""
            VFormaCartao = ""
            VTipoMov = CBool(False)
            XEntrega.OBS = ""
            XEntrega.PorcentTaxa = 0

            ' Takeout and onsite orders are both treated as counter pickup, and a
            ' backslash-prefixed note is appended to OBS.
            If mCstr(XPedido.order_type).ToUpper = "TAKEOUT" Or mCstr(XPedido.order_type).ToUpper = "ONSITE" Then
                XEntrega.RETIRARBALCAO = "S"
                XEntrega.OBS = XEntrega.OBS & "\" & "Vem Buscar"
            Else
                XEntrega.RETIRARBALCAO = "N"
            End If

            XEntrega.SitCancela = ""
            XEntrega.DESCONTO = 0
            If XPedido.discounts IsNot Nothing Then
                For Each item In XPedido.discounts
                    ' All discount entries are summed, so discounts of 5 and 3 give DESCONTO 8.
                    XEntrega.DESCONTO += Convert.ToDouble(mCdec(RetornaValorFormatado(item.total, False)))
                Next
            End If

            XEntrega.TARIFA = Convert.ToDouble(mCdec(RetornaValorFormatado(XPedido.delivery_fee, False)))
            XEntrega.TaxaBigEntrega = Convert.ToDouble(mCdec(RetornaValorFormatado(XPedido.additional_fee, False)))
            XEntrega.TOTAL = Convert.ToDouble(mCdec(RetornaValorFormatado(XPedido.total, False)))
            ' Fees are taken out of the order total and the discount is added back. With total 50,
            ' delivery fee 8, additional fee 2, discount 5 and Gorjeta 0, the subtotal is 45.
            ' Gorjeta is whatever XEntrega already holds, since this method never sets it.
            XEntrega.SUBTOTAL = XEntrega.TOTAL - XEntrega.TARIFA - XEntrega.Gorjeta - XEntrega.TaxaBigEntrega + XEntrega.DESCONTO
            XEntrega.TROCO = 0
            XEntrega.TIPO = "0"
            XEntrega.SITUACAOPGTO = "N"
            Dim vpayment_method = ""
            If XPedido.payments IsNot Nothing Then
                ' The last payment visited sets the method passed on. An ONLINE payment marks the
                ' order as paid and ends the loop, so its change_for and any later payments are
                ' never read.
                For Each item In XPedido.payments
                    vpayment_method = item.payment_method
                    If item.payment_type.ToUpper.Trim = "ONLINE" Then
                        XEntrega.SITUACAOPGTO = "S"
                        Exit For
                    End If
                    If item.change_for IsNot Nothing Then
                        XEntrega.TROCO = Convert.ToDouble(mCdec(RetornaValorFormatado(item.change_for, False)))
                    End If
                Next
            End If

            ' The amount passed is the change value if there is one, otherwise the order total.
            Dim xCodigoFinalizadora As String = PegaCodigoFinalizadora(vpayment_method, VFormaCartao, "CardapioWeb", IIf(XEntrega.TROCO > 0, XEntrega.TROCO, XEntrega.TOTAL), 0, VTipoMov, "", "", "", False)
            VForma = xCodigoFinalizadora
            If XEntrega.TROCO > 0 Then
                ' FORMA is the finalizer code followed by the amount, formatted with two decimals
                ' and no digit grouping and right-aligned in eight characters. A five-character
                ' amount gets three leading spaces. If both the change and the total are zero,
                ' FORMA is left untouched.
                XEntrega.FORMA = VForma & Microsoft.VisualBasic.Right(Space(6) & FormatNumber(XEntrega.TROCO, 2, , , TriState.False).Trim, 8)
                XEntrega.FORMACARTAO += VFormaCartao

            ElseIf XEntrega.TOTAL > 0 Then
                XEntrega.FORMA = VForma & Microsoft.VisualBasic.Right(Space(6) & FormatNumber(XEntrega.TOTAL, 2, , , TriState.False).Trim, 8)
                XEntrega.FORMACARTAO += VFormaCartao
            End If

            ' The customer is looked up only by the integration id. A CODIGO of zero means none
            ' was found, so a new customer is built from the delivery data.
            XCliente = XCliente.RetornaCliente(0L, 0L, 0L, "", "", "", "", 0L, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao)
            If mCint(XCliente.CODIGO, 0) = 0 Then
                With XCliente
                    .BAIRRO = XEntrega.BAIRRO
                    .CELULAR = XEntrega.CELULAR
                    .CEP = mCstr(XEntrega.CEP)
                    .CIDADE = XEntrega.Cidade
                    .CPF = XEntrega.cpf
                    .EMAIL = mCstr(XEntrega.EMAIL)
                    .ENDER = XEntrega.Endereco
                    .ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                    .NUMERO = ""
                    .ESTADO = mCstr(XEntrega.UF)
                    .FIDELIZACAO = 0
                    .FIDELIZADO = "N"
                    .IdClienteCardapioWeb = XEntrega.IdClienteIntegracao
                    .FONE = XEntrega.FONE
                    .NOME = XEntrega.NOMCLIENTE
                    .OBSCLI = ""
                    .RG = ""
                    .SITUACAO = "A"

                End With
                Dim vCodCliente = XCliente.InsereCliente(XCliente, 0L, 0L, 0L, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao)
                ' CLIENTE is set only when the insert returns a positive code. Otherwise it keeps
                ' its earlier value, which GeraRegistrosMoventra later receives.
                If vCodCliente > 0 Then XEntrega.CLIENTE = vCodCliente
            Else
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
            End If

            ' vIndAgrup starts at 64, so the first increment gives Chr(65), "A". Every item unit,
            ' and every option whose code starts with P, takes the next character.
            Dim vIndAgrup = 64
            ' vIdVinculo counts order lines, so all unit copies of one line and all their options
            ' share one number.
            Dim vIdVinculo = 0
            Dim VListaItens As New List(Of ItemPadrao)

            'Level 2
            For Each item In XPedido.items
                vIdVinculo += 1
                ' Each line becomes one ItemPadrao per unit of quantity, each with quantity 1, so
                ' a quantity of 3 gives three records with the same price.
                For XX = 1 To Convert.ToInt32(mCdec(RetornaValorFormatado(item.quantity, False)))

                    Dim xitempadrao As New ItemPadrao
                    Dim vListaSubitens As New List(Of SubItemPadrao)

                    ' CodigoPDV is taken from the external code only when TemNumeroESomenteNumero
                    ' accepts it, and is left empty otherwise.
                    If TemNumeroESomenteNumero(mCstr(item.external_code)) Then
                        xitempadrao.CodigoPDV = RetornaSomenteNumero(mCstr(item.external_code))
                    Else
                        xitempadrao.CodigoPDV = ""
                    End If
                    If mCdec(RetornaValorFormatado(item.unit_price, False)) > 0 Then
                        xitempadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(item.unit_price, False)))
                    ElseIf mCdec(RetornaValorFormatado(item.total_price, False)) > 0 Then
                        xitempadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(item.total_price, False)) / mCdec(item.quantity))
                    End If
                    vIndAgrup += 1
                    xitempadrao.IndiceAgru = Chr(vIndAgrup)
                    xitempadrao.Quantidade = 1
                    xitempadrao.ValorTotal = xitempadrao.PrecoUnitario

                    xitempadrao.IdVinculo = vIdVinculo
                    xitempadrao.Nome = mCstr(item.name)
                    xitempadrao.Descricao = mCstr(item.name)
                    xitempadrao.Obs = mCstr(item.observation)
                    If item.options IsNot Nothing Then
                        'level 3
                        For Each xoptionx In item.options
                            ' Options are expanded the same way: one SubItemPadrao of quantity 1
                            ' per unit of the option's quantity, repeated for every unit copy of
                            ' the parent item.
                            For ZZ = 1 To Convert.ToInt32(mCdec(RetornaValorFormatado(xoptionx.quantity, False)))
                                Dim xsubitempadrao As New SubItemPadrao
                                ' The option's code is kept when any one of the three checks
                                ' accepts it and RetornaSomenteNumero gives at least one
                                ' character.
                                If (TemNumeroESomenteNumero(mCstr(xoptionx.external_code)) And RetornaSomenteNumero(mCstr(xoptionx.external_code)).Length > 0) Or (TemNumeroESomenteLetraO(mCstr(xoptionx.external_code)) And RetornaSomenteNumero(mCstr(xoptionx.external_code)).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(xoptionx.external_code)) And RetornaSomenteNumero(mCstr(xoptionx.external_code)).Length > 0) Then
                                    xsubitempadrao.CodigoPDV = RetornaSomenteNumero(mCstr(xoptionx.external_code))
                                Else
                                    xsubitempadrao.CodigoPDV = ""
                                End If
                                ' An option whose code starts with P and passes the P check moves
                                ' to a new grouping character. Other options take the character
                                ' their parent item or the last P option has. The next item unit
                                ' then continues counting from there.
                                If Mid(mCstr(xoptionx.external_code).Trim.ToUpper, 1, 1) = "P" And TemNumeroESomenteLetraP(mCstr(xoptionx.external_code)) And RetornaSomenteNumero(mCstr(xoptionx.external_code)).Length > 0 Then
                                    vIndAgrup += 1
                                End If
                                xsubitempadrao.IndiceAgru = Chr(vIndAgrup)
                                xsubitempadrao.PrecoUnitario = Convert.ToDouble(mCdec(RetornaValorFormatado(xoptionx.unit_price, False)))
                                xsubitempadrao.Quantidade = 1
                                xsubitempadrao.ValorTotal = xsubitempadrao.PrecoUnitario
                                xsubitempadrao.IdVinculo = vIdVinculo
                                xsubitempadrao.Nome = mCstr(xoptionx.name)
                                xsubitempadrao.Descricao = mCstr(xoptionx.name)
                                vListaSubitens.Add(xsubitempadrao)
                            Next

                        Next
                        ' ListaSubItens is assigned only when at least one option unit was made.
                        ' An item with no options keeps whatever value ItemPadrao gives it.
                        If vListaSubitens IsNot Nothing AndAlso vListaSubitens.Count > 0 Then
                            xitempadrao.ListaSubItens = vListaSubitens
                        End If
                    End If
                    VListaItens.Add(xitempadrao)
                Next
            Next
            Dim XX2 As New ItemPadrao
            ' The whole list is aligned first. GeraRegistrosMoventra then turns it into the
            ' MovEntra list returned through TMoventra, tagged with the customer code found above.
            XX2.AlinhaRegistrosItensPadrao(VListaItens, "", False)
            TMoventra = XX2.GeraRegistrosMoventra(VListaItens, XEntrega.CLIENTE, True)

        Catch ex As Exception

        End Try
    End Function
End Class


#Region "Entidades"

Public Class ListaPedido
    Public Pedidos As List(Of pedido)
End Class

Public Class pedido
    Public Property id As String
    Public Property status As String
    Public Property created_at As String
    Public Property order_type As String
    Public Property updated_at As String
    Public Property order_timing As String
    Public Property sales_channel As String
End Class

Public Class customer
    Public Property id As String
    Public Property name As String
    Public Property phone As String
End Class

Public Class schedule
    Public Property scheduled_date_time_start As String
    Public Property scheduled_date_time_end As String
End Class

''' <summary>
''' Member names follow the order payload. Amounts such as total, delivery_fee and additional_fee
''' stay strings until RetornaValorFormatado and mCdec parse them, and created_at stays a string
''' until it is read by character position.
''' </summary>
Public Class DetalhePedido

    Public Property id As String
    Public items As List(Of item)
    Public Property total As String
    Public Property status As String
    Public customer As customer
    Public payments As List(Of payment)
    Public schedule As schedule
    Public discounts As List(Of discounts)
    Public Property created_at As String
    Public Property display_id As String
    Public Property order_type As String
    Public Property updated_at As String
    Public Property merchant_id As String
    Public Property service_fee As String
    Public Property delivery_fee As String
    Public Property order_timing As String
    Public Property table_number As String
    Public Property sales_channel As String
    Public Property additional_fee As String
    Property estimated_time As String
    Public Property customer_origin As String
    Public Property fiscal_document As String

    Public delivery_address As delivery_address
    Public Property cancellation_reason As String
End Class

Public Class delivery_address
    Public Property street As String
    Public Property number As String
    Public Property complement As String
    Public Property neighborhood As String
    Public Property city As String
    Public Property state As String
    Public Property postal_code As String
End Class

''' <summary>
''' total is the only member the conversion reads. It is summed across all entries into DESCONTO.
''' </summary>
Public Class discounts
    Public Property kind As String
    Public Property category As String
    Public Property total As String
    Public Property total_points As String
    Public Property coupon_id As String
    Public Property coupon_name As String
    Public Property item_id As String
    Public Property item_name As String
End Class

#End Region

End Namespace
