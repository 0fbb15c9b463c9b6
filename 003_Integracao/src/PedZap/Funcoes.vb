' Converts one PedZap order into a point-of-sale delivery header, a customer record and a list of
' sale movement records. RetornaEntregaPedZap fills XEntrega field by field from the order and
' works out totals and payment. It then looks up the customer by integration id and inserts one
' when none is found. Next it expands each order line, unit by unit, into ItemPadrao entries whose
' SubItemPadrao children come from the line's question answers, and reprices pizza fractions.
' Finally ItemPadrao aligns the list and generates the MovEntra records; all results leave through
' the ByRef parameters, and the function itself returns no value.
Namespace PedZap
Public Class Funcoes
    ''' <summary>
    ''' XEntrega must already be an instance, because its fields are assigned directly. TMoventra
    ''' and Xcliente are replaced by the values built here. Id, not any field of Pedido, becomes the
    ''' delivery's order number.
    ''' </summary>
    Public Function RetornaEntregaPedZap(Pedido As PedidoCompleto, Id As String, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef Xcliente As Clientes)
        Try

            XEntrega.Aplicacao = "I" 'Extensao padrao para ser colocada "I" no LF_TIPOENTREGA
            XEntrega.Plataforma = "PedZap"
            XEntrega.TipoDelivery = ""
            ' The external order number is the caller's Id argument. The delivery is tracked by
            ' whatever identifier the caller chose.
            XEntrega.NumeroPedidoDelivery = Id
            XEntrega.BAIRRO = mCstr(Pedido.ped_bairro)
            XEntrega.BAIXA = "N"
            ' CELULAR and, further down, FONE are both filled from the same single phone field of
            ' the order's customer.
            XEntrega.CELULAR = mCstr(Pedido.cliente.cli_telefone)
            XEntrega.Cidade = mCstr(Pedido.ped_cidade)
            XEntrega.IdClienteIntegracao = mCstr(Pedido.cli_id)
            ' Trim makes a whitespace-only document count as empty, so it skips validation and
            ' stays blank.
            XEntrega.cpf = mCstr(Pedido.ped_cupomfiscal_cpf_cnpj).Trim()
            Dim Msg As String = ""
            If XEntrega.cpf.Length > 0 Then
                ' The two flags tell the validator which document type to expect from the digit
                ' count. "123.456.789-09" has 11 digits, so Auxbool is True and AuxBool2 False. A
                ' 14-digit value sets only AuxBool2, and any other length leaves both False.
                Dim Auxbool = IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False)
                Dim AuxBool2 = IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False)
                ' A document that fails validation is cleared rather than stopping the import, and
                ' Msg is not used. The delivery and any new customer are then saved without a
                ' CPF/CNPJ.
                If CONSISTECPFCNPJ(XEntrega.cpf, Auxbool, AuxBool2, "", "", Msg) = False Then
                    XEntrega.cpf = ""
                End If
            End If
            ' The creation stamp is expected as "yyyy-MM-dd HH:mm...". Characters 9-10, 6-7 and
            ' 1-4 give day, month and year, and 12-16 give the time, producing "dd/MM/yyyy HH:mm".
            ' A shorter or differently laid out string yields a malformed date without an error.
            XEntrega.DATAC = mid(Pedido.ped_datacadastral, 9, 2) + "/" + mid(Pedido.ped_datacadastral, 6, 2) + "/" + mid(Pedido.ped_datacadastral, 1, 4) + " " + mid(Pedido.ped_datacadastral, 12, 5)
            ' With no delivery date on the order, the creation stamp is used instead, so
            ' DATAENTREGA and HORA are always filled.
            If mCstr(Pedido.ped_dataentrega).Trim.Length > 0 Then
                ' The date part is cut from the mCdate result at the same positions, while the
                ' time part is cut from the raw order string.
                XEntrega.DATAENTREGA = mid(mCdate(Pedido.ped_dataentrega), 9, 2) + "/" + mid(mCdate(Pedido.ped_dataentrega), 6, 2) + "/" + mid(mCdate(Pedido.ped_dataentrega), 1, 4) + " " + mid(Pedido.ped_dataentrega, 12, 5)
                XEntrega.HORA = mid(Pedido.ped_dataentrega, 12, 5)
            Else
                XEntrega.DATAENTREGA = mid(mCdate(Pedido.ped_datacadastral), 9, 2) + "/" + mid(mCdate(Pedido.ped_datacadastral), 6, 2) + "/" + mid(mCdate(Pedido.ped_datacadastral), 1, 4) + " " + mid(Pedido.ped_datacadastral, 12, 5)
                XEntrega.HORA = mid(Pedido.ped_datacadastral, 12, 5)
            End If
            XEntrega.EMPRESA = "W"
            ' Street and number are joined with ", ". When both are empty the address is just ",
            ' ", and that value is copied into a new customer below.
            XEntrega.Endereco = mCstr(Pedido.ped_endereco) + ", " + mCstr(Pedido.ped_numero)
            XEntrega.Complement = mCstr(Pedido.ped_complemento)

            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.FONE = mCstr(Pedido.cliente.cli_telefone)
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            XEntrega.NOMCLIENTE = mCstr(Pedido.cliente.cli_nome)
            XEntrega.Nome = mCstr(Pedido.cliente.cli_nome)
            Dim xForma = ""
            Dim xFormaCartao = ""
            Dim Troco = False
            XEntrega.OBS = ""
            XEntrega.PorcentTaxa = 0
            ' Only ped_tipo "ENT", in any letter case, is a delivery. Any other value, including
            ' empty, marks the order as pickup at the counter.
            If mCstr(Pedido.ped_tipo).ToUpper = "ENT" Then
                XEntrega.RETIRARBALCAO = "N"
            Else
                XEntrega.RETIRARBALCAO = "S"
                ' OBS was reset to "" just above, so it becomes exactly "\Vem Buscar". Visual
                ' Basic strings have no escape sequences, so the backslash is a literal character.
                XEntrega.OBS += "\Vem Buscar" 'Mostrar na cozinha
            End If

            XEntrega.SitCancela = ""
            XEntrega.SUBTOTAL = mCdec(If(Pedido.pedidos_itens Is Nothing, 0, Pedido.pedidos_itens.Sum(Function(e) mCdec(RetornaValorFormatado(e.ite_quantidade, False)) * mCdec(RetornaValorFormatado(e.ite_preco, False)))))
            XEntrega.TARIFA = mCdec(RetornaValorFormatado(Pedido.ped_custoentrega, False))
            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(Pedido.ped_desconto, False))
            ' TOTAL = SUBTOTAL + delivery fee − discount. With subtotal 25.00, fee 5.00 and
            ' discount 3.00 it is 27.00. A discount larger than the rest gives a negative total,
            ' and then no FORMA is written below.
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XEntrega.SUBTOTAL + XEntrega.TARIFA - XEntrega.DESCONTO, False))
            XEntrega.TROCO = mCdec(RetornaValorFormatado(Pedido.ped_trocopara, False))
            Msg = ""
            ' The amount sent to the finalizer lookup is the change-for value when the customer
            ' asked for change, otherwise the order total. For change-for 50.00 and total 27.00,
            ' 50.00 is sent.
            xForma = PegaCodigoFinalizadora(mCstr(Pedido.ped_formapagamento), xFormaCartao, "PedZap", IIf(XEntrega.TROCO > 0, XEntrega.TROCO, XEntrega.TOTAL), 0, Troco, "", Msg, "", False)

            ' Any one gateway status marks the order as paid. `Or` evaluates all four tests. The
            ' PagSeguro status is compared untrimmed and case-sensitive, so only the exact string
            ' "3" counts.
            If mCstr(Pedido.ped_mercadopago_status).Trim().ToUpper = "APPROVED" Or mCstr(Pedido.ped_picpay_status).Trim().ToUpper = "PAID" Or mCstr(Pedido.ped_pagseguro_status) = "3" Or mCstr(Pedido.ped_cielo_status).Trim().ToUpper = "1" Then
                XEntrega.SITUACAOPGTO = "S"
            Else
                ' With no approved gateway status, payment state follows the Troco flag as it
                ' stands after the finalizer lookup.
                XEntrega.SITUACAOPGTO = IIf(Troco = True, "S", "N")
            End If
            If XEntrega.TROCO > 0 Then
                ' The amount is right-aligned in an 8-character field after the finalizer code.
                ' FormatNumber(50, 2) gives "50.00" or "50,00" by culture, padded to "   50,00". A
                ' formatted amount longer than 8 characters loses its leftmost characters.
                XEntrega.FORMA = xForma + Right(Space(6) + FormatNumber(XEntrega.TROCO, 2), 8)
                XEntrega.FORMACARTAO += xFormaCartao
            ElseIf XEntrega.TOTAL > 0 Then
                ' Unlike the change branch, digit grouping is switched off here. 1234.5 becomes
                ' "1234,50" (or "1234.50") instead of "1.234,50", so larger totals fit the
                ' 8-character field.
                XEntrega.FORMA = xForma + Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                XEntrega.FORMACARTAO += xFormaCartao
            End If

            'Incluindo Cliente

            Xcliente = Xcliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "")
            ' The customer is matched by the integration id alone. A code that converts to 0
            ' (mCint's fallback is 0) means no match, and a new customer is inserted from the
            ' order data.
            If mCint(Xcliente.CODIGO, 0) = 0 Then
                Xcliente.BAIRRO = XEntrega.BAIRRO
                Xcliente.CELULAR = XEntrega.CELULAR
                Xcliente.CEP = mCstr(Pedido.ped_cep)
                Xcliente.CIDADE = XEntrega.Cidade
                Xcliente.CPF = XEntrega.cpf
                Xcliente.EMAIL = ""

                Xcliente.ENDER = XEntrega.Endereco
                ' The delivery address always gets " - " and the complement, even when the
                ' complement is empty.
                Xcliente.ENDERENT = XEntrega.Endereco + " - " + XEntrega.Complement
                Xcliente.NUMERO = ""
                Xcliente.ESTADO = mCstr(Pedido.ped_estado)
                Xcliente.FIDELIZACAO = 0
                Xcliente.FIDELIZADO = "N"
                Xcliente.IdClientePedZap = XEntrega.IdClienteIntegracao
                Xcliente.FONE = XEntrega.FONE
                Xcliente.NOME = XEntrega.NOMCLIENTE
                Xcliente.OBSCLI = ""
                Xcliente.RG = ""


                Xcliente.SITUACAO = "A"
                ' The new customer code is linked to the delivery only when the insert returns a
                ' positive id. Otherwise XEntrega.CLIENTE keeps whatever value it had on entry.
                Dim IdCliente = Xcliente.InsereCliente(Xcliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "")
                If IdCliente > 0 Then
                    XEntrega.CLIENTE = IdCliente
                End If
            Else
                ' For an existing customer, the stored record wins. The delivery's CPF is replaced
                ' with the customer's CPF even when the order carried a different or validated
                ' one.
                XEntrega.CLIENTE = Xcliente.CODIGO
                XEntrega.cpf = Xcliente.CPF
            End If

            'Adicionando tais itens à Parte de Itens que serão lançados
            Dim j As Integer = 64 'Para a PK dos itens
            ' IdAgrupador numbers the order lines from 1. It is stored as IdVinculo on every unit
            ' and sub-item built from a line, so they can be regrouped later.
            Dim IdAgrupador As Integer = 0
            Dim IdParaAgrupar As New List(Of String)
            Dim itensParaAgrupar As New List(Of pedidos_itens)
            Dim xListaAgrupa As New List(Of ItemPadrao)
            ' Without order lines, the function stops after the header and customer steps.
            ' TMoventra then stays as the caller passed it.
            If Pedido.pedidos_itens Is Nothing Then
                Exit Function
            End If

            For Each p In Pedido.pedidos_itens
                Dim TamJAchados As New List(Of pedidos_itens)
                IdAgrupador += 1
                ' j is raised once per line here and once more per unit inside each branch, and
                ' Chr(j) becomes the grouping index. The first unit of the first line gets
                ' Chr(66), a second unit Chr(67), and the next line's first unit Chr(69).
                j += 1
                Dim vitem As ItemPadrao
                ' Each whole unit of the line becomes its own ItemPadrao with a fresh set of
                ' sub-items. A quantity of 2 gives two entries, 2.5 gives two (1 and 2), and 0 or
                ' less gives none.
                For Unidade As Decimal = 1 To mCdec(RetornaValorFormatado(p.ite_quantidade, False))
                    Dim TProduto As New ProdutoTaltatix
                    ' The catalogue lookup is repeated for every unit of the line. Only purely
                    ' numeric SKUs are looked up; any other SKU keeps a blank ProdutoTaltatix.
                    If TemNumeroESomenteNumero(mCstr(p.ite_sku).Trim()) = True AndAlso RetornaSomenteNumero(mCstr(p.ite_sku)).Length > 0 Then
                        TProduto = TProduto.RetornaProduto(RetornaSomenteNumero(p.ite_sku), 1, "", 0, "FORM1", Nothing, False, False)
                    End If

                    vitem = New ItemPadrao
                    ' First branch: a numeric SKU that matches a catalogue product. Only here can
                    ' the product's "PIZZAS" link turn the item and its answers into pizza
                    ' fractions.
                    If TemNumeroESomenteNumero(mCstr(p.ite_sku).Trim()) = True AndAlso RetornaSomenteNumero(mCstr(p.ite_sku)).Length > 0 AndAlso TProduto.CODIGO > 0 Then 'Item Normal (Sem pergunta e não é uma letra O)
                        Dim xsublist = New List(Of SubItemPadrao)
                        j += 1
                        'Se não tiver perguntas ou se for cada resposta vira item
                        Dim FatorDivisao As Integer = 0
                        ' FatorDivisao is the fraction divisor (2 to 5) taken from the first answer that
                        ' has one; it stays 0 when no answer gives one. The check after the inner
                        ' loop also stops the outer loop once a divisor is found.
                        If Not p.perguntas Is Nothing Then
                        For Each pp In p.perguntas
                            If Not pp.respostas Is Nothing Then

                                For Each RespostaPergunta In pp.respostas
                                    If mCstr(RespostaPergunta.res_fatordivisao) = "2" Then
                                        FatorDivisao = 2
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "3" Then
                                        FatorDivisao = 3
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "4" Then
                                        FatorDivisao = 4
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "5" Then
                                        FatorDivisao = 5
                                        Exit For
                                    End If
                                Next
                            End If
                            If FatorDivisao > 0 Then Exit For
                        Next
                        End If

                        ' The parent and all of its sub-items share this Chr(j) index, which is
                        ' what ties them together in the generated records.
                        vitem.IndiceAgru = Chr(j)
                        vitem.CodigoPDV = RetornaSomenteNumero(mCstr(p.ite_sku))
                        ' A title starting "1/2" makes a half even when the product is not a
                        ' pizza; otherwise a divisor of 2 counts only for "PIZZAS" products. The
                        ' other fractions follow the same rule, and the title is checked first.
                        If mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/2" Or (FatorDivisao = 2 And TProduto.Vinculo.Trim.ToUpper = "PIZZAS") Then
                            vitem.Quantidade = 0.5
                            vitem.Vinculo = "PIZZAS"
                            vitem.EhPizza = True
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/3" Or (FatorDivisao = 3 And TProduto.Vinculo.Trim.ToUpper = "PIZZAS") Then
                            ' Thirds are stored as 0.333. Three thirds at 30.00 therefore add up
                            ' to 29.97, not 30.00.
                            vitem.Quantidade = 0.333
                            vitem.Vinculo = "PIZZAS"
                            vitem.EhPizza = True
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/4" Or (FatorDivisao = 4 And TProduto.Vinculo.Trim.ToUpper = "PIZZAS") Then
                            vitem.Quantidade = 0.25
                            vitem.Vinculo = "PIZZAS"
                            vitem.EhPizza = True
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/5" Or (FatorDivisao = 5 And TProduto.Vinculo.Trim.ToUpper = "PIZZAS") Then
                            vitem.Quantidade = 0.2
                            vitem.Vinculo = "PIZZAS"
                            vitem.EhPizza = True
                        ElseIf TProduto.Vinculo.Trim.ToUpper = "PIZZAS" Then
                            vitem.Vinculo = "PIZZAS"
                            vitem.Quantidade = 1
                            vitem.EhPizza = True
                        Else
                            vitem.Quantidade = 1
                        End If
                        ' A zero or negative line price is not copied, so PrecoUnitario and
                        ' ValorTotal keep the new ItemPadrao's defaults.
                        If mCdec(RetornaValorFormatado(p.ite_preco, False)) > 0 Then
                            vitem.PrecoUnitario = mCdec(RetornaValorFormatado(p.ite_preco, False))
                        End If
                        If vitem.PrecoUnitario > 0 Then
                            vitem.ValorTotal = vitem.PrecoUnitario * vitem.Quantidade
                        End If
                        vitem.IdVinculo = IdAgrupador
                        vitem.Nome = mCstr(p.ite_titulo)
                        vitem.Descricao = mCstr(p.ite_titulo)
                        ' Price mode "MAI" in any letter case flags the whole line to be charged
                        ' at its highest flavour price; in this branch it also passes to the
                        ' sub-items.
                        If mCstr(p.ite_modo_preco).Trim.ToUpper = "MAI" Then
                            vitem.CobrarPrecoDaMaior = True
                        End If
                        If XEntrega.RETIRARBALCAO = "S" Then
                            vitem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                        End If
                        ' Entrou is True only for the first answer of the first question that has
                        ' answers. It is cleared after every answer, whichever branch ran.
                        Dim Entrou = True
                        If Not p.perguntas Is Nothing Then
                            For Each pp In p.perguntas
                                If Not pp.respostas Is Nothing Then
                                    For Each RespostaPergunta In pp.respostas
                                        ' For a pizza, that first answer is not added as a
                                        ' sub-item. Its price replaces the item's unit price, and
                                        ' ValorTotal keeps the value worked out from the line
                                        ' price above until the pizza pass after the loop.
                                        If Entrou = True And vitem.EhPizza Then
                                            vitem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                        Else
                                            Dim TProdutoGramatura As New ProdutoTaltatix
                                            If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(RespostaPergunta.res_sku).Length > 0 Then
                                                TProdutoGramatura = TProdutoGramatura.RetornaProduto(RetornaSomenteNumero(RespostaPergunta.res_sku), 1, "", 0, "FORM1", Nothing, False, False)
                                            End If

                                            If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku)).Length > 0 AndAlso TProdutoGramatura.CODIGO > 0 Then 'Item Normal (Sem pergunta e não é uma letra O)
                                                Dim subSubItem As New SubItemPadrao
                                                If XEntrega.RETIRARBALCAO = "S" Then
                                                    subSubItem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                                                End If
                                                subSubItem.CodigoPDV = RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku))
                                                subSubItem.IndiceAgru = Chr(j)
                                                ' An answer's product gets the same fraction as the
                                                ' line's divisor only when the product itself is
                                                ' linked to "PIZZAS". Answers with other products
                                                ' count as whole units.
                                                If FatorDivisao = 2 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                    subSubItem.Quantidade = 0.5
                                                    subSubItem.Vinculo = "PIZZAS"
                                                    subSubItem.EhPizza = True
                                                    ' A question without weighted average charges its
                                                    ' pizza fractions at the highest flavour price. This
                                                    ' flag is what makes the pass after the loop raise
                                                    ' the fraction's price.
                                                    If pp.per_mediaponderada = False Then
                                                        subSubItem.CobrarPrecoDaMaior = True
                                                    End If
                                                ElseIf FatorDivisao = 3 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                    subSubItem.Quantidade = 0.333
                                                    subSubItem.Vinculo = "PIZZAS"
                                                    subSubItem.EhPizza = True
                                                    If pp.per_mediaponderada = False Then
                                                        subSubItem.CobrarPrecoDaMaior = True
                                                    End If
                                                ElseIf FatorDivisao = 4 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                    subSubItem.Quantidade = 0.25
                                                    subSubItem.Vinculo = "PIZZAS"
                                                    subSubItem.EhPizza = True
                                                    If pp.per_mediaponderada = False Then
                                                        subSubItem.CobrarPrecoDaMaior = True
                                                    End If
                                                ElseIf FatorDivisao = 5 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                    subSubItem.Quantidade = 0.2
                                                    subSubItem.Vinculo = "PIZZAS"
                                                    subSubItem.EhPizza = True
                                                    If pp.per_mediaponderada = False Then
                                                        subSubItem.CobrarPrecoDaMaior = True
                                                    End If
                                                ElseIf TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                    subSubItem.Vinculo = "PIZZAS"
                                                    subSubItem.Quantidade = 1
                                                    subSubItem.EhPizza = True
                                                Else
                                                    subSubItem.Quantidade = 1
                                                End If

                                                ' Unlike the parent, a catalogued answer takes its
                                                ' price as given, even zero, and its total is always
                                                ' recomputed from the fraction.
                                                subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                                subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                                subSubItem.IdVinculo = IdAgrupador
                                                subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                                subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)
                                                ' The item's own flag is added here to whatever the
                                                ' per-question checks above set, so in this branch a
                                                ' sub-item is charged at the highest price when the
                                                ' item's price mode is "MAI" or its question has no
                                                ' weighted average.
                                                subSubItem.CobrarPrecoDaMaior = subSubItem.CobrarPrecoDaMaior Or vitem.CobrarPrecoDaMaior
                                                xsublist.Add(subSubItem)
                                            Else
                                                ' An answer without a numeric, catalogued SKU
                                                ' becomes one whole unit with no product code. It is
                                                ' never a pizza fraction, and it gets no pickup
                                                ' note.
                                                Dim subSubItem As New SubItemPadrao
                                                subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                                subSubItem.CodigoPDV = ""
                                                subSubItem.IndiceAgru = Chr(j)
                                                subSubItem.Quantidade = 1
                                                If mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False)) > 0 Then
                                                    subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                                End If
                                                subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                                subSubItem.IdVinculo = IdAgrupador
                                                subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                                subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)

                                                xsublist.Add(subSubItem)
                                            End If
                                        End If
                                        Entrou = False
                                    Next
                                End If
                            Next
                            vitem.ListaSubItens = xsublist
                        End If

                    ElseIf mCstr(p.ite_sku).ToUpper.IndexOf("O") >= 0 AndAlso TemNumeroESomenteLetraO(p.ite_sku) AndAlso RetornaSomenteNumero(mCstr(p.ite_sku)).Length > 0 Then


                        ' Second branch: the SKU contains the letter O and digits, as judged by
                        ' TemNumeroESomenteLetraO. The parent's code keeps only the SKU's digits,
                        ' and no catalogue lookup decides its quantity.
                        Dim xsublist = New List(Of SubItemPadrao)
                        j += 1
                        'Se não tiver perguntas ou se for cada resposta vira item
                        Dim FatorDivisao As Integer = 0
                        If Not p.perguntas Is Nothing Then
                        For Each pp In p.perguntas
                            If Not pp.respostas Is Nothing Then
                                For Each RespostaPergunta In pp.respostas
                                    If mCstr(RespostaPergunta.res_fatordivisao) = "2" Then
                                        FatorDivisao = 2
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "3" Then
                                        FatorDivisao = 3
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "4" Then
                                        FatorDivisao = 4
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "5" Then
                                        FatorDivisao = 5
                                        Exit For
                                    End If
                                Next
                            End If
                            If FatorDivisao > 0 Then Exit For
                        Next
                        End If

                        vitem.IndiceAgru = Chr(j)
                        vitem.CodigoPDV = RetornaSomenteNumero(mCstr(p.ite_sku))
                        ' Here the fraction comes only from the title prefix. No pizza, link or
                        ' highest-price flags are set on the parent, so the pass after the loop
                        ' never reprices this item.
                        If mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/2" Then
                            vitem.Quantidade = 0.5
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/3" Then
                            vitem.Quantidade = 0.333
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/4" Then
                            vitem.Quantidade = 0.25
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/5" Then
                            vitem.Quantidade = 0.2
                        Else
                            vitem.Quantidade = 1
                        End If
                        If mCdec(RetornaValorFormatado(p.ite_preco, False)) > 0 Then
                            vitem.PrecoUnitario = mCdec(RetornaValorFormatado(p.ite_preco, False))
                        End If
                        If vitem.PrecoUnitario > 0 Then
                            vitem.ValorTotal = vitem.PrecoUnitario * vitem.Quantidade
                        End If
                        vitem.IdVinculo = IdAgrupador
                        vitem.Nome = mCstr(p.ite_titulo)
                        vitem.Descricao = mCstr(p.ite_titulo)
                        If XEntrega.RETIRARBALCAO = "S" Then
                            vitem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                        End If
                        If Not p.perguntas Is Nothing Then
                            For Each pp In p.perguntas
                                If Not pp.respostas Is Nothing Then

                                    For Each RespostaPergunta In pp.respostas
                                        Dim TProdutoGramatura As New ProdutoTaltatix
                                        If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(RespostaPergunta.res_sku).Length > 0 Then
                                            TProdutoGramatura = TProdutoGramatura.RetornaProduto(RetornaSomenteNumero(RespostaPergunta.res_sku), 1, "", 0, "FORM1", Nothing, False, False)
                                        End If

                                        If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku)).Length > 0 AndAlso TProdutoGramatura.CODIGO > 0 Then 'Item Normal (Sem pergunta e não é uma letra O)
                                            Dim subSubItem As New SubItemPadrao
                                            If XEntrega.RETIRARBALCAO = "S" Then
                                                subSubItem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                                            End If
                                            subSubItem.CodigoPDV = RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku))
                                            subSubItem.IndiceAgru = Chr(j)
                                            ' Sub-items get fractional quantities from the divisor
                                            ' and the product's "PIZZAS" link, but EhPizza and
                                            ' CobrarPrecoDaMaior stay unset. Their prices are
                                            ' therefore final as computed here.
                                            If FatorDivisao = 2 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                subSubItem.Quantidade = 0.5
                                            ElseIf FatorDivisao = 3 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                subSubItem.Quantidade = 0.333
                                            ElseIf FatorDivisao = 4 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                subSubItem.Quantidade = 0.25
                                            ElseIf FatorDivisao = 5 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" Then
                                                subSubItem.Quantidade = 0.2
                                            Else
                                                subSubItem.Quantidade = 1
                                            End If

                                            subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                            subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                            subSubItem.IdVinculo = IdAgrupador
                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)
                                            xsublist.Add(subSubItem)
                                        Else
                                            Dim subSubItem As New SubItemPadrao
                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.CodigoPDV = ""
                                            subSubItem.IndiceAgru = Chr(j)
                                            subSubItem.Quantidade = 1
                                            If mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False)) > 0 Then
                                                subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                            End If
                                            subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                            subSubItem.IdVinculo = IdAgrupador

                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)
                                            xsublist.Add(subSubItem)
                                        End If
                                    Next
                                End If
                            Next
                            vitem.ListaSubItens = xsublist
                        End If
                    Else
                        ' Third branch: the SKU is neither purely numeric with a known product nor
                        ' of the letter-O kind. The parent gets no product code, and its price and
                        ' total are set explicitly, zero included.
                        Dim xsublist = New List(Of SubItemPadrao)
                        j += 1
                        'Se não tiver perguntas ou se for cada resposta vira item
                        Dim FatorDivisao As Integer = 0
                        If Not p.perguntas Is Nothing Then
                        For Each pp In p.perguntas
                            If Not pp.respostas Is Nothing Then
                                For Each RespostaPergunta In pp.respostas
                                    If mCstr(RespostaPergunta.res_fatordivisao) = "2" Then
                                        FatorDivisao = 2
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "3" Then
                                        FatorDivisao = 3
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "4" Then
                                        FatorDivisao = 4
                                        Exit For
                                    ElseIf mCstr(RespostaPergunta.res_fatordivisao) = "5" Then
                                        FatorDivisao = 5
                                        Exit For
                                    End If
                                Next
                            End If
                            If FatorDivisao > 0 Then Exit For
                        Next
                        End If

                        vitem.IndiceAgru = Chr(j)
                        ' The empty code marks this parent as having no product. The pass after
                        ' the loop uses that to test whether the sub-items already carry the
                        ' amount.
                        vitem.CodigoPDV = ""
                        If mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/2" Then
                            vitem.Quantidade = 0.5
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/3" Then
                            vitem.Quantidade = 0.333
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/4" Then
                            vitem.Quantidade = 0.25
                        ElseIf mid(mCstr(p.ite_titulo).Trim(), 1, 3) = "1/5" Then
                            vitem.Quantidade = 0.2
                        Else
                            vitem.Quantidade = 1
                        End If
                        If mCdec(RetornaValorFormatado(p.ite_preco, False)) > 0 Then
                            vitem.PrecoUnitario = mCdec(RetornaValorFormatado(p.ite_preco, False))
                        Else
                            ' Zero is written explicitly so a zero or negative line price never
                            ' leaves another value behind.
                            vitem.PrecoUnitario = 0
                        End If
                        If vitem.PrecoUnitario > 0 Then
                            vitem.ValorTotal = vitem.PrecoUnitario * vitem.Quantidade
                        Else
                            vitem.ValorTotal = 0
                        End If
                        vitem.IdVinculo = IdAgrupador
                        vitem.Nome = mCstr(p.ite_titulo)
                        vitem.Descricao = mCstr(p.ite_titulo)
                        If XEntrega.RETIRARBALCAO = "S" Then
                            vitem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                        End If
                        If Not p.perguntas Is Nothing Then
                            For Each pp In p.perguntas
                                If Not pp.respostas Is Nothing Then

                                    For Each RespostaPergunta In pp.respostas
                                        Dim TProdutoGramatura As New ProdutoTaltatix
                                        If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(RespostaPergunta.res_sku).Length > 0 Then
                                            TProdutoGramatura = TProdutoGramatura.RetornaProduto(RetornaSomenteNumero(RespostaPergunta.res_sku), 1, "", 0, "FORM1", Nothing, False, False)
                                        End If

                                        If TemNumeroESomenteNumero(mCstr(RespostaPergunta.res_sku).Trim()) = True AndAlso RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku)).Length > 0 AndAlso TProdutoGramatura.CODIGO > 0 Then 'Item Normal (Sem pergunta e não é uma letra O)
                                            Dim subSubItem As New SubItemPadrao
                                            If XEntrega.RETIRARBALCAO = "S" Then
                                                subSubItem.Obs = "Vem Buscar" 'Para Aparecer na Cozinha
                                            End If
                                            subSubItem.CodigoPDV = RetornaSomenteNumero(mCstr(RespostaPergunta.res_sku))
                                            subSubItem.IndiceAgru = Chr(j)
                                            ' In this branch the answer's own divisor must also
                                            ' match FatorDivisao, and Vinculo is not set on the sub-item.
                                            If FatorDivisao = 2 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" And mCstr(RespostaPergunta.res_fatordivisao) = "2" Then
                                                subSubItem.Quantidade = 0.5
                                                subSubItem.EhPizza = True
                                                If pp.per_mediaponderada = False Then
                                                    subSubItem.CobrarPrecoDaMaior = True
                                                End If
                                            ElseIf FatorDivisao = 3 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" And mCstr(RespostaPergunta.res_fatordivisao) = "3" Then
                                                subSubItem.Quantidade = 0.333
                                                subSubItem.EhPizza = True
                                                If pp.per_mediaponderada = False Then
                                                    subSubItem.CobrarPrecoDaMaior = True
                                                End If
                                            ElseIf FatorDivisao = 4 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" And mCstr(RespostaPergunta.res_fatordivisao) = "4" Then
                                                subSubItem.Quantidade = 0.25
                                                subSubItem.EhPizza = True
                                                If pp.per_mediaponderada = False Then
                                                    subSubItem.CobrarPrecoDaMaior = True
                                                End If
                                            ElseIf FatorDivisao = 5 And TProdutoGramatura.Vinculo.Trim.ToUpper = "PIZZAS" And mCstr(RespostaPergunta.res_fatordivisao) = "5" Then
                                                subSubItem.Quantidade = 0.2
                                                subSubItem.EhPizza = True
                                                If pp.per_mediaponderada = False Then
                                                    subSubItem.CobrarPrecoDaMaior = True
                                                End If
                                            Else
                                                subSubItem.Quantidade = 1
                                            End If

                                            ' As in the first branch, the answer's price is taken
                                            ' as given and the total follows the fraction. 40.00
                                            ' at a divisor of 2 gives 20.00.
                                            subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                            subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                            subSubItem.IdVinculo = IdAgrupador
                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)
                                            xsublist.Add(subSubItem)
                                        Else
                                            Dim subSubItem As New SubItemPadrao
                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.CodigoPDV = ""
                                            subSubItem.IndiceAgru = Chr(j)
                                            subSubItem.Quantidade = 1
                                            If mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False)) > 0 Then
                                                subSubItem.PrecoUnitario = mCdec(RetornaValorFormatado(RespostaPergunta.res_preco, False))
                                            End If
                                            subSubItem.ValorTotal = subSubItem.PrecoUnitario * subSubItem.Quantidade
                                            subSubItem.IdVinculo = IdAgrupador

                                            subSubItem.Nome = mCstr(RespostaPergunta.res_titulo)
                                            subSubItem.Descricao = mCstr(RespostaPergunta.res_titulo)
                                            xsublist.Add(subSubItem)
                                        End If
                                    Next
                                End If
                            Next
                            vitem.ListaSubItens = xsublist

                        End If
                    End If
                    ' Items whose line has no questions never get a sub-item list. An empty one is
                    ' set so the LINQ queries in the pass below can run on every item.
                    If vitem.ListaSubItens Is Nothing Then vitem.ListaSubItens = New List(Of SubItemPadrao)
                    ' One entry is added per unit, after whichever branch built it, so
                    ' xListaAgrupa holds units in order-line order.
                    xListaAgrupa.Add(vitem)
                Next
            Next
            For Each vitemp In xListaAgrupa
                ' The highest-price pass applies only when the parent or any sub-item is a pizza
                ' and the parent or any sub-item asks for the highest price.
                If vitemp.EhPizza Or vitemp.ListaSubItens.Where(Function(e) e.EhPizza).ToList.Count > 0 Then
                    If (vitemp.CobrarPrecoDaMaior Or vitemp.ListaSubItens.Where(Function(e) e.CobrarPrecoDaMaior).ToList.Count > 0) Then
                        Dim PTemp = vitemp.PrecoUnitario
                        Dim PIncluido As Double = 0
                        If Not vitemp.ListaSubItens Is Nothing AndAlso vitemp.ListaSubItens.Count > 0 Then
                            ' Only sub-items that are both pizza fractions and highest-price
                            ' flagged take part in choosing the price.
                            Dim Xtemp = vitemp.ListaSubItens.Where(Function(e) e.EhPizza And e.CobrarPrecoDaMaior)

                            If Not Xtemp Is Nothing AndAlso Xtemp.Count > 0 Then
                                PIncluido = mCdec(Xtemp.OrderByDescending(Function(e) e.PrecoUnitario)(0).PrecoUnitario)
                            End If
                        End If

                        ' The unit price becomes the larger of the parent's price and the dearest
                        ' flagged fraction. Suppose a half-and-half parent has 40.00 from its
                        ' first answer and a flagged half at 50.00. The price is then 50.00, and
                        ' the parent total becomes 50.00 × 0.5 = 25.00.
                        Dim xPre = IIf(PTemp >= PIncluido, PTemp, PIncluido)
                        vitemp.PrecoUnitario = xPre
                        vitemp.ValorTotal = (vitemp.PrecoUnitario * vitemp.Quantidade)
                        For Each vitempsub In vitemp.ListaSubItens
                            ' Only true fractions (0 < quantity < 1) are raised to the chosen
                            ' price, so whole-unit pizza answers keep their own price. Continuing
                            ' the example, the half at 50.00 totals 25.00, and the pizza sums to
                            ' 50.00.
                            If vitempsub.EhPizza And vitempsub.CobrarPrecoDaMaior And vitempsub.Quantidade > 0 And vitempsub.Quantidade < 1 Then
                                vitempsub.PrecoUnitario = xPre
                                vitempsub.ValorTotal = vitempsub.PrecoUnitario * vitempsub.Quantidade
                            End If
                        Next
                    End If
                End If
                Dim TProduto As New ProdutoTaltatix
                ' ValSub adds only the sub-item totals above zero, so answers with no price or a
                ' negative price do not count.
                Dim ValSub = vitemp.ListaSubItens.Where(Function(e) mCdec(e.ValorTotal) > 0).Sum(Function(x) x.ValorTotal)

                ' The item has no product when its code is not purely numeric or when the
                ' catalogue lookup returns code 0. The If operator keeps non-numeric codes from
                ' being looked up at all.
                Dim YNaoTemCod = Not TemNumeroESomenteNumero(vitemp.CodigoPDV) Or If(TemNumeroESomenteNumero(vitemp.CodigoPDV), TProduto.RetornaProduto(vitemp.CodigoPDV, 1, "", 0, "", Nothing, False, False).CODIGO = 0, False)

                ' For a line without a product that has its own total and priced sub-items that
                ' make up that total (within 2%), the test below zeroes the parent. The amount is
                ' then carried by the sub-items; otherwise the parent keeps its own amount.
                If (YNaoTemCod) And vitemp.ValorTotal > 0 And ValSub > 0 Then
                    ' The tolerance is 2% of the parent total. Parent 30.00 with sub-items 10.00 +
                    ' 19.50 = 29.50 differs by 0.50 ≤ 0.60, so the parent is zeroed. Sub-items
                    ' totalling 25.00 differ by 5.00, and the parent keeps its amount.
                    If Math.Abs(vitemp.ValorTotal - mCdec(ValSub)) <= (vitemp.ValorTotal * 2 / 100) Then
                        vitemp.PrecoUnitario = 0
                        vitemp.ValorTotal = 0
                    End If
                End If
            Next

            ' This instance serves only as the receiver of the two list calls below; it is not
            ' added to the list.
            Dim item As New ItemPadrao
            'Alinhar Itens

            item.AlinhaRegistrosItensPadrao(xListaAgrupa, "", True)
            ' Record generation runs after the alignment call on the same list, so it sees the
            ' items as that call left them. The result replaces the caller's TMoventra.
            TMoventra = item.GeraRegistrosMoventra(xListaAgrupa, XEntrega.CLIENTE, True)
        Catch ex As Exception
            ' Any failure is rethrown unchanged. By then XEntrega may be partly filled and a new
            ' customer may already have been inserted, so callers must not treat the ByRef values
            ' as complete.
            Throw
        End Try
    End Function


End Class
End Namespace
