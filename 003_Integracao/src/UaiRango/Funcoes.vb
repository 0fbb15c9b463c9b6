' Turns one UaiRango order (Pedido) into the point-of-sale records: the delivery header XEntrega,
' the client XCliente, and item lines appended to TMoventra. Results go out only through these
' three arguments. The method fills the header first and then finds or inserts the client. A first
' pass over the products folds each add-on's price into its product and zeroes the add-on. Totals
' and the payment form are computed from those folded values, so that pass must run first. A
' second pass builds the lines on one of three paths: a catalogued product without whole pizza
' flavours, a product with pizza-flavour add-ons, or an uncatalogued product whose add-ons become
' the lines. The grouping letter Vind and its counter vContador carry over from one product to the
' next.
Imports Newtonsoft.Json

Namespace UaiRango
Public Class Funcoes

    ''' <summary>
    ''' XEntrega and TMoventra are filled in place. XCliente is passed ByRef because it is replaced
    ''' by the record that the lookup returns, so the caller sees the found or newly built client.
    ''' </summary>
    Public Function RetornaEntregaUaiRango(XPedido As Pedido, XEntrega As Entrega, TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
        Try


            Dim vForma As String = ""
            Dim vNomeFinaliza As String = ""
            Dim VAchouTroco As Boolean = False
            ' vItem numbers the lines of a single product. It is reset for each product, so NUMERO
            ' starts again at 1, and the 1/3 rounding below depends on that.
            Dim Vind, k, vItem As Integer
            Dim vContador As Double
            Dim VquantInd As Double
            Dim vLista As New List(Of String)
            Dim vMonta As String
            Dim vPizzas As Double

            XEntrega.Aplicacao = "I"

            XEntrega.Plataforma = "UaiRango"
            XEntrega.TipoDelivery = ""
            ' The platform's order code is kept on the header so the delivery can be matched back
            ' to the UaiRango order.
            XEntrega.NumeroPedidoDelivery = XPedido.cod_pedido

            ' When the order has no address, the address fields keep whatever values XEntrega
            ' already had.
            If XPedido.endereco IsNot Nothing Then
                XEntrega.BAIRRO = mCstr(XPedido.endereco.bairro)
                XEntrega.Cidade = mCstr(XPedido.endereco.cidade)
                ' Street and number are joined with a comma, so rua "Rua A" and num "10" give "Rua
                ' A, 10".
                XEntrega.Endereco = mCstr(XPedido.endereco.rua) + ", " + mCstr(XPedido.endereco.num)
                XEntrega.Complement = mCstr(XPedido.endereco.complemento)
                XEntrega.Reference = mCstr(XPedido.endereco.ponto_referencia)
                XEntrega.UF = mCstr(XPedido.endereco.uf)
            End If

            XEntrega.BAIXA = "N"
            ' Only a tipo_entrega equal to DELIVERY, in any letter case, gives "N". Any other
            ' value, including an empty one, marks the order as counter pickup ("S"). The "Vem
            ' Buscar" note on item lines depends on this flag.
            XEntrega.RETIRARBALCAO = IIf(mCstr(XPedido.tipo_entrega).ToUpper = "DELIVERY", "N", "S")
            XEntrega.cpf = ""
            ' Takes characters 9–10 as the day, 6–7 as the month and 1–4 as the year. Text from
            ' mCdate in year-month-day order such as "YYYY-MM-DD..." therefore becomes
            ' "DD/MM/YYYY".
            XEntrega.DATAC = Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 9, 2) & "/" & Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 6, 2) & "/" & Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 1, 4)
            ' The delivery date is the same reordered order date as DATAC.
            XEntrega.DATAENTREGA = Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 9, 2) & "/" & Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 6, 2) & "/" & Microsoft.VisualBasic.Mid(mCdate(XPedido.data), 1, 4)
            XEntrega.EMPRESA = "W"
            XEntrega.Latitude = ""
            XEntrega.Longitude = ""
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            ' Without a usuario, the phone, name and IdClienteIntegracao keep their prior values.
            ' The client lookup below then runs with that id.
            If XPedido.usuario IsNot Nothing Then
                XEntrega.FONE = mCstr(XPedido.usuario.tel1)
                XEntrega.NOMCLIENTE = mCstr(XPedido.usuario.nome)
                XEntrega.CELULAR = mCstr(XPedido.usuario.tel1)

                XEntrega.IdClienteIntegracao = mCstr(XPedido.usuario.id)
                XEntrega.Nome = mCstr(XPedido.usuario.nome)
            End If
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            ' The first five characters of the time of day give "HH:MM". The same expression
            ' stamps every item line.
            XEntrega.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            vForma = ""
            vNomeFinaliza = ""
            VAchouTroco = False
            XEntrega.OBS = mCstr(XPedido.observacao)
            XEntrega.PorcentTaxa = 0
            XEntrega.SitCancela = ""


            ' Looks the client up by the UaiRango user id and replaces XCliente with the result.
            ' The other arguments are passed empty or zero, so the lookup is driven by that id.
            XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
            ' A CODIGO of zero means no client was found. A new client is then built from the
            ' delivery's address and contact data and inserted.
            If mCint(XCliente.CODIGO, 0) = 0 Then
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                XCliente.CEP = ""
                XCliente.CIDADE = XEntrega.Cidade
                XCliente.CPF = XEntrega.cpf
                XCliente.EMAIL = ""
                XCliente.ENDER = XEntrega.Endereco
                ' The delivery address adds the complement after " - ". For example, "Rua A, 10"
                ' and complement "ap 2" give "Rua A, 10 - ap 2".
                XCliente.ENDERENT = XEntrega.Endereco + " - " + XEntrega.Complement
                XCliente.NUMERO = ""
                XCliente.ESTADO = XEntrega.UF
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"

                XCliente.IdClienteUaiRango = XEntrega.IdClienteIntegracao

                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = ""
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                ' InsereCliente returns the new code. When it returns zero or less,
                ' XEntrega.CLIENTE is not set here.
                Dim xCod As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                If xCod > 0 Then
                    XEntrega.CLIENTE = xCod
                End If
            Else
                ' An existing client also supplies the CPF, which is otherwise left empty for
                ' platform orders.
                XEntrega.CLIENTE = XCliente.CODIGO
                XEntrega.cpf = XCliente.CPF
            End If

            ' The grouping index starts at Chr(65), "A". It moves to the next letter each time the
            ' quantities added under one letter reach 0.96. That lets three thirds (0.334 + 0.333
            ' + 0.333) or two halves close a group. The pizza-flavour path closes its group once
            ' per product.
            Vind = 65
            k = 0
            VquantInd = 0
            vLista = New List(Of String)
            vMonta = ""

            ' First pass: normalizes each product's quantity and price text. It then adds every
            ' add-on price to the product price. For example, a product at 30.00 with add-ons at
            ' 5.00 and 2.00 ends with valor 37 and both add-ons at "0". Later code that reads
            ' adic.valor therefore sees 0 for any add-on that had a price.
            Dim vValor As Double = 0
            For Each vPro In XPedido.produtos
                vPro.quantidade = RetornaValorFormatado(vPro.quantidade, False)
                vPro.valor = RetornaValorFormatado(vPro.valor, False)
                vValor = mCdec(RetornaValorFormatado(vPro.valor, False))
                If vPro.adicionais IsNot Nothing Then
                    For Each kk In vPro.adicionais
                        If kk.valor IsNot Nothing Then
                            vValor = vValor + mCdec(RetornaValorFormatado(kk.valor, False))
                            ' Zeroing the add-on keeps its price from being counted again in
                            ' SUBTOTAL, which also sums add-on values.
                            kk.valor = "0"
                        End If
                    Next
                End If
                ' The folded price replaces the product's own price. Every line built from
                ' vPro.valor below carries the product plus its add-ons.
                vPro.valor = vValor
            Next
            ' SUBTOTAL is the sum over products of quantity × folded price, plus the add-on values
            ' (now zeroed). For example, quantity 2 at folded 37 adds 74.
            XEntrega.SUBTOTAL = XPedido.produtos.Sum(Function(f) If(f.adicionais Is Nothing, 0, f.adicionais.Sum(Function(a) CInt(a.valor))) + mCdec(RetornaValorFormatado(f.quantidade, False)) * mCdec(RetornaValorFormatado(f.valor, False)))
            XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.taxa_entrega, False))
            XEntrega.TIPO = "0"
            ' The order-level discount and any coupon value are added together into DESCONTO.
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(XPedido.desconto, False))
            If XPedido.cupom IsNot Nothing Then
                XEntrega.DESCONTO += mCdec(RetornaValorFormatado(XPedido.cupom.desconto_valor, False))
            End If
            ' DescontoDadoPelaPlataforma is not set in this method, so whatever value XEntrega
            ' carries in is subtracted. For example, subtotal 74 + fee 5 − discount 10 − 0 gives
            ' 69.
            XEntrega.TOTAL = XEntrega.SUBTOTAL + XEntrega.TARIFA - XEntrega.DESCONTO - XEntrega.DescontoDadoPelaPlataforma
            XEntrega.TROCO = mCdec(RetornaValorFormatado(XPedido.troco, False))
            ' Maps the platform's payment name to a local payment code. vNomeFinaliza and
            ' VAchouTroco are filled by reference. The order total has its commas removed and its
            ' dots turned into commas, so "1,234.50" is passed as "1234,50".
            vForma = PegaCodigoFinalizadora(mCstr(XPedido.forma_pagamento), vNomeFinaliza, "UaiRango", XPedido.valor_total.Replace(",", "").Replace(".", ","), 0, VAchouTroco, "", "", "", False)
            ' The payment counts as settled when the payment lookup set VAchouTroco. The category
            ' "PAGAMENTO ONLINE" forces it to settled whatever the lookup returned.
            XEntrega.SITUACAOPGTO = IIf(VAchouTroco = True, "S", "N")
            If mCstr(XPedido.categoria_pagamento).Trim.ToUpper = "PAGAMENTO ONLINE" Then
                XEntrega.SITUACAOPGTO = "S"
            End If
            ' FORMA is the payment code followed by an amount right-aligned in 8 characters. The
            ' change amount is used when change was requested, otherwise the total. When both are
            ' zero, FORMA and FORMACARTAO are left untouched.
            If XEntrega.TROCO > 0 Then
                ' Space(6) pads before Right keeps the last 8 characters. For example, change of
                ' 100 formats to "100,00" (separator per culture) and ends as "  100,00".
                XEntrega.FORMA = vForma + Right(Space(6) + FormatNumber(XEntrega.TROCO, 2), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + vNomeFinaliza
            ElseIf XEntrega.TOTAL > 0 Then
                ' Here digit grouping is turned off and the text trimmed. A total of 1234.5
                ' becomes "1234,50" and is padded to " 1234,50".
                XEntrega.FORMA = vForma + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO + vNomeFinaliza
            End If

            ' Second pass: builds the item lines. The per-product counters reset here, while Vind
            ' and vContador keep running across products.
            For Each vPro In XPedido.produtos
                vContador = 0
                k = 0
                vItem = 0
                Dim vQuantPizza As Double = 0
                Dim contaPizzas As Integer = 0


                Dim xProd As New ProdutoTaltatix

                ' The catalogue lookup uses only the digits of the platform code. When the code
                ' has no digits the lookup is skipped and the freshly created product object is
                ' kept.
                If RetornaSomenteNumero(mCstr(vPro.codigo)).Length > 0 Then
                    xProd = xProd.RetornaProduto(RetornaSomenteNumero(vPro.codigo), 1, "", 0, "", Nothing, False, False)
                End If

                ' If both the main code and codigo_2 are pizzas in the catalogue, the order is
                ' treated as half-and-half. The quantity is halved, and each half gets its own
                ' line further down.
                If xProd.CODIGO > 0 AndAlso xProd.Vinculo.ToUpper = "PIZZAS" Then

                    Dim ProdMeioMeio2 As New ProdutoTaltatix
                    If RetornaSomenteNumero(mCstr(vPro.codigo_2)).Length > 0 Then
                        ProdMeioMeio2 = ProdMeioMeio2.RetornaProduto(RetornaSomenteNumero(vPro.codigo_2), 1, "", 0, "", Nothing, False, False)
                    End If
                    If ProdMeioMeio2.CODIGO > 0 AndAlso ProdMeioMeio2.Vinculo.ToUpper = "PIZZAS" Then
                        ' For example, quantidade "1" becomes 0.5. Both half lines built later
                        ' read this same halved quantity.
                        vPro.quantidade = mCdec(RetornaValorFormatado(vPro.quantidade, False)) / 2
                    End If
                End If

                ' The product note comes first and the order note is appended after a backslash.
                ' For example, "sem cebola" and order note "portão azul" give "sem cebola\portão
                ' azul". With no product note, only the order note is used.
                If mCstr(vPro.observacao).Trim.Length > 0 Then
                    vPro.observacao = mCstr(vPro.observacao) + "\" + XEntrega.OBS
                Else
                    vPro.observacao = XEntrega.OBS
                End If

                ' The second note field obs is appended after the others, with the same backslash
                ' separator.
                If mCstr(vPro.obs).Trim.Length > 0 Then
                    If vPro.observacao.Trim.Length > 0 Then
                        vPro.observacao = vPro.observacao + "\" + mCstr(vPro.obs)
                    Else
                        vPro.observacao = mCstr(vPro.obs)
                    End If
                End If
                ' Counts the add-ons that are catalogued pizzas and whose names do not start with
                ' a fraction such as "1/2" or "3/4". Each one is marked vinculo "PIZZAS", which
                ' the pizza path checks later. Fraction-named flavours are not counted here.
                If vPro.adicionais IsNot Nothing Then
                    For Each adic In vPro.adicionais
                        Dim ProdAdic As New ProdutoTaltatix
                        If RetornaSomenteNumero(mCstr(adic.codigo)).Length > 0 Then
                            ProdAdic = ProdAdic.RetornaProduto(RetornaSomenteNumero(adic.codigo), 1, "", 0, "FORM1", Nothing, False, False)

                        End If

                        If RetornaSomenteNumero(mCstr(adic.codigo)).Length > 0 AndAlso ProdAdic.CODIGO > 0 AndAlso Mid(mCstr(adic.nome), 1, 3) <> "1/2" AndAlso Mid(mCstr(adic.nome), 1, 3) <> "1/3" AndAlso Mid(mCstr(adic.nome), 1, 3) <> "1/4" AndAlso Mid(mCstr(adic.nome), 1, 3) <> "1/5" AndAlso Mid(mCstr(adic.nome), 1, 3) <> "3/4" AndAlso ProdAdic.Vinculo.ToUpper = "PIZZAS" Then
                            contaPizzas += 1
                            adic.vinculo = "PIZZAS"
                        End If
                    Next
                End If
                ' vQuantPizza is each whole flavour's share of one pizza: 2 flavours give 0.5 and
                ' 3 give 0.333. A count above 6 leaves it at 0, which sends the pizza path to the
                ' branch that uses quantity 1.
                If contaPizzas = 1 Then
                    vQuantPizza = 1
                ElseIf contaPizzas = 2 Then
                    vQuantPizza = 0.5
                ElseIf contaPizzas = 3 Then
                    vQuantPizza = 0.333
                ElseIf contaPizzas = 4 Then
                    vQuantPizza = 0.25
                ElseIf contaPizzas = 5 Then
                    vQuantPizza = 0.2
                ElseIf contaPizzas = 6 Then
                    vQuantPizza = 0.167
                End If
                ' The main product is fetched again with the same arguments. The halving above
                ' changed only vPro.quantidade, not the catalogue data.
                Dim xProd2 As New ProdutoTaltatix
                If RetornaSomenteNumero(mCstr(vPro.codigo)).Length > 0 Then
                    xProd2 = xProd2.RetornaProduto(RetornaSomenteNumero(vPro.codigo), 1, "", 0, "", Nothing, False, False)
                End If

                ' Path for a catalogued main product with no counted pizza flavours. The product
                ' gets its own line, and its add-ons become extra lines or notes.
                If xProd2.CODIGO > 0 And contaPizzas = 0 Then
                    vItem = vItem + 1
                    vLista.Add(vItem)

                    Dim xMo As New MovEntra
                    xMo.idvinculo = vPro.IdVinculo
                    xMo.NUMERO = vItem
                    ' VALOR is the folded price from the first pass, so this line carries the
                    ' product and its add-ons together.
                    xMo.VALOR = mCdec(RetornaValorFormatado(vPro.valor, False))
                    xMo.VALORREAL = mCdec(RetornaValorFormatado(vPro.valor, False))
                    xMo.PRODUTO = xProd2.CODIGO
                    ' This is the halved quantity when both codes are pizzas, so each half line
                    ' holds 0.5 of one pizza.
                    xMo.QUANT = mCdec(RetornaValorFormatado(vPro.quantidade, False))
                    xMo.Aplicacao = "I"
                    xMo.CLIENTE = XEntrega.CLIENTE
                    xMo.DATAC = XEntrega.DATAC
                    xMo.EMPRESA = "1"
                    xMo.FUNCIONAR = Operador
                    xMo.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
                    xMo.NomeVended = NomeOperador
                    xMo.OBS = mCstr(vPro.observacao).Trim
                    xMo.PROCESSADO = "N"
                    xMo.CANCELA = ""
                    xMo.CODOBS = ""
                    xMo.COMBO = ""
                    xMo.COZA = mCstr(xProd2.COZINHA)
                    xMo.COZB = mCstr(xProd2.COZINHE)
                    xMo.DEPART = mCstr(xProd2.DEPART)
                    xMo.FISCAL = mCstr(xProd2.FISCAL)
                    xMo.GRUPO = ""
                    xMo.IMPRA = mCstr(xProd2.IMPRESSO)
                    xMo.IMPRB = mCstr(xProd2.IMPRESSE)
                    xMo.IMPRESSE = "X"
                    xMo.IMPRESSO = "X"
                    xMo.impresseWinVideo = "X"
                    xMo.impressoWinVideo = "X"
                    xMo.MAIOR = xProd2.Maior
                    xMo.MAQUINO = VMaquina

                    ' The catalogue name wins unless it is empty or VCodLoja is the one store code
                    ' tested here. In those cases the platform's name is used when present,
                    ' otherwise the (possibly empty) catalogue name.
                    If mCstr(xProd2.NOME).Length > 0 And VCodLoja <> 2767 Then
                        xMo.NOMEPROD = mCstr(xProd2.NOME)
                    ElseIf mCstr(vPro.nome).Trim.Length > 0 Then
                        xMo.NOMEPROD = mCstr(vPro.nome)
                    Else
                        xMo.NOMEPROD = mCstr(xProd2.NOME)
                    End If
                    xMo.TIPO = "0"
                    xMo.WINVIDEO = ""
                    xMo.DESCRITIVO = vPro.nome
                    ' Every line of this product gets the current grouping letter, "A" for the
                    ' first group.
                    xMo.INDICEAGRU = Chr(Vind)
                    vContador = vContador + xMo.QUANT

                    ' Catalogued add-ons become their own lines with the product's quantity.
                    ' Uncatalogued ones are only appended to the main line's OBS. The main line is
                    ' therefore added to TMoventra after this loop, once its notes are complete.
                    If vPro.adicionais IsNot Nothing Then
                        For Each adic In vPro.adicionais
                            Dim ProAdic As New ProdutoTaltatix
                            If RetornaSomenteNumero(adic.codigo).Length > 0 Then
                                ProAdic = ProAdic.RetornaProduto(RetornaSomenteNumero(adic.codigo), 1, "", 0, "", Nothing, False, False)
                            End If
                            If ProAdic.CODIGO > 0 Then

                                vItem = vItem + 1
                                vLista.Add(vItem)

                                Dim xMo1 As New MovEntra
                                xMo1.idvinculo = adic.IdVinculo
                                xMo1.NUMERO = vItem
                                xMo1.VALOR = mCdec(RetornaValorFormatado(adic.valor, False))
                                xMo1.VALORREAL = mCdec(RetornaValorFormatado(adic.valor, False))
                                xMo1.PRODUTO = ProAdic.CODIGO
                                ' An add-on line repeats the product's quantity, so two of a
                                ' product give two of each catalogued add-on.
                                xMo1.QUANT = mCdec(RetornaValorFormatado(vPro.quantidade, False))
                                xMo1.Aplicacao = "I"
                                xMo1.CLIENTE = XEntrega.CLIENTE
                                xMo1.DATAC = XEntrega.DATAC
                                xMo1.EMPRESA = "1"
                                xMo1.FUNCIONAR = Operador
                                xMo1.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
                                xMo1.NomeVended = NomeOperador
                                xMo1.OBS = mCstr(vPro.observacao).Trim
                                xMo1.PROCESSADO = "N"
                                xMo1.CANCELA = ""
                                xMo1.CODOBS = ""
                                xMo1.COMBO = ""
                                xMo1.COZA = mCstr(ProAdic.COZINHA)
                                xMo1.COZB = mCstr(ProAdic.COZINHE)
                                xMo1.COZC = mCstr(ProAdic.COZINHI)
                                xMo1.DEPART = mCstr(ProAdic.DEPART)
                                xMo1.FISCAL = mCstr(ProAdic.FISCAL)
                                xMo1.GRUPO = ""
                                xMo1.IMPRA = mCstr(ProAdic.IMPRESSO)
                                xMo1.IMPRB = mCstr(ProAdic.IMPRESSE)
                                xMo1.IMPRC = mCstr(ProAdic.IMPRESSI)
                                xMo1.IMPRESSE = "X"
                                xMo1.IMPRESSO = "X"
                                xMo1.IMPRESSI = "X"
                                xMo1.impresseWinVideo = "X"
                                xMo1.impressoWinVideo = "X"
                                ' MAIOR on an add-on line comes from the main product, not from
                                ' the add-on's own catalogue entry.
                                xMo1.MAIOR = xProd2.Maior
                                xMo1.MAQUINO = VMaquina

                                If mCstr(ProAdic.NOME).Length > 0 And VCodLoja <> 2767 Then
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                ElseIf mCstr(adic.nome).Trim.Length > 0 Then
                                    xMo1.NOMEPROD = mCstr(adic.nome)
                                Else
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                End If
                                xMo1.TIPO = "0"
                                xMo1.WINVIDEO = ""
                                xMo1.DESCRITIVO = mCstr(adic.nome)
                                xMo1.INDICEAGRU = Chr(Vind)
                                ' Each add-on line adds the main line's quantity to the counter.
                                ' With quantity 0.5, the main line brings the counter to 0.5, and
                                ' the first add-on brings it to 1.0. That add-on shares the main
                                ' line's letter, and the letter then advances for any later lines.
                                vContador = vContador + xMo.QUANT
                                TMoventra.Add(xMo1)

                                If vContador >= 0.96 Then
                                    Vind = Vind + 1
                                    vContador = 0
                                End If
                            Else

                                ' The name of an uncatalogued add-on is appended to the main
                                ' line's note, after a backslash when a note already exists.
                                If xMo.OBS.Trim.Length > 0 Then
                                    xMo.OBS = xMo.OBS + "\" + mCstr(adic.nome)
                                Else
                                    xMo.OBS = mCstr(adic.nome)
                                End If
                            End If

                        Next
                    End If
                    ' The main line enters TMoventra after its add-on lines, so in list order it
                    ' follows them.
                    TMoventra.Add(xMo)
                    If vContador >= 0.96 Then
                        Vind = Vind + 1
                        vContador = 0
                    End If

                    ' The second half's code is looked up by its digits. Any catalogued code_2
                    ' gets its own line here, pizza or not. Its quantity is halved only when both
                    ' codes are pizzas.
                    Dim ProdMeioMeio As New ProdutoTaltatix
                    If RetornaSomenteNumero(mCstr(vPro.codigo_2)).Length > 0 Then
                        ProdMeioMeio = ProdMeioMeio.RetornaProduto(RetornaSomenteNumero(vPro.codigo_2), 1, "", 0, "", Nothing, False, False)
                    End If
                    If ProdMeioMeio.CODIGO > 0 And contaPizzas = 0 Then
                        vItem = vItem + 1
                        vLista.Add(vItem)

                        Dim xMo1 As New MovEntra
                        xMo1.idvinculo = vPro.IdVinculo
                        xMo1.NUMERO = vItem
                        ' The second half carries the same folded price and notes as the first
                        ' half. Only the product, kitchen and printer fields come from the second
                        ' code.
                        xMo1.VALOR = mCdec(RetornaValorFormatado(vPro.valor, False))
                        xMo1.VALORREAL = mCdec(RetornaValorFormatado(vPro.valor, False))
                        xMo1.PRODUTO = ProdMeioMeio.CODIGO
                        xMo1.QUANT = mCdec(RetornaValorFormatado(vPro.quantidade, False))
                        xMo1.Aplicacao = "I"
                        xMo1.CLIENTE = XEntrega.CLIENTE
                        xMo1.DATAC = XEntrega.DATAC
                        xMo1.EMPRESA = "1"
                        xMo1.FUNCIONAR = Operador
                        xMo1.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
                        xMo1.NomeVended = NomeOperador
                        xMo1.OBS = mCstr(vPro.observacao).Trim
                        xMo1.PROCESSADO = "N"
                        xMo1.CANCELA = ""
                        xMo1.CODOBS = ""
                        xMo1.COMBO = ""
                        xMo1.COZA = mCstr(ProdMeioMeio.COZINHA)
                        xMo1.COZB = mCstr(ProdMeioMeio.COZINHE)
                        xMo1.DEPART = mCstr(ProdMeioMeio.DEPART)
                        xMo1.FISCAL = mCstr(ProdMeioMeio.FISCAL)
                        xMo1.GRUPO = ""
                        xMo1.IMPRA = mCstr(ProdMeioMeio.IMPRESSO)
                        xMo1.IMPRB = mCstr(ProdMeioMeio.IMPRESSE)
                        xMo1.IMPRESSE = "X"
                        xMo1.IMPRESSO = "X"
                        xMo1.impresseWinVideo = "X"
                        xMo1.impressoWinVideo = "X"
                        xMo1.MAIOR = ProdMeioMeio.Maior
                        xMo1.MAQUINO = VMaquina

                        If mCstr(ProdMeioMeio.NOME).Length > 0 And VCodLoja <> 2767 Then
                            xMo1.NOMEPROD = mCstr(ProdMeioMeio.NOME)
                        ElseIf mCstr(vPro.nome).Trim.Length > 0 Then
                            xMo1.NOMEPROD = mCstr(vPro.nome)
                        Else
                            xMo1.NOMEPROD = mCstr(ProdMeioMeio.NOME)
                        End If
                        xMo1.TIPO = "0"
                        xMo1.WINVIDEO = ""
                        xMo1.DESCRITIVO = mCstr(vPro.nome)
                        xMo1.INDICEAGRU = Chr(Vind)
                        ' The main line's quantity is added again, so two halves of 0.5 bring the
                        ' counter to 1.0 and close the group, as the grouping rule intends.
                        vContador = vContador + xMo.QUANT

                        TMoventra.Add(xMo1)
                        If vContador >= 0.96 Then
                            Vind = Vind + 1
                            vContador = 0
                        End If

                    End If
                ElseIf contaPizzas > 0 Then
                    vMonta = ""
                    Dim vInicio As Integer = TMoventra.Count
                    If vPro.adicionais IsNot Nothing Then
                        For Each adic In vPro.adicionais
                            Dim ProAdic As New ProdutoTaltatix

                            If RetornaSomenteNumero(adic.codigo).Length > 0 Then
                                ProAdic = ProAdic.RetornaProduto(RetornaSomenteNumero(adic.codigo), 1, "", 0, "", Nothing, False, False)
                            End If
                            ' Only catalogued add-ons become lines. The names of uncatalogued ones
                            ' collect in vMonta and are attached to the next line created.
                            If ProAdic.CODIGO > 0 Then
                                vItem = vItem + 1
                                vLista.Add(vItem)
                                Dim xMo1 As New MovEntra
                                xMo1.idvinculo = adic.IdVinculo
                                xMo1.NUMERO = vItem
                                xMo1.PRODUTO = ProAdic.CODIGO
                                xMo1.MAIOR = ProAdic.Maior
                                ' When vQuantPizza is above zero there were one to six whole
                                ' flavours, and each flavour line gets a share of one pizza.
                                If vQuantPizza > 0 Then

                                    If adic.vinculo = "PIZZAS" Then

                                        ' A fraction prefix in the add-on name sets the quantity
                                        ' directly. Otherwise the flavour gets the even share.
                                        If mCstr(Mid(adic.nome, 1, 3)) = "1/2" Or mCstr(Mid(adic.nome, 1, 3)) = "1/3" Or mCstr(Mid(adic.nome, 1, 3)) = "1/4" Or mCstr(Mid(adic.nome, 1, 3)) = "1/5" Or mCstr(Mid(adic.nome, 1, 3)) = "3/4" Then
                                            If Mid(adic.nome, 1, 3) = "1/2" Then
                                                xMo1.QUANT = 0.5
                                            ElseIf Mid(adic.nome, 1, 3) = "1/3" Then
                                                ' The first line of the product gets 0.334 and later
                                                ' ones 0.333, so three thirds sum to 1.000 instead
                                                ' of 0.999. Because vItem counts every line of the
                                                ' product, only the very first line gets the larger
                                                ' third.
                                                If vItem = 1 Then
                                                    xMo1.QUANT = 0.334
                                                Else
                                                    xMo1.QUANT = 0.333
                                                End If
                                            ElseIf Mid(adic.nome, 1, 3) = "1/4" Then
                                                xMo1.QUANT = 0.25
                                            ElseIf Mid(adic.nome, 1, 3) = "1/5" Then
                                                xMo1.QUANT = 0.2
                                            ElseIf Mid(adic.nome, 1, 3) = "3/4" Then
                                                xMo1.QUANT = 0.75
                                            End If
                                        Else
                                            xMo1.QUANT = vQuantPizza
                                        End If
                                        ' Each flavour line carries the whole folded product
                                        ' price, not a share of it.
                                        xMo1.VALOR = mCdec(RetornaValorFormatado(vPro.valor, False))
                                        xMo1.VALORREAL = mCdec(RetornaValorFormatado(vPro.valor, False))
                                    Else

                                        ' Add-ons that are not counted flavours, inside a pizza
                                        ' order: a fraction prefix sets the quantity, anything
                                        ' else gets quantity 1.
                                        If mCstr(Mid(adic.nome, 1, 3)) = "1/2" Or mCstr(Mid(adic.nome, 1, 3)) = "1/3" Or mCstr(Mid(adic.nome, 1, 3)) = "1/4" Or mCstr(Mid(adic.nome, 1, 3)) = "1/5" Or mCstr(Mid(adic.nome, 1, 3)) = "3/4" Then
                                            If Mid(adic.nome, 1, 3) = "1/2" Then
                                                xMo1.QUANT = 0.5
                                            ElseIf Mid(adic.nome, 1, 3) = "1/3" Then
                                                If vItem = 1 Then
                                                    xMo1.QUANT = 0.334
                                                Else
                                                    xMo1.QUANT = 0.333
                                                End If
                                            ElseIf Mid(adic.nome, 1, 3) = "1/4" Then
                                                xMo1.QUANT = 0.25
                                            ElseIf Mid(adic.nome, 1, 3) = "1/5" Then
                                                xMo1.QUANT = 0.2
                                            ElseIf Mid(adic.nome, 1, 3) = "3/4" Then
                                                xMo1.QUANT = 0.75
                                            End If
                                        Else
                                            xMo1.QUANT = 1
                                        End If
                                        ' A whole add-on is priced at its own value, which the
                                        ' first pass zeroed if it had one. A fractional one takes
                                        ' the folded product price.
                                        If xMo1.QUANT = 1 Then
                                            xMo1.VALOR = mCdec(RetornaValorFormatado(adic.valor, False))
                                        Else
                                            xMo1.VALOR = mCdec(RetornaValorFormatado(vPro.valor, False))
                                        End If
                                        xMo1.VALORREAL = xMo1.VALOR
                                    End If
                                Else
                                    ' With more than six flavours there is no share, so each line
                                    ' defaults to quantity 1 unless its name starts with a
                                    ' fraction.
                                    xMo1.QUANT = 1

                                    If mCstr(Mid(adic.nome, 1, 3)) = "1/2" Or mCstr(Mid(adic.nome, 1, 3)) = "1/3" Or mCstr(Mid(adic.nome, 1, 3)) = "1/4" Or mCstr(Mid(adic.nome, 1, 3)) = "1/5" Or mCstr(Mid(adic.nome, 1, 3)) = "3/4" Then
                                        xMo1.VALOR = mCdec(RetornaValorFormatado(adic.valor, False))
                                        xMo1.VALORREAL = xMo1.VALOR
                                        If Mid(adic.nome, 1, 3) = "1/2" Then
                                            xMo1.QUANT = 0.5
                                        ElseIf Mid(adic.nome, 1, 3) = "1/3" Then
                                            If vItem = 1 Then
                                                xMo1.QUANT = 0.334
                                            Else
                                                xMo1.QUANT = 0.333
                                            End If
                                        ElseIf Mid(adic.nome, 1, 3) = "1/4" Then
                                            xMo1.QUANT = 0.25
                                        ElseIf Mid(adic.nome, 1, 3) = "1/5" Then
                                            xMo1.QUANT = 0.2
                                        ElseIf Mid(adic.nome, 1, 3) = "3/4" Then
                                            xMo1.QUANT = 0.75
                                        End If
                                    Else
                                        xMo1.VALOR = mCdec(RetornaValorFormatado(adic.valor, False))
                                        xMo1.VALORREAL = xMo1.VALOR
                                    End If

                                    xMo1.MAIOR = mCstr(ProAdic.Maior)
                                    ' MAIOR "S" is kept only for true fractions. A whole or zero
                                    ' quantity drops it to "N".
                                    If xMo1.MAIOR = "S" And (xMo1.QUANT >= 1 Or xMo1.QUANT = 0) Then
                                        xMo1.MAIOR = "N"
                                    End If
                                End If
                                xMo1.Aplicacao = "I"
                                xMo1.CLIENTE = XEntrega.CLIENTE
                                xMo1.DATAC = XEntrega.DATAC
                                xMo1.EMPRESA = "1"
                                xMo1.FUNCIONAR = Operador
                                xMo1.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
                                xMo1.NomeVended = NomeOperador

                                xMo1.OBS = ""
                                ' A line is marked "Vem Buscar" when the order is a counter pickup
                                ' or the header's OBSCLI already contains that phrase. OBSCLI is
                                ' not set in this method, so its value comes from the caller's
                                ' XEntrega.
                                If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                    xMo1.OBS = "Vem Buscar"
                                End If


                                xMo1.PROCESSADO = "N"
                                xMo1.CANCELA = ""
                                xMo1.CODOBS = ""
                                xMo1.COMBO = ""
                                xMo1.COZA = mCstr(ProAdic.COZINHA)
                                xMo1.COZB = mCstr(ProAdic.COZINHE)
                                xMo1.COZC = mCstr(ProAdic.COZINHI)
                                xMo1.DEPART = mCstr(ProAdic.DEPART)
                                xMo1.FISCAL = mCstr(ProAdic.FISCAL)
                                xMo1.GRUPO = ""
                                xMo1.IMPRA = mCstr(ProAdic.IMPRESSO)
                                xMo1.IMPRB = mCstr(ProAdic.IMPRESSE)
                                xMo1.IMPRC = mCstr(ProAdic.IMPRESSI)
                                xMo1.IMPRESSE = "X"
                                xMo1.IMPRESSO = "X"
                                xMo1.IMPRESSI = "X"
                                xMo1.impresseWinVideo = "X"
                                xMo1.impressoWinVideo = "X"
                                ' A MAIOR already forced to "N" stays "N". Any other value is
                                ' reset to the catalogue value.
                                If xMo1.MAIOR <> "N" Then
                                    xMo1.MAIOR = ProAdic.Maior
                                End If
                                xMo1.MAQUINO = VMaquina

                                If mCstr(ProAdic.NOME).Length > 0 And VCodLoja <> 2767 Then
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                ElseIf mCstr(adic.nome).Trim.Length > 0 Then
                                    xMo1.NOMEPROD = mCstr(adic.nome)
                                Else
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                End If
                                xMo1.TIPO = "0"
                                xMo1.WINVIDEO = ""
                                xMo1.DESCRITIVO = mCstr(adic.nome)
                                xMo1.INDICEAGRU = Chr(Vind)
                                xMo1.VALOBS = 0
                                ' Pending uncatalogued names are attached to this line, after any
                                ' "Vem Buscar", with the trailing backslash trimmed. For example,
                                ' "Borda" pending before "Calabresa" gives Calabresa the note
                                ' "Borda", or "Vem Buscar\Borda" for a pickup.
                                If vMonta.Length > 0 Then
                                    xMo1.OBS = If(xMo1.OBS.Length > 0, xMo1.OBS + "\", "") + vMonta.TrimEnd("\"c)
                                End If
                                TMoventra.Add(xMo1)

                                ' Once the pending names are attached to a line they are cleared,
                                ' so they are not repeated on the next one.
                                vMonta = ""
                            Else
                                ' Each uncatalogued name is stored with a trailing backslash,
                                ' which is trimmed when the text is attached.
                                vMonta = vMonta + adic.nome + "\"
                            End If

                        Next
                        ' Names that come after the last catalogued add-on go to the last line.
                        ' The vInicio check keeps them off a line that belongs to an earlier
                        ' product.
                        If vMonta.Length > 0 AndAlso TMoventra.Count > vInicio Then
                            Dim xUlt As MovEntra = TMoventra(TMoventra.Count - 1)
                            xUlt.OBS = If(mCstr(xUlt.OBS).Length > 0, xUlt.OBS + "\", "") + vMonta.TrimEnd("\"c)
                        End If
                        ' The pizza path advances the grouping letter exactly once per product
                        ' that produced lines, whatever the quantities sum to.
                        If TMoventra.Count > vInicio Then
                            Vind = Vind + 1
                        End If
                    End If

                Else
                    ' Path for a main code not found in the catalogue with no counted flavours.
                    ' The product itself gets no line, and only its catalogued add-ons are
                    ' recorded.
                    Dim vMon1 As String = ""
                    Dim vInicio As Integer = TMoventra.Count
                    If vPro.adicionais IsNot Nothing Then
                        For Each adic In vPro.adicionais

                            Dim ProAdic As New ProdutoTaltatix

                            If RetornaSomenteNumero(adic.codigo).Length > 0 Then
                                ProAdic = ProAdic.RetornaProduto(RetornaSomenteNumero(adic.codigo), 1, "", 0, "", Nothing, False, False)
                            End If


                            If ProAdic.CODIGO > 0 Then
                                vItem = vItem + 1
                                vLista.Add(vItem)
                                Dim xMo1 As New MovEntra
                                xMo1.idvinculo = adic.IdVinculo
                                xMo1.NUMERO = vItem
                                xMo1.PRODUTO = ProAdic.CODIGO
                                xMo1.MAIOR = ProAdic.Maior
                                ' The product's quantity is the default. A fraction prefix in the
                                ' add-on name replaces it and prices the line at the folded
                                ' product price.
                                xMo1.QUANT = mCdec(RetornaValorFormatado(vPro.quantidade, False))
                                If Mid(mCstr(adic.nome), 1, 3) = "1/2" Or Mid(mCstr(adic.nome), 1, 3) = "1/3" Or Mid(mCstr(adic.nome), 1, 3) = "1/4" Or Mid(mCstr(adic.nome), 1, 3) = "1/5" Or Mid(mCstr(adic.nome), 1, 3) = "3/4" Then
                                    xMo1.VALOR = mCdec(RetornaValorFormatado(vPro.valor, False))
                                    xMo1.VALORREAL = xMo1.VALOR
                                    If Mid(adic.nome, 1, 3) = "1/2" Then
                                        xMo1.QUANT = 0.5
                                    ElseIf Mid(adic.nome, 1, 3) = "1/3" Then
                                        If vItem = 1 Then
                                            xMo1.QUANT = 0.334
                                        Else
                                            xMo1.QUANT = 0.333
                                        End If
                                    ElseIf Mid(adic.nome, 1, 3) = "1/4" Then
                                        xMo1.QUANT = 0.25
                                    ElseIf Mid(adic.nome, 1, 3) = "1/5" Then
                                        xMo1.QUANT = 0.2
                                    ElseIf Mid(adic.nome, 1, 3) = "3/4" Then
                                        xMo1.QUANT = 0.75
                                    End If
                                Else
                                    ' Other add-ons keep their own value, which is 0 when the
                                    ' first pass folded it into the product.
                                    xMo1.VALOR = mCdec(RetornaValorFormatado(adic.valor, False))
                                    xMo1.VALORREAL = xMo1.VALOR
                                End If

                                xMo1.MAIOR = mCstr(ProAdic.Maior)
                                ' As in the pizza path, "S" survives only for fractional
                                ' quantities.
                                If xMo1.MAIOR = "S" And (xMo1.QUANT >= 1 Or xMo1.QUANT = 0) Then
                                    xMo1.MAIOR = "N"
                                End If
                                xMo1.Aplicacao = "I"
                                xMo1.CLIENTE = XEntrega.CLIENTE
                                xMo1.DATAC = XEntrega.DATAC
                                xMo1.EMPRESA = "1"
                                xMo1.FUNCIONAR = Operador
                                xMo1.HORA = (Microsoft.VisualBasic.Mid(Now.Now.TimeOfDay.ToString, 1, 5))
                                xMo1.NomeVended = NomeOperador

                                xMo1.OBS = ""
                                If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                    xMo1.OBS = "Vem Buscar"
                                End If
                                xMo1.PROCESSADO = "N"
                                xMo1.CANCELA = ""
                                xMo1.CODOBS = ""
                                xMo1.COMBO = ""
                                xMo1.COZA = mCstr(ProAdic.COZINHA)
                                xMo1.COZB = mCstr(ProAdic.COZINHE)
                                xMo1.COZC = mCstr(ProAdic.COZINHI)
                                xMo1.DEPART = mCstr(ProAdic.DEPART)
                                xMo1.FISCAL = mCstr(ProAdic.FISCAL)
                                xMo1.GRUPO = ""
                                xMo1.IMPRA = mCstr(ProAdic.IMPRESSO)
                                xMo1.IMPRB = mCstr(ProAdic.IMPRESSE)
                                xMo1.IMPRC = mCstr(ProAdic.IMPRESSI)
                                xMo1.IMPRESSE = "X"
                                xMo1.IMPRESSO = "X"
                                xMo1.IMPRESSI = "X"
                                xMo1.impresseWinVideo = "X"
                                xMo1.impressoWinVideo = "X"
                                If xMo1.MAIOR <> "N" Then
                                    xMo1.MAIOR = ProAdic.Maior
                                End If
                                xMo1.MAQUINO = VMaquina

                                If mCstr(ProAdic.NOME).Length > 0 And VCodLoja <> 2767 Then
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                ElseIf mCstr(adic.nome).Trim.Length > 0 Then
                                    xMo1.NOMEPROD = mCstr(adic.nome)
                                Else
                                    xMo1.NOMEPROD = mCstr(ProAdic.NOME)
                                End If
                                xMo1.TIPO = "0"
                                xMo1.WINVIDEO = ""
                                xMo1.DESCRITIVO = mCstr(adic.nome)
                                ' This path never advances Vind, so its lines share the current
                                ' letter with whatever comes next.
                                xMo1.INDICEAGRU = Chr(Vind)
                                xMo1.VALOBS = 0
                                ' Here the pending names are already joined without a trailing
                                ' backslash, so they are attached as they are.
                                If vMon1.Length > 0 Then
                                    xMo1.OBS = If(xMo1.OBS.Length > 0, xMo1.OBS + "\", "") + vMon1
                                End If
                                TMoventra.Add(xMo1)
                                vMon1 = ""
                            Else
                                ' Blank add-on names are skipped, so they add no empty segments to
                                ' the note.
                                If adic.nome.Trim.Length > 0 Then
                                    If vMon1.Trim.Length > 0 Then
                                        vMon1 = vMon1 + "\" + adic.nome
                                    Else
                                        vMon1 = adic.nome
                                    End If
                                End If
                            End If

                        Next
                        ' Leftover names go to this product's last line, and only if the product
                        ' produced a line.
                        If vMon1.Length > 0 AndAlso TMoventra.Count > vInicio Then
                            Dim xUlt As MovEntra = TMoventra(TMoventra.Count - 1)
                            xUlt.OBS = If(mCstr(xUlt.OBS).Length > 0, xUlt.OBS + "\", "") + vMon1
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' The caller receives a plain Exception carrying only the message. Header fields
            ' already set and lines already added to TMoventra stay in place.
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
End Namespace
