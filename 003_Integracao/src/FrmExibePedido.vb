' Shows the details of one online delivery order so an operator can accept or reject it, returning
' the decision as the form's DialogResult. Before showing the form, the caller fills the public
' fields: at most one platform order object, the stored delivery record XEntrega, the item list
' TMoventra, the customer XCliente and, for the final fallback, NomePlataforma. On Load, the first
' non-Nothing platform object in a fixed order (IFood, Neemo, Wabiz, UberEats, Delivery Much,
' UaiRango, ByFood, AnotaAi) decides where the header, product grid and payment grid take their
' values. If none is set, everything comes from XEntrega. The two buttons can require an operator
' password through FrmSenha and the shared XFrmSenha variable before closing with Cancel or OK.
Imports Integracao.IFoodAPI
Imports Newtonsoft.Json
Imports RestSharp
Imports MySql.Data.MySqlClient

''' <summary>
''' Takes all its input through public fields set by the caller before ShowDialog. Load reads them
''' only once, so any field assigned after the form has loaded is not displayed.
''' </summary>
Public Class FrmExibePedido
    ''' <summary>
    ''' Stored delivery record, created empty by default. Every branch of Load reads RETIRARBALCAO,
    ''' DATAENTREGA and FORMA from it, and most branches also take the address, totals or customer
    ''' name from it.
    ''' </summary>
    Public XEntrega As New Entrega
    ''' <summary>
    ''' Order lines to list in the product grid. It is Nothing by default, and every branch checks
    ''' for Nothing before looping, so a missing list just leaves the grid empty.
    ''' </summary>
    Public TMoventra As List(Of MovEntra)
    ''' <summary>
    ''' Customer record. Every branch of Load copies its FONE into TxFoneEntrega, whatever the
    ''' platform.
    ''' </summary>
    Public XCliente As New Clientes

    ''' <summary>
    ''' IFood order. When it is set, it has top priority in Load and supplies the header, the
    ''' address and the list of payments directly.
    ''' </summary>
    Public Pedido As IFoodAPI.Pedido
    Public PedidoIFoodMerchant As IFoodMerchantAPI.Order

    ''' <summary>
    ''' Platform order objects. Load checks them one after another in the nested Else chain, so if
    ''' more than one is set, only the first in that chain is shown.
    ''' </summary>
    Public pedidoNeemo As NeemoPedido.Pedido
    Public PedidoWabiz As Wabiz.Pedido
    Public PedidoUberEats As UberEats.Order


    Public PedidoDeliveryMuch As DeliveryMuch.Order
    Public PedidoByFood As ByFood.Pedido
    Public PedidoAnotaAi As AnotaAi.Pedido
    Public PedidoUaiRango As UaiRango.Pedido
    Public PedidoRappi As Rappi.Pedido
    ''' <summary>
    ''' Label shown in TxDelivery only when no platform object is set and the fallback branch runs.
    ''' </summary>
    Public NomePlataforma As String

    ''' <summary>
    ''' Closes the form with DialogResult.Cancel. When the password setting is on, it closes only
    ''' after FrmSenha returns a password that passes the check. Otherwise it shows a message and
    ''' the form stays open.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine Then
            ' Clears the shared password variable before opening the dialog, so a password typed
            ' in an earlier dialog cannot pass the check if this one is closed without input.
            XFrmSenha = ""
            Dim xfrm As New FrmSenha
            xfrm.Text = "Senha Operador"
            xfrm.ShowDialog()
            ' FrmSenha is modal, so XFrmSenha holds what was typed by the time this check runs.
            If VerificaSenhaFuncionarioParaCancelarPedidoDeliveryOnLine(XFrmSenha) Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
            End If
        Else
            ' With the password setting off, the operator's click alone closes the dialog.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' Same password flow as Button1, but a successful close returns DialogResult.OK. It calls the
    ''' same verification function, so the same operators can use both buttons.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine Then
            XFrmSenha = ""
            Dim xfrm As New FrmSenha
            xfrm.Text = "Senha Operador"
            xfrm.ShowDialog()
            If VerificaSenhaFuncionarioParaCancelarPedidoDeliveryOnLine(XFrmSenha) Then
                ' Setting DialogResult on a modal form closes it and hands OK back to the caller's
                ' ShowDialog.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
            End If
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both grids from scratch, then fills the header text boxes and grid rows from the
    ''' first platform object that is not Nothing, falling back to XEntrega. All branches follow the
    ''' same steps: header fields, pickup or delivery label, product rows with a divergence check,
    ''' then one or more payment rows.
    ''' </summary>
    Private Sub FrmExibePedido_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Payment grid: two read-only columns, a description and a right-aligned value. Clearing
        ' the columns first keeps designer columns from adding to these.
        DataGridPgto.Columns.Clear()
        DataGridPgto.ColumnCount = 2
        DataGridPgto.Columns(0).Name = "Descrição"
        DataGridPgto.Columns(1).Name = "Valor"
        DataGridPgto.Columns(0).Width = 500
        DataGridPgto.Columns(1).Width = 200
        DataGridPgto.Columns(0).ReadOnly = True
        DataGridPgto.Columns(1).ReadOnly = True
        DataGridPgto.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridPgto.Rows.Clear()


        ' Product grid with 12 columns, of which the first seven are named and sized. Every row
        ' added below passes exactly seven values: code, name, quantity, unit price, line total,
        ' note and divergence message.
        DataGridProd.Columns.Clear()
        DataGridProd.ColumnCount = 12

        DataGridProd.Columns(0).Name = "Codigo"
        DataGridProd.Columns(1).Name = "Descrição"
        DataGridProd.Columns(2).Name = "Qtdade"
        DataGridProd.Columns(3).Name = "Unitario"
        DataGridProd.Columns(4).Name = "Total"
        DataGridProd.Columns(5).Name = "Observação"
        DataGridProd.Columns(6).Name = "Divergencias"

        DataGridProd.Columns(0).Width = 80
        DataGridProd.Columns(1).Width = 170
        DataGridProd.Columns(2).Width = 60
        DataGridProd.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Columns(3).Width = 60
        DataGridProd.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Columns(4).Width = 80
        DataGridProd.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Columns(5).Width = 100
        DataGridProd.Columns(6).Width = 350


        DataGridProd.Columns(0).ReadOnly = True
        DataGridProd.Columns(1).ReadOnly = True
        DataGridProd.Columns(2).ReadOnly = True
        DataGridProd.Columns(3).ReadOnly = True
        DataGridProd.Columns(4).ReadOnly = True
        DataGridProd.Columns(5).ReadOnly = True
        DataGridProd.Columns(6).ReadOnly = True
        DataGridProd.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridProd.Rows.Clear()

        ' Reused for each item to hold the catalog product looked up by code. Its NOME is compared
        ' with the name that came with the order.
        Dim XS As ProdutoTaltatix

        ' IFood branch. Unlike most of the other branches, it reads the customer, the totals and
        ' the address fields straight from the platform order, not from XEntrega.
        If Pedido IsNot Nothing Then
            TxIdEntrega.Text = Pedido.shortReference
            TxNomeCliente.Text = Pedido.customer.name
            ' FormatNumber with 2 gives two decimal places in the current culture, for example
            ' 45.5 shows as 45,50 under a Brazilian locale.
            TxSubTotal.Text = FormatNumber(Pedido.subTotal, 2)
            TxTarifa.Text = FormatNumber(Pedido.deliveryFee, 2)
            TxTotal.Text = FormatNumber(Pedido.totalPrice, 2)
            ' The IFood header always shows a zero discount. A digit count of -1 tells
            ' FormatNumber to use the locale's default number of decimal places.
            TxDesconto.Text = FormatNumber(0, -1)
            TxDelivery.Text = "IFood"
            ' The platform's phone string goes into TxMascaraEntrega, while TxFoneEntrega always
            ' gets the customer record's FONE.
            TxMascaraEntrega.Text = Pedido.customer.phone
            TxFoneEntrega.Text = Me.XCliente.FONE
            TxEnderecoEntrega.Text = Pedido.deliveryAddress.streetName & " - " & Pedido.deliveryAddress.streetNumber & "  -  " & Pedido.deliveryAddress.complement
            TxBairro.Text = Pedido.deliveryAddress.neighborhood
            TxCidade.Text = Pedido.deliveryAddress.city & " - " & Pedido.deliveryAddress.state
            TxObs.Text = Pedido.obsClient
            ' RETIRARBALCAO equal to "S" marks a counter pickup. Any other value, including empty,
            ' is treated as a delivery, and DATAENTREGA is appended in its default string form.
            If XEntrega.RETIRARBALCAO = "S" Then
                TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
            Else
                TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
            End If
            ''total de itens
            If Me.TMoventra IsNot Nothing Then
                ' One grid row per order line. The line total is worked out here as QUANT * VALOR,
                ' for example 3 × 12.50 = 37.50, and is not read from the platform.
                For Each Item In Me.TMoventra
                    XS = New ProdutoTaltatix
                    ' Looks the product up by its code, using a fixed set of arguments. This
                    ' branch differs from the others only by passing the form's name as the fifth
                    ' argument.
                    XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "FRMEXIBEPEDIDO", Nothing, False, False)
                    ' The divergence column is filled when the code is 0 or when the order's
                    ' product name differs from the catalog name, ignoring case. VB's Or evaluates
                    ' both sides, so XS.NOME is read even when the code is 0. An empty string
                    ' means the line matches the catalog.
                    DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                           FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                     IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                Next
            End If

            ' The first two characters of XEntrega.FORMA are the payment-type code, so "05..."
            ' selects case "05". The cases in this branch assign nothing, and the payment grid is
            ' filled from Pedido.payments instead.
            Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
            Select Case Forma
                Case "01"
                    'DIN
                Case "02"
                    'CHQ
                Case "03"
                    'TKT
                Case "04"
                    'VLE
                Case "05"
                    'CAR
            End Select
            ' Adds one row for each IFood payment, with its name and value run through Module1's
            ' conversions. A payment list that is Nothing or empty leaves the payment grid with no
            ' rows.
            If Not Pedido.payments Is Nothing Then
                If Pedido.payments.Count > 0 Then
                    For Each item In Pedido.payments
                        DataGridPgto.Rows.Add(
                             Module1.mCstr(item.name),
                             FormatNumber(Module1.mCdec(item.value), 2))
                    Next
                End If
            End If
        Else
            ' Neemo branch. The code, address and customer note come from the Neemo order, while
            ' the customer name, discount, subtotal, fee and total come from XEntrega.
            If pedidoNeemo IsNot Nothing Then
                TxIdEntrega.Text = pedidoNeemo.code
                TxDesconto.Text = FormatNumber(XEntrega.DESCONTO, 2)
                TxDelivery.Text = "Neemo"
                TxNomeCliente.Text = XEntrega.NOMCLIENTE
                TxSubTotal.Text = FormatNumber(XEntrega.SUBTOTAL, 2)
                TxTarifa.Text = FormatNumber(XEntrega.TARIFA, 2)
                TxTotal.Text = FormatNumber(XEntrega.TOTAL, 2)
                TxFoneEntrega.Text = Me.XCliente.FONE
                TxEnderecoEntrega.Text = pedidoNeemo.Order.street & " - " & pedidoNeemo.Order.number & "  -  " & pedidoNeemo.Order.complement
                TxBairro.Text = pedidoNeemo.Order.neighborhood
                TxCidade.Text = pedidoNeemo.Order.city
                TxObs.Text = pedidoNeemo.Order.client_observacao
                If XEntrega.RETIRARBALCAO = "S" Then
                    TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                Else
                    TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                End If
                ''total de itens
                If Me.TMoventra IsNot Nothing Then
                    For Each Item In Me.TMoventra
                        XS = New ProdutoTaltatix
                        XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                        DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                               FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                         IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                    Next
                End If

                Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                Select Case Forma
                    Case "01"
                        'DIN
                    Case "02"
                        'CHQ
                    Case "03"
                        'TKT
                    Case "04"
                        'VLE
                    Case "05"
                        'CAR
                End Select
                ' Adds a single payment row: the Neemo payment method, with "-Pago OnLine"
                ' appended when payment_online is true, and the order total as unformatted text.
                DataGridPgto.Rows.Add(
                    Module1.mCstr(pedidoNeemo.Order.payment_method) + IIf(pedidoNeemo.Order.payment_online, "-Pago OnLine", ""), pedidoNeemo.Order.total.ToString
                    )
            Else
                ' Wabiz branch. The order number and customer note come from the Wabiz object, and
                ' the rest of the header comes from XEntrega. TxMascaraEntrega is cleared, so no
                ' platform phone is shown.
                If PedidoWabiz IsNot Nothing Then
                    TxIdEntrega.Text = PedidoWabiz.orderNumber
                    TxDesconto.Text = FormatNumber(XEntrega.DESCONTO, 2)
                    TxDelivery.Text = "Wabiz"
                    TxNomeCliente.Text = XEntrega.NOMCLIENTE
                    TxSubTotal.Text = FormatNumber(XEntrega.SUBTOTAL, 2)
                    TxTarifa.Text = FormatNumber(XEntrega.TARIFA, 2)
                    TxTotal.Text = FormatNumber(XEntrega.TOTAL, 2)
                    TxMascaraEntrega.Text = ""
                    TxFoneEntrega.Text = Me.XCliente.FONE
                    TxEnderecoEntrega.Text = XEntrega.Endereco
                    ' The neighbourhood box also carries the complement and reference, joined with
                    ' " - ". For example BAIRRO "Centro", complement "Ap 2" and reference "Praça"
                    ' show as "Centro - Ap 2 - Praça".
                    TxBairro.Text = XEntrega.BAIRRO & " - " & XEntrega.Complement & " - " & XEntrega.Reference
                    TxCidade.Text = XEntrega.Cidade
                    TxObs.Text = PedidoWabiz.obsClient
                    If XEntrega.RETIRARBALCAO = "S" Then
                        TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                    Else
                        TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                    End If
                    ''total de itens
                    If Me.TMoventra IsNot Nothing Then
                        For Each Item In Me.TMoventra
                            XS = New ProdutoTaltatix
                            XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                            DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                   FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                             IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                        Next
                    End If
                    Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                    Select Case Forma
                        Case "01"
                            'DIN
                        Case "02"
                            'CHQ
                        Case "03"
                            'TKT
                        Case "04"
                            'VLE
                        Case "05"
                            'CAR
                    End Select
                    ' A single payment row: the payment's externalCode, marked "-Pago OnLine" only
                    ' when the payment type is the string "4", and the Wabiz total as unformatted
                    ' text.
                    DataGridPgto.Rows.Add(
                        Module1.mCstr(PedidoWabiz.service.delivery.payment.externalCode) + IIf(PedidoWabiz.service.delivery.payment.type = "4", "-Pago OnLine", ""), PedidoWabiz.total.ToString
                        )
                Else
                    ' UberEats branch. The name is built from the eater's first and last name, the
                    ' discount is fixed at zero, and the amounts come from payment.charges.
                    If PedidoUberEats IsNot Nothing Then
                        TxIdEntrega.Text = PedidoUberEats.id
                        TxDesconto.Text = FormatNumber(0, 2)
                        TxDelivery.Text = "UberEats"
                        TxNomeCliente.Text = PedidoUberEats.eater.first_name & " " & PedidoUberEats.eater.last_name
                        ' The subtotal and total amounts are assigned as they arrive, without
                        ' FormatNumber, so their look depends on the platform string. Only the fee
                        ' goes through mCdec and a Double conversion.
                        TxSubTotal.Text = PedidoUberEats.payment.charges.sub_total.amount
                        TxTarifa.Text = Convert.ToDouble(Module1.mCdec(PedidoUberEats.payment.charges.total_fee.amount))
                        TxTotal.Text = PedidoUberEats.payment.charges.total.amount
                        TxMascaraEntrega.Text = ""
                        TxFoneEntrega.Text = Me.XCliente.FONE
                        TxEnderecoEntrega.Text = XEntrega.Endereco
                        TxBairro.Text = XEntrega.BAIRRO
                        TxCidade.Text = XEntrega.Cidade
                        TxObs.Text = PedidoUberEats.obsClient
                        If XEntrega.RETIRARBALCAO = "S" Then
                            TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                        Else
                            TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                        End If
                        ''total de itens
                        If Me.TMoventra IsNot Nothing Then
                            For Each Item In Me.TMoventra
                                XS = New ProdutoTaltatix
                                XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                       FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                 IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                            Next
                        End If
                        ' Turns the two-character FORMA code into a label. A code outside "01" to
                        ' "05" leaves xPgto empty, so the row shows only the suffix or a blank
                        ' description.
                        Dim xPgto As String = ""
                        Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                        Select Case Forma
                            Case "01"
                                xPgto = "Dinheiro"
                            Case "02"
                                xPgto = "Cheque"
                            Case "03"
                                xPgto = "Ticket"
                            Case "04"
                                xPgto = "Vale"
                            Case "05"
                                xPgto = "Cartao"
                        End Select
                        ' UberEats orders are always labelled paid online. FORMA "05" with TOTAL
                        ' 80 gives the row "Cartao-Pago OnLine", 80.
                        DataGridPgto.Rows.Add(
                          xPgto + "-Pago OnLine", XEntrega.TOTAL
                            )
                    Else
                        ' Delivery Much branch. Each nested object is checked for Nothing before
                        ' use. When a part is missing, the text boxes it would fill keep whatever
                        ' text they already held.
                        If PedidoDeliveryMuch IsNot Nothing Then
                            TxIdEntrega.Text = PedidoDeliveryMuch.id
                            If PedidoDeliveryMuch.payment IsNot Nothing Then
                                ' The discount is shown only when a coupon exists. Without one,
                                ' TxDesconto is not written in this branch.
                                If PedidoDeliveryMuch.payment.coupon IsNot Nothing Then
                                    TxDesconto.Text = FormatNumber(Module1.mCdec(PedidoDeliveryMuch.payment.coupon.discount), 2)
                                End If
                                TxSubTotal.Text = FormatNumber(Module1.mCdec(PedidoDeliveryMuch.payment.subtotal), 2)
                                TxTarifa.Text = FormatNumber(Module1.mCdec(PedidoDeliveryMuch.payment.delivery), 2)
                                TxTotal.Text = FormatNumber(Module1.mCdec(PedidoDeliveryMuch.payment.total), 2)
                            End If

                            TxDelivery.Text = "Delivery Much"
                            If PedidoDeliveryMuch.consumer IsNot Nothing Then
                                TxNomeCliente.Text = Module1.mCstr(PedidoDeliveryMuch.consumer.name)
                            End If
                            TxMascaraEntrega.Text = ""
                            TxFoneEntrega.Text = Me.XCliente.FONE
                            TxEnderecoEntrega.Text = XEntrega.Endereco
                            TxBairro.Text = XEntrega.BAIRRO
                            TxCidade.Text = XEntrega.Cidade
                            TxObs.Text = ""
                            If XEntrega.RETIRARBALCAO = "S" Then
                                TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                            Else
                                TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                            End If
                            ''total de itens
                            If Me.TMoventra IsNot Nothing Then
                                For Each Item In Me.TMoventra
                                    XS = New ProdutoTaltatix
                                    XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                    DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                           FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                     IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                                Next
                            End If
                            Dim xPgto As String = ""
                            Dim Forma = Mid(XEntrega.FORMA, 1, 2)
                            Select Case Forma
                                Case "01"
                                    xPgto = "Dinheiro"
                                Case "02"
                                    xPgto = "Cheque"
                                Case "03"
                                    xPgto = "Ticket"
                                Case "04"
                                    xPgto = "Vale"
                                Case "05"
                                    xPgto = "Cartao"
                            End Select
                            ' Like UberEats, this always appends "-Pago OnLine" to the mapped
                            ' label and shows XEntrega.TOTAL as the value.
                            DataGridPgto.Rows.Add(
                                xPgto & "-Pago OnLine", XEntrega.TOTAL
                                )
                        Else
                            ' UaiRango branch. The order code, the discount, the fee and the total
                            ' come from the UaiRango object. The subtotal is derived from them
                            ' because the object has no subtotal field of its own.
                            If PedidoUaiRango IsNot Nothing Then
                                TxIdEntrega.Text = PedidoUaiRango.cod_pedido
                                TxDesconto.Text = FormatNumber(Module1.mCdec(PedidoUaiRango.desconto), 2)
                                ' Subtotal = valor_total + desconto − taxa_entrega. For example, a
                                ' total of 50, a discount of 5 and a fee of 8 give 47,00.
                                TxSubTotal.Text = FormatNumber(Module1.mCdec(PedidoUaiRango.valor_total) + Module1.mCdec(PedidoUaiRango.desconto) - Module1.mCdec(PedidoUaiRango.taxa_entrega), 2)
                                TxTarifa.Text = FormatNumber(Module1.mCdec(PedidoUaiRango.taxa_entrega), 2)
                                TxTotal.Text = FormatNumber(Module1.mCdec(PedidoUaiRango.valor_total), 2)
                                TxDelivery.Text = "UaiRango"
                                ' cliente is converted as a whole with mCstr. If it is Nothing,
                                ' the name box keeps its current text.
                                If PedidoUaiRango.cliente IsNot Nothing Then
                                    TxNomeCliente.Text = Module1.mCstr(PedidoUaiRango.cliente)
                                End If
                                TxMascaraEntrega.Text = ""
                                TxFoneEntrega.Text = Me.XCliente.FONE
                                TxEnderecoEntrega.Text = XEntrega.Endereco
                                TxBairro.Text = XEntrega.BAIRRO
                                TxCidade.Text = XEntrega.Cidade
                                TxObs.Text = ""
                                If XEntrega.RETIRARBALCAO = "S" Then
                                    TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                                Else
                                    TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                                End If
                                ''total de itens
                                If Me.TMoventra IsNot Nothing Then
                                    For Each Item In Me.TMoventra
                                        XS = New ProdutoTaltatix
                                        XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                        DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                               FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                         IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                                    Next
                                End If
                                Dim xPgto As String = ""
                                Dim Forma = Mid(XEntrega.FORMA, 1, 2)
                                Select Case Forma
                                    Case "01"
                                        xPgto = "Dinheiro"
                                    Case "02"
                                        xPgto = "Cheque"
                                    Case "03"
                                        xPgto = "Ticket"
                                    Case "04"
                                        xPgto = "Vale"
                                    Case "05"
                                        xPgto = "Cartao"
                                End Select
                                ' When change (TROCO) is recorded, the payment row shows that
                                ' amount instead of the order total. For example, TROCO 100 on a
                                ' 47 order shows 100, while TROCO 0 shows 47.
                                If XEntrega.TROCO > 0.0 Then
                                    DataGridPgto.Rows.Add(
                                    xPgto, XEntrega.TROCO)
                                Else
                                    DataGridPgto.Rows.Add(
                                    xPgto, XEntrega.TOTAL)
                                End If
                            Else
                                ' ByFood branch. The totals come from the ByFood object after
                                ' mCdec, and the customer name is read only if customer is
                                ' present.
                                If PedidoByFood IsNot Nothing Then
                                    TxIdEntrega.Text = PedidoByFood.id
                                    ' The discount is a fixed literal written in comma-decimal
                                    ' form, not produced by FormatNumber.
                                    TxDesconto.Text = "0,00"
                                    TxSubTotal.Text = FormatNumber(Module1.mCdec(PedidoByFood.subTotal), 2)
                                    TxTarifa.Text = FormatNumber(Module1.mCdec(PedidoByFood.deliveryFee), 2)
                                    TxTotal.Text = FormatNumber(Module1.mCdec(PedidoByFood.totalPrice), 2)
                                    TxDelivery.Text = "ByFood"
                                    If PedidoByFood.customer IsNot Nothing Then
                                        TxNomeCliente.Text = Module1.mCstr(PedidoByFood.customer.name)
                                    End If
                                    TxMascaraEntrega.Text = ""
                                    TxFoneEntrega.Text = Me.XCliente.FONE
                                    TxEnderecoEntrega.Text = XEntrega.Endereco
                                    TxBairro.Text = XEntrega.BAIRRO
                                    TxCidade.Text = XEntrega.Cidade
                                    TxObs.Text = ""
                                    If XEntrega.RETIRARBALCAO = "S" Then
                                        TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                                    Else
                                        TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                                    End If
                                    ''total de itens
                                    If Me.TMoventra IsNot Nothing Then
                                        For Each Item In Me.TMoventra
                                            XS = New ProdutoTaltatix
                                            XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                            DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                                   FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                             IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                                        Next
                                    End If
                                    Dim xPgto As String = ""
                                    Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                                    Select Case Forma
                                        Case "01"
                                            xPgto = "Dinheiro"
                                        Case "02"
                                            xPgto = "Cheque"
                                        Case "03"
                                            xPgto = "Ticket"
                                        Case "04"
                                            xPgto = "Vale"
                                        Case "05"
                                            xPgto = "Cartao"
                                    End Select
                                    ' One payment row with the mapped label and XEntrega.TOTAL,
                                    ' without an online suffix.
                                    DataGridPgto.Rows.Add(
                                        xPgto, XEntrega.TOTAL
                                        )
                                Else
                                    ' AnotaAi branch. Everything is read from info: the discount,
                                    ' the total, the delivery fee and the customer. The subtotal
                                    ' is worked back from the total.
                                    If PedidoAnotaAi IsNot Nothing Then
                                        TxIdEntrega.Text = PedidoAnotaAi.info.id
                                        If PedidoAnotaAi.info.discounts IsNot Nothing Then
                                            ' The discount is the sum of every discount amount
                                            ' after mCdec, written without formatting. The
                                            ' subtotal lines below read it back from this text
                                            ' box, so this assignment has to come first.
                                            TxDesconto.Text = PedidoAnotaAi.info.discounts.Sum(Function(d) (Module1.mCdec(d.amount)))
                                        Else
                                            TxDesconto.Text = "0"
                                        End If
                                        If PedidoAnotaAi.info.deliveryFee IsNot Nothing Then
                                            ' Subtotal = total − delivery fee + discount. The
                                            ' discount text is converted implicitly when it is
                                            ' added. For example, a total of 60, a fee of 7 and
                                            ' discounts of 3 give 56,00.
                                            TxSubTotal.Text = FormatNumber(Convert.ToDouble(Decimal.Subtract(Module1.mCdec(PedidoAnotaAi.info.total), Module1.mCdec(PedidoAnotaAi.info.deliveryFee))) + TxDesconto.Text, 2)
                                            TxTarifa.Text = FormatNumber(Module1.mCdec(PedidoAnotaAi.info.deliveryFee), 2)
                                        Else
                                            ' With no delivery fee, subtotal = total + discount,
                                            ' and the fee box is set to "0".
                                            TxSubTotal.Text = FormatNumber(Convert.ToDouble(Module1.mCdec(PedidoAnotaAi.info.total)) + TxDesconto.Text, 2)
                                            TxTarifa.Text = "0"
                                        End If
                                        TxTotal.Text = FormatNumber(Module1.mCdec(PedidoAnotaAi.info.total), 2)
                                        TxDelivery.Text = "AnotaAi"
                                        If PedidoAnotaAi.info.customer IsNot Nothing Then
                                            TxNomeCliente.Text = Module1.mCstr(PedidoAnotaAi.info.customer.name)
                                        End If
                                        TxMascaraEntrega.Text = ""
                                        TxFoneEntrega.Text = Me.XCliente.FONE
                                        TxEnderecoEntrega.Text = XEntrega.Endereco
                                        TxBairro.Text = XEntrega.BAIRRO
                                        TxCidade.Text = XEntrega.Cidade
                                        TxObs.Text = ""
                                        If XEntrega.RETIRARBALCAO = "S" Then
                                            TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                                        Else
                                            TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                                        End If
                                        ''total de itens
                                        If Me.TMoventra IsNot Nothing Then
                                            For Each Item In Me.TMoventra
                                                XS = New ProdutoTaltatix
                                                XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                                DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                                       FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                                 IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                                            Next
                                        End If
                                        Dim xPgto As String = ""
                                        Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                                        Select Case Forma
                                            Case "01"
                                                xPgto = "Dinheiro"
                                            Case "02"
                                                xPgto = "Cheque"
                                            Case "03"
                                                xPgto = "Ticket"
                                            Case "04"
                                                xPgto = "Vale"
                                            Case "05"
                                                xPgto = "Cartao"
                                        End Select
                                        DataGridPgto.Rows.Add(
                                            xPgto, XEntrega.TOTAL
                                           )
                                    Else
                                        ' Fallback when no platform object is set. Everything
                                        ' comes from XEntrega, and TxDelivery shows
                                        ' NomePlataforma.
                                        TxIdEntrega.Text = XEntrega.NumeroPedidoDelivery
                                        ' The discount is copied without FormatNumber, so it
                                        ' appears in the default string form of XEntrega.DESCONTO.
                                        TxDesconto.Text = XEntrega.DESCONTO
                                        TxSubTotal.Text = FormatNumber(XEntrega.SUBTOTAL, 2)
                                        TxTarifa.Text = FormatNumber(XEntrega.TARIFA, 2)
                                        TxTotal.Text = FormatNumber(XEntrega.TOTAL, 2)

                                        TxDelivery.Text = NomePlataforma
                                        TxNomeCliente.Text = XEntrega.NOMCLIENTE
                                        TxMascaraEntrega.Text = ""
                                        TxFoneEntrega.Text = Me.XCliente.FONE
                                        ' This overwrites the empty string set two lines above, so
                                        ' TxMascaraEntrega ends up holding XEntrega.FoneIFood.
                                        TxMascaraEntrega.Text = XEntrega.FoneIFood
                                        TxEnderecoEntrega.Text = XEntrega.Endereco
                                        TxBairro.Text = XEntrega.BAIRRO
                                        TxCidade.Text = XEntrega.Cidade
                                        TxObs.Text = ""
                                        If XEntrega.RETIRARBALCAO = "S" Then
                                            TxTipo.Text = "A Retirar No Balcao - Data/Hora Retirada: " & XEntrega.DATAENTREGA
                                        Else
                                            TxTipo.Text = "A Entregar - Data/Hora a Entregar: " & XEntrega.DATAENTREGA
                                        End If
                                        ''total de itens
                                        If Me.TMoventra IsNot Nothing Then
                                            For Each Item In Me.TMoventra
                                                XS = New ProdutoTaltatix
                                                XS = XS.RetornaProduto(Item.PRODUTO, 1, "", 0, "", Nothing, False, False)
                                                DataGridProd.Rows.Add(Item.PRODUTO, Item.NOMEPROD,
                                                       FormatNumber(Item.QUANT, 2), FormatNumber(Item.VALOR, 2), FormatNumber(Item.QUANT * Item.VALOR, 2), Item.OBS,
                                                 IIf(Item.PRODUTO = 0 Or Not Item.NOMEPROD.ToUpper = XS.NOME.ToUpper, "Codigo/Nome de Produto Incorreto", ""))
                                            Next
                                        End If
                                        Dim xPgto As String = ""
                                        Dim Forma As String = Mid(XEntrega.FORMA, 1, 2)
                                        Select Case Forma
                                            Case "01"
                                                xPgto = "Dinheiro"
                                            Case "02"
                                                xPgto = "Cheque"
                                            Case "03"
                                                xPgto = "Ticket"
                                            Case "04"
                                                xPgto = "Vale"
                                            Case "05"
                                                xPgto = "Cartao"
                                        End Select
                                        ' As in the ByFood and AnotaAi branches, the row pairs the
                                        ' mapped label with XEntrega.TOTAL and adds no online
                                        ' suffix.
                                        DataGridPgto.Rows.Add(
                                            xPgto, XEntrega.TOTAL
                                            )
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The handler has no body, so clicking a product cell does nothing beyond the grid's default
    ''' behaviour, and the read-only columns block editing.
    ''' </summary>
    Private Sub DataGridProd_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridProd.CellContentClick

    End Sub

    ''' <summary>
    ''' Also has no body: clicking a payment cell triggers no extra action.
    ''' </summary>
    Private Sub DataGridPgto_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridPgto.CellContentClick

    End Sub

    ''' <summary>
    ''' The handler is empty, so the panel paints only with its default drawing.
    ''' </summary>
    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
