' Translates one PediZap order (pedido) into the delivery header passed in as XEntrega and appends
' its item lines as MovEntra records to TMoventra, changing both arguments in place. The header is
' filled first: customer and contact data, dd/mm/yyyy dates, totals, the payment code from
' PegaCodigoFinalizadora, and the client code found or inserted through Clientes. The items then
' go through four passes over XPedido.itens.item in a fixed order: split each item's price over
' its catalogued extras, fold child items (parent_id > 0) into their parent's extras, emit
' MovEntra lines per top-level item, and finally letter every line in TMoventra into INDICEAGRU
' groups. Each pass relies on fields the earlier ones wrote (ext.price, Excluir, IdVinculo,
' vinculo), so reordering them changes prices, notes and grouping.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms


Namespace PediZap
    ''' <summary>
    ''' Holds the PediZap conversion routine and keeps no fields of its own; the routine stamps
    ''' records with Operador, NomeOperador and VMaquina, which come from outside the class.
    ''' </summary>
    Public Class Funcoes


        ''' <summary>
        ''' Results reach the caller only through XEntrega and TMoventra. TMoventra is not cleared
        ''' first, so lines already in it are kept and are regrouped by the last pass. An exception
        ''' anywhere ends the conversion without reaching the caller, leaving XEntrega and TMoventra
        ''' with whatever was set up to that point.
        ''' </summary>
        Public Function RetornaEntregaPediZap(XPedido As pedido, XEntrega As Entrega, TMoventra As List(Of MovEntra))
            Try

                ' Fixed markers for every order from this platform: origin "I", platform name, an
                ' empty delivery type, and the PediZap order id as the delivery number.
                XEntrega.Aplicacao = "I"
                XEntrega.Plataforma = "PediZap"
                XEntrega.TipoDelivery = ""
                XEntrega.NumeroPedidoDelivery = XPedido.id
                XEntrega.BAIRRO = mCstr(XPedido.end_entrega_bairro)

                XEntrega.BAIXA = "N"

                ' Customer fields come only from XPedido.cadastro; when it is Nothing, CELULAR,
                ' cpf, FONE and the names keep whatever XEntrega already held, and only the
                ' integration id is set.
                If Not XPedido.cadastro Is Nothing Then
                    XEntrega.CELULAR = mCstr(XPedido.cadastro.celular)
                    XEntrega.IdClienteIntegracao = mCstr(XPedido.cadastro.id)
                    XEntrega.cpf = mCstr(XPedido.cadastro.cpfcnpj).Trim

                    ' FONE prefers the landline: with fone "3333-4444" and fone_ddd "11" it
                    ' becomes "11 3333-4444". When fone is blank or whitespace it falls back to
                    ' the celular value, with no DDD added.
                    If mCstr(XPedido.cadastro.fone).Trim.Length > 0 Then
                        XEntrega.FONE = mCstr(XPedido.cadastro.fone_ddd) & " " & mCstr(XPedido.cadastro.fone)
                    Else
                        XEntrega.FONE = mCstr(XPedido.cadastro.celular)
                    End If

                    XEntrega.NOMCLIENTE = mCstr(XPedido.cadastro.nome)
                    XEntrega.Nome = mCstr(XPedido.cadastro.nome)
                Else
                    ' The fixed id 99999999 is used without cadastro, so every such order looks up
                    ' the same client record in the lookup further down, and inserts it on first
                    ' use.
                    XEntrega.IdClienteIntegracao = "99999999"
                End If



                XEntrega.Cidade = mCstr(XPedido.end_entrega_cidade)

                ' The CPF/CNPJ is kept only if CONSISTECPFCNPJ accepts it. The second flag is True
                ' when RetornaSomenteNumero of the value has 11 characters, and the third when it
                ' has 14, so a value of any other length is checked with both flags False. A
                ' rejected value becomes an empty string, which later goes into a new client's
                ' CPF.
                If XEntrega.cpf.Length > 0 Then
                    If Not CONSISTECPFCNPJ(XEntrega.cpf, IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 11, True, False), IIf(Len(RetornaSomenteNumero(XEntrega.cpf)) = 14, True, False)) Then
                        XEntrega.cpf = ""
                    End If
                End If

                ' Rearranges characters of created by position, with no parsing: characters 9-10,
                ' then 6-7, then 1-4. A created text laid out as yyyy-mm-dd... becomes dd/mm/yyyy,
                ' and any other layout yields a scrambled date.
                XEntrega.DATAC = Mid(XPedido.created, 9, 2) & "/" & Mid(XPedido.created, 6, 2) & "/" & Mid(XPedido.created, 1, 4)

                ' DATAENTREGA uses the scheduled data when it is non-blank and falls back to
                ' created otherwise. Both go through mCdate and then the same character slicing,
                ' so the result is dd/mm/yyyy only when the text of mCdate's result starts with
                ' yyyy-mm-dd.
                If mCstr(XPedido.data).Trim.Length > 0 Then
                    XEntrega.DATAENTREGA = Mid(mCdate(XPedido.data), 9, 2) & "/" & Mid(mCdate(XPedido.data), 6, 2) & "/" & Mid(mCdate(XPedido.data), 1, 4)
                Else
                    XEntrega.DATAENTREGA = Mid(mCdate(XPedido.created), 9, 2) & "/" & Mid(mCdate(XPedido.created), 6, 2) & "/" & Mid(mCdate(XPedido.created), 1, 4)
                End If

                XEntrega.EMPRESA = "W"
                XEntrega.Endereco = mCstr(XPedido.end_entrega_endereco) + ", " + mCstr(XPedido.end_entrega_numero)
                XEntrega.Complement = mCstr(XPedido.end_entrega_complemento)
                XEntrega.Reference = mCstr(XPedido.end_entrega_referencia)
                XEntrega.Expedido = "N"
                XEntrega.FIADO = "N"
                XEntrega.formacliente = ""
                XEntrega.FUNCIONAP = ""
                XEntrega.FUNCIONARI = Operador
                ' HORA is the machine clock at conversion time, not the order time:
                ' TimeOfDay.ToString gives hh:mm:ss..., and its first five characters keep hh:mm.
                XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                XEntrega.IdCartaoTicket = ""
                XEntrega.IMPRESSO = "N"
                XEntrega.KM = 0
                ' FORMA, FORMACARTAO and aberto are handed to PegaCodigoFinalizadora below and
                ' read after it, so any value the call gives them is what the payment fields use.
                Dim FORMA = ""
                Dim FORMACARTAO = ""
                Dim aberto = False
                XEntrega.OBS = mCstr(XPedido.observacao)

                XEntrega.PorcentTaxa = 0
                ' The comparison is upper-cased, so any casing of retirar_loja marks a pickup.
                ' RETIRARBALCAO "S" is also what later adds Vem Buscar to the item lines built
                ' from extras.
                If mCstr(XPedido.entrega_metodo).ToUpper <> "RETIRAR_LOJA" Then
                    XEntrega.RETIRARBALCAO = "N"
                Else
                    XEntrega.RETIRARBALCAO = "S"
                    XEntrega.OBS = XEntrega.OBS & "\Vem Buscar"
                End If
                XEntrega.SitCancela = ""
                ' Money strings from the order pass through RetornaValorFormatado and then mCdec
                ' before being stored. TROCO and TOTAL read here decide which amount is padded
                ' into FORMA below.
                XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XPedido.subtotal))
                XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.entrega_valor))
                XEntrega.TIPO = "0"

                XEntrega.DESCONTO = mCdec(RetornaValorFormatado(XPedido.desconto))
                XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.total))

                XEntrega.TROCO = mCdec(RetornaValorFormatado(XPedido.pagto_troco))

                ' The payment text is metododesc and bandeira joined by a space and trimmed, so a
                ' missing bandeira leaves no trailing space. The total is converted separately:
                ' commas are dropped and the dot becomes a comma before CDbl, so "1,234.50" turns
                ' into "1234,50". CDbl reads that as 1234.5 only under a culture whose decimal
                ' separator is the comma.
                FORMA = PegaCodigoFinalizadora((mCstr(XPedido.pagto_metododesc) & " " & mCstr(XPedido.pagto_bandeira)).Trim, FORMACARTAO, "PediZap", CDbl(XPedido.total.Replace(",", "").Replace(".", ",")), 0, aberto, "", "")
                ' Orders with pago "Y" are marked paid outright; otherwise the payment situation
                ' follows aberto as it stands after the call above.
                If XPedido.pago = "Y" Then
                    XEntrega.SITUACAOPGTO = "S"
                Else
                    XEntrega.SITUACAOPGTO = IIf(aberto, "S", "N")
                End If

                ' FORMA is the payment code followed by an amount right-aligned in 8 characters:
                ' Right keeps the last 8 of six spaces plus the formatted number. With change due,
                ' the change is shown, e.g. TROCO 50 formatted as "50,00" gives "   50,00".
                ' Otherwise the total is shown trimmed and without digit grouping, e.g. 1234.5
                ' gives " 1234,50". An amount longer than 8 characters loses its leftmost digits.
                ' When TROCO and TOTAL are both zero or less, FORMA and FORMACARTAO are left
                ' untouched.
                If XEntrega.TROCO > 0 Then
                    XEntrega.FORMA = FORMA & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Space(6) & Microsoft.VisualBasic.FormatNumber(XEntrega.TROCO, 2, Microsoft.VisualBasic.TriState.UseDefault,
                                Microsoft.VisualBasic.TriState.UseDefault, Microsoft.VisualBasic.TriState.UseDefault), 8)
                    ' Appends to the FORMACARTAO already in XEntrega instead of replacing it, so
                    ' any earlier value stays in front.
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & FORMACARTAO
                ElseIf XEntrega.TOTAL > 0 Then
                    XEntrega.FORMA = FORMA & Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Space(6) & Microsoft.VisualBasic.Trim(Microsoft.VisualBasic.FormatNumber(XEntrega.TOTAL, 2, Microsoft.VisualBasic.TriState.UseDefault,
                             Microsoft.VisualBasic.TriState.UseDefault, Microsoft.VisualBasic.TriState.False)), 8)
                    XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & FORMACARTAO
                End If

                ' The client is searched only by the integration id, with every other filter
                ' passed as zero or empty. A CODIGO of 0 (through mCint) means not found, and a
                ' new client is built from the order's address and contact data.
                Dim CLI As Clientes = New Clientes
                CLI = CLI.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", XEntrega.IdClienteIntegracao)


                If mCint(CLI.CODIGO) = 0 Then
                    CLI.BAIRRO = XEntrega.BAIRRO
                    CLI.CELULAR = XEntrega.CELULAR
                    CLI.CEP = mCstr(XPedido.end_entrega_cep)
                    CLI.CIDADE = XEntrega.Cidade
                    CLI.CPF = XEntrega.cpf

                    If Not XPedido.cadastro Is Nothing Then
                        CLI.EMAIL = mCstr(XPedido.cadastro.email)
                    End If


                    ' ENDER already holds "street, number", so NUMERO is left empty. ENDERENT
                    ' appends " - " and the complement even when the complement is empty.
                    CLI.ENDER = XEntrega.Endereco
                    CLI.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                    CLI.NUMERO = ""
                    CLI.ESTADO = mCstr(XPedido.end_entrega_uf)
                    CLI.FIDELIZACAO = 0
                    CLI.FIDELIZADO = "N"
                    CLI.IdClientePediZap = XEntrega.IdClienteIntegracao

                    CLI.FONE = XEntrega.FONE
                    CLI.NOME = XEntrega.NOMCLIENTE
                    CLI.OBSCLI = mCstr(XPedido.end_entrega_descricao)
                    CLI.RG = ""
                    CLI.SITUACAO = "A"
                    ' The new code is used only when InsereCliente returns a positive value;
                    ' otherwise XEntrega.CLIENTE keeps what it held before, and every item line
                    ' below copies that value.
                    Dim CLI_Codigo = CLI.InsereCliente(CLI, 0, 0, 0, "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "", "", "")
                    If CLI_Codigo > 0 Then
                        XEntrega.CLIENTE = CLI_Codigo
                    End If
                Else
                    ' For a known client, the stored CPF replaces the one validated from the
                    ' order, even when the stored one is empty.
                    XEntrega.CLIENTE = CLI.CODIGO
                    XEntrega.cpf = CLI.CPF
                End If

                ' Per-order counters. IND numbers the top-level items, and IndicePAI is the
                ' character code of the first grouping letter (Chr(65) is "A"). SEQSUBITENS,
                ' PORCENTPIZZAS and QuantidadeSabores are reset for each item in the line-building
                ' pass.
                Dim IND As Integer = 0
                Dim IndicePAI As Integer = 65
                Dim SEQSUBITENS As Integer = 0
                Dim SOMQUANT As Double = 0
                Dim SEQMOV As Integer = 0


                Dim NUMCONTPIZZA As Integer = 0
                Dim PORCENTPIZZAS As Double = 0
                Dim QuantidadeSabores As Integer = 0

                Dim LISTSEQ As List(Of String) = New List(Of String)

                ' First pass. For each item, it counts the extras whose product_code passes
                ' TemNumeroESomenteNumero and resolves to a product (RetornaProduto with "FORM1"
                ' giving CODIGO > 0). If any match, the item price is split evenly over them and
                ' every other extra's price becomes "0". For example, an item priced 60 with two
                ' matching extras and one unmatched extra gives 30, 30 and 0. If none match, the
                ' extra prices stay as sent.
                If Not XPedido.itens.item Is Nothing Then
                    For Each item In XPedido.itens.item
                        NUMCONTPIZZA = 0
                        If Not item.extras Is Nothing Then
                            For Each ext In item.extras
                                Dim PDT As ProdutoTaltatix = New ProdutoTaltatix

                                If TemNumeroESomenteNumero(ext.product_code) Then
                                    If RetornaSomenteNumero(ext.product_code).Length > 0 Then
                                        PDT = PDT.RetornaProduto(RetornaSomenteNumero(ext.product_code), 1, "", 0, "FORM1")
                                    End If
                                End If


                                If TemNumeroESomenteNumero(ext.product_code) Then
                                    If RetornaSomenteNumero(ext.product_code).Length > 0 AndAlso PDT.CODIGO > 0 Then
                                        NUMCONTPIZZA += 1
                                    End If
                                End If

                            Next
                            If NUMCONTPIZZA > 0 Then
                                ' The lookup is repeated here because the counting loop keeps only
                                ' the count, not the products. Both loops must apply the same
                                ' test, or the shares will not add back up to the item price.
                                For Each ext In item.extras

                                    Dim PDT As ProdutoTaltatix = New ProdutoTaltatix

                                    If TemNumeroESomenteNumero(ext.product_code) Then
                                        If RetornaSomenteNumero(ext.product_code).Length > 0 Then
                                            PDT = PDT.RetornaProduto(RetornaSomenteNumero(ext.product_code), 1, "", 0, "FORM1")
                                        End If
                                    End If


                                    If TemNumeroESomenteNumero(ext.product_code) AndAlso RetornaSomenteNumero(ext.product_code).Length > 0 AndAlso PDT.CODIGO > 0 Then
                                        ext.price = mCdec(RetornaValorFormatado(item.price)) / NUMCONTPIZZA
                                    Else
                                        ext.price = "0"
                                    End If

                                Next
                            End If

                        End If

                    Next
                End If

                ' Second pass. Each child item (parent_id > 0) is copied as a new extra, with
                ' code, name and quantity but no price, onto every item whose id equals its
                ' parent_id. The child is then marked Excluir so the line pass skips it. Because
                ' this runs after the pricing pass, these copied extras were not part of the
                ' split. A child whose parent is not in the list is still marked Excluir and
                ' yields no line of its own.
                For Each item In XPedido.itens.item
                    If mCint(item.parent_id) > 0 Then
                        Dim EXT As extras = New extras
                        EXT.product_code = item.product_code
                        EXT.product_name = item.product_name
                        EXT.quantity = item.quantity

                        For Each item2 In XPedido.itens.item
                            If item2.id = item.parent_id Then
                                ' A parent with no extras gets a new list first, so Add never runs
                                ' on Nothing.
                                If item2.extras Is Nothing Then
                                    item2.extras = New List(Of extras)
                                    item2.extras.Add(EXT)
                                Else
                                    item2.extras.Add(EXT)
                                End If
                            End If
                        Next
                        item.Excluir = True
                    End If

                Next

                ' obs is shared across all items and is rebuilt at the start of each branch that
                ' uses it.
                Dim obs As String = ""
                ' Third pass, over top-level items only. IND counts from 1 over the items kept and
                ' is written as IdVinculo to the item and all its extras. Each MovEntra carries it
                ' as idvinculo, which ties lines back to their order item.
                For Each itm In XPedido.itens.item
                    If Not itm.Excluir And mCint(itm.parent_id) = 0 Then
                        IND += 1

                        SOMQUANT = 0
                        SEQSUBITENS = 0
                        PORCENTPIZZAS = 0
                        QuantidadeSabores = 0
                        itm.IdVinculo = IND
                        If Not itm.extras Is Nothing Then
                            ' Counts pizza flavours. An extra counts when RetornaSomenteNumero of
                            ' its code is non-empty and the product found has Vinculo "PIZZAS" in
                            ' any casing. The extra is then tagged vinculo "PIZZAS", which the
                            ' fraction logic below checks. Unlike the first pass, the code is not
                            ' tested with TemNumeroESomenteNumero here.
                            For Each ext In itm.extras
                                ext.IdVinculo = IND

                                Dim PDT As ProdutoTaltatix = New ProdutoTaltatix
                                If RetornaSomenteNumero(ext.product_code).Length > 0 Then
                                    PDT = PDT.RetornaProduto(RetornaSomenteNumero(ext.product_code), 1, "", 0, "FORM1")
                                End If

                                If RetornaSomenteNumero(ext.product_code).Length > 0 AndAlso PDT.CODIGO > 0 Then
                                    If PDT.Vinculo.ToUpper = "PIZZAS" Then
                                        QuantidadeSabores += 1
                                        ext.vinculo = "PIZZAS"
                                    End If
                                End If
                            Next
                        End If

                        ' For 1 to 6 flavours, PORCENTPIZZAS is one over the flavour count,
                        ' rounded to three places. With 0 flavours, or more than 6, it stays 0,
                        ' which sends flavour lines to the branch without the PIZZAS test.
                        If QuantidadeSabores = 1 Then
                            PORCENTPIZZAS = 1
                        ElseIf QuantidadeSabores = 2 Then
                            PORCENTPIZZAS = 0.5
                        ElseIf QuantidadeSabores = 3 Then
                            PORCENTPIZZAS = 0.333
                        ElseIf QuantidadeSabores = 4 Then
                            PORCENTPIZZAS = 0.25
                        ElseIf QuantidadeSabores = 5 Then
                            PORCENTPIZZAS = 0.2
                        ElseIf QuantidadeSabores = 6 Then
                            PORCENTPIZZAS = 0.167
                        End If

                        ' The item's own product is looked up with an empty last argument instead
                        ' of "FORM1". PROD stays a new, empty ProdutoTaltatix when
                        ' RetornaSomenteNumero of the code is empty, and its CODIGO decides the
                        ' branch below.
                        Dim PROD As ProdutoTaltatix = New ProdutoTaltatix
                        If RetornaSomenteNumero(itm.product_code).Length > 0 Then
                            PROD = PROD.RetornaProduto(RetornaSomenteNumero(itm.product_code), 1, "", 0, "")
                        End If

                        ' An item becomes a single line only when its product is found and it has
                        ' no pizza flavours. The note gathers, separated by backslashes, the
                        ' item's complement, then the name and complement of each child item
                        ' pointing at this item, then each extra's name once per unit of its
                        ' quantity. That quantity is rounded to an Integer for the loop: 2 lists
                        ' the name twice, and 0 lists it not at all.
                        If PROD.CODIGO > 0 And QuantidadeSabores = 0 Then

                            If (mCstr(itm.complemento).Trim.Length > 0) Then
                                obs = mCstr(itm.complemento) & "\"
                            Else
                                obs = ""
                            End If

                            For Each itm2 In XPedido.itens.item
                                If mCstr(itm2.parent_id) = mCstr(itm.id) Then
                                    If mCstr(itm2.product_name).Trim.Length > 0 Then
                                        obs += itm2.product_name & "\" & mCstr(itm2.complemento) & "\"
                                    End If
                                End If
                            Next

                            If Not itm.extras Is Nothing Then
                                For Each ext In itm.extras
                                    If mCstr(ext.product_name).Trim.Length > 0 Then
                                        For i As Integer = 1 To mCdec(ext.quantity)
                                            obs += ext.product_name & "\"
                                        Next

                                    End If
                                Next
                            End If


                            ' The single line always gets NUMERO 1, because SEQSUBITENS was reset
                            ' to 0 for this item. Price and quantity are the item's own, and OBS
                            ' is the gathered note, a "/", and then the item's obs.
                            SEQSUBITENS += 1
                            LISTSEQ.Add(SEQSUBITENS)
                            Dim ITEMOV As MovEntra = New MovEntra
                            ITEMOV.idvinculo = itm.IdVinculo
                            ITEMOV.NUMERO = SEQSUBITENS
                            ITEMOV.VALOR = mCdec(RetornaValorFormatado(itm.price))
                            ITEMOV.VALORREAL = mCdec(RetornaValorFormatado(itm.price))
                            ITEMOV.PRODUTO = PROD.CODIGO
                            ITEMOV.QUANT = mCdec(itm.quantity)
                            ITEMOV.Aplicacao = "I"
                            ITEMOV.CLIENTE = XEntrega.CLIENTE
                            ITEMOV.DATAC = XEntrega.DATAC
                            ITEMOV.EMPRESA = "1"
                            ITEMOV.FUNCIONAR = Operador
                            ITEMOV.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)

                            ITEMOV.NomeVended = NomeOperador
                            ITEMOV.OBS = obs & "/" & mCstr(itm.obs)
                            ITEMOV.PROCESSADO = "N"
                            ITEMOV.CANCELA = ""
                            ITEMOV.CODOBS = ""
                            ITEMOV.COMBO = ""
                            ' Kitchen and printer routing comes from the product record, while
                            ' every print flag starts as "X".
                            ITEMOV.COZA = mCstr(PROD.COZINHA)
                            ITEMOV.COZB = mCstr(PROD.COZINHE)
                            ITEMOV.DEPART = mCstr(PROD.DEPART)
                            ITEMOV.FISCAL = mCstr(PROD.FISCAL)
                            ITEMOV.GRUPO = ""
                            ITEMOV.IMPRA = mCstr(PROD.IMPRESSO)
                            ITEMOV.IMPRB = mCstr(PROD.IMPRESSE)
                            ITEMOV.IMPRESSE = "X"
                            ITEMOV.IMPRESSO = "X"
                            ITEMOV.impresseWinVideo = "X"
                            ITEMOV.impressoWinVideo = "X"
                            ITEMOV.MAIOR = PROD.Maior
                            ITEMOV.MAQUINO = VMaquina

                            ITEMOV.NOMEPROD = mCstr(PROD.NOME)
                            ITEMOV.TIPO = "0"
                            ITEMOV.WINVIDEO = ""
                            ITEMOV.DESCRITIVO = itm.description

                            ' The INDICEAGRU copied here is overwritten by the final grouping
                            ' pass, like that of every other line in TMoventra.
                            ITEMOV.INDICEAGRU = itm.IndiceAgru
                            SOMQUANT += ITEMOV.QUANT
                            TMoventra.Add(ITEMOV)
                            If SOMQUANT >= 0.96 Then
                                SOMQUANT = 0
                            End If
                        ElseIf Not itm.extras Is Nothing Then

                            ' Flavour path. The note starts with the item's obs and then adds the
                            ' names of extras for which RetornaSomenteNumero of the code is empty,
                            ' so those extras travel as text on every line of the item.
                            If QuantidadeSabores > 0 Then
                                obs = itm.obs & "\"


                                For Each Dis In itm.extras
                                    If RetornaSomenteNumero(Dis.product_code).Length = 0 Then
                                        obs += Dis.product_name & "\"
                                    End If
                                Next

                                ' Each extra is emitted once per unit of the item quantity, so an
                                ' item of quantity 2 with two flavours yields four lines. Extras
                                ' whose product is not found produce nothing.
                                For Each ext In itm.extras
                                    For i As Decimal = 1 To mCdec(itm.quantity)
                                        Dim PDT As ProdutoTaltatix = New ProdutoTaltatix
                                        If RetornaSomenteNumero(ext.product_code).Length > 0 Then
                                            PDT = PDT.RetornaProduto(RetornaSomenteNumero(ext.product_code), 1, "", 0, "")
                                        End If

                                        If PDT.CODIGO > 0 Then

                                            Dim ITEMOV As MovEntra = New MovEntra
                                            ITEMOV.idvinculo = ext.IdVinculo
                                            ' NUMERO takes SEQSUBITENS before it is incremented,
                                            ' so the first fractional line of an item is numbered
                                            ' 0. A line that does not advance the counter shares
                                            ' its number with the line after it.
                                            ITEMOV.NUMERO = SEQSUBITENS
                                            ITEMOV.PRODUTO = PDT.CODIGO
                                            ITEMOV.MAIOR = PDT.Maior
                                            ' The extra's own quantity is the default. It is
                                            ' replaced below when the first five characters of the
                                            ' extra's name, passed through
                                            ' RetornaSomenteNumeroeBarra, give a fraction.
                                            ITEMOV.QUANT = mCdec(RetornaValorFormatado(ext.quantity))

                                            If PORCENTPIZZAS > 0 Then
                                                If mCstr(ext.vinculo) = "PIZZAS" Then
                                                    ' Fractions map to fixed quantities: 1/2 to 0.5, 1/4
                                                    ' to 0.25 and 1/5 to 0.2. 1/3 maps to 0.334 while
                                                    ' the counter is still 0 for the item and to 0.333
                                                    ' after that, so three thirds add up to exactly
                                                    ' 1.000.
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Or
                                    RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then

                                                        If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Then
                                                            ITEMOV.QUANT = 0.5
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Then
                                                            If SEQSUBITENS = 0 Then
                                                                ITEMOV.QUANT = 0.334
                                                            Else
                                                                ITEMOV.QUANT = 0.333
                                                            End If

                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Then
                                                            ITEMOV.QUANT = 0.25
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then
                                                            ITEMOV.QUANT = 0.2
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "3/4" Then
                                                            ITEMOV.QUANT = 0.75

                                                        End If
                                                        ' A flavour's VALOR is the whole-pizza price: the
                                                        ' share from the first pass divided by the fraction.
                                                        ' For example, a 30 share on a half gives 60, so
                                                        ' VALOR times QUANT returns 30. A zero quantity
                                                        ' keeps the share undivided, so no division by zero
                                                        ' happens.
                                                        If ITEMOV.QUANT > 0 Then
                                                            ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price)) / ITEMOV.QUANT
                                                        Else
                                                            ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                        End If
                                                        ITEMOV.VALORREAL = ITEMOV.VALOR
                                                        SEQSUBITENS += 1
                                                    Else
                                                        ' A PIZZAS flavour without a fraction in its name
                                                        ' keeps its price and quantity as sent and does not
                                                        ' advance SEQSUBITENS.
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                        ITEMOV.VALORREAL = ITEMOV.VALOR
                                                    End If
                                                Else
                                                    ' A non-flavour extra on a pizza item can still get
                                                    ' a fractional quantity from its name, but its price
                                                    ' is kept undivided, unlike the flavour lines. The
                                                    ' counter advances for every such extra, whether it
                                                    ' is fractional or not.
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Or
                                    RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then

                                                        If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Then
                                                            ITEMOV.QUANT = 0.5
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Then
                                                            If SEQSUBITENS = 0 Then
                                                                ITEMOV.QUANT = 0.334
                                                            Else
                                                                ITEMOV.QUANT = 0.333
                                                            End If

                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Then
                                                            ITEMOV.QUANT = 0.25
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then
                                                            ITEMOV.QUANT = 0.2
                                                        ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "3/4" Then
                                                            ITEMOV.QUANT = 0.75

                                                        End If
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                        ITEMOV.VALORREAL = ITEMOV.VALOR
                                                    Else
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                        ITEMOV.VALORREAL = ITEMOV.VALOR
                                                    End If
                                                    SEQSUBITENS += 1
                                                End If
                                            Else
                                                ' Reached when an item has more than six flavours,
                                                ' so PORCENTPIZZAS is 0. Here the price is divided
                                                ' by the quantity for every extra, fractional or
                                                ' not; an extra priced 10 with quantity 2 gets VALOR
                                                ' 5.
                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Or
                                    RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then

                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Then
                                                        ITEMOV.QUANT = 0.5
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Then
                                                        If SEQSUBITENS = 0 Then
                                                            ITEMOV.QUANT = 0.334
                                                        Else
                                                            ITEMOV.QUANT = 0.333
                                                        End If

                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Then
                                                        ITEMOV.QUANT = 0.25
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then
                                                        ITEMOV.QUANT = 0.2
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "3/4" Then
                                                        ITEMOV.QUANT = 0.75

                                                    End If
                                                    SEQSUBITENS += 1

                                                    If ITEMOV.QUANT > 0 Then
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price)) / ITEMOV.QUANT
                                                    Else
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))

                                                    End If

                                                    ITEMOV.VALORREAL = ITEMOV.VALOR

                                                Else
                                                    If ITEMOV.QUANT > 0 Then
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price)) / ITEMOV.QUANT
                                                    Else
                                                        ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                    End If

                                                    ITEMOV.VALORREAL = ITEMOV.VALOR
                                                End If
                                                ITEMOV.MAIOR = mCstr(PDT.Maior)

                                                ' A MAIOR of "S" from the product survives only on
                                                ' fractional quantities; a whole or zero quantity
                                                ' resets it to "N".
                                                If ITEMOV.MAIOR = "S" And (ITEMOV.QUANT >= 1 Or ITEMOV.QUANT = 0) Then
                                                    ITEMOV.MAIOR = "N"
                                                End If
                                            End If

                                            ITEMOV.Aplicacao = "I"
                                            ITEMOV.CLIENTE = XEntrega.CLIENTE
                                            ITEMOV.DATAC = XEntrega.DATAC
                                            ITEMOV.EMPRESA = "1"
                                            ITEMOV.FUNCIONAR = Operador
                                            ITEMOV.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)

                                            ITEMOV.NomeVended = NomeOperador
                                            ' The item's note is already at the start of obs.
                                            ITEMOV.OBS = obs

                                            ' Pickup orders add "Vem Buscar\" to each flavour-path
                                            ' line. RETIRARBALCAO was set to "S" from
                                            ' entrega_metodo above, and OBSCLI is also searched
                                            ' for the same text.
                                            If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                ITEMOV.OBS += "Vem Buscar\"
                                            End If

                                            ITEMOV.PROCESSADO = "N"
                                            ITEMOV.CANCELA = ""
                                            ITEMOV.CODOBS = ""
                                            ITEMOV.COMBO = ""
                                            ITEMOV.COZA = mCstr(PDT.COZINHA)
                                            ITEMOV.COZB = mCstr(PDT.COZINHE)
                                            ' Extra lines also fill the third kitchen and printer
                                            ' fields (COZC, IMPRC, IMPRESSI), which the
                                            ' single-product line above leaves unset.
                                            ITEMOV.COZC = mCstr(PDT.COZINHI)
                                            ITEMOV.DEPART = mCstr(PDT.DEPART)
                                            ITEMOV.FISCAL = mCstr(PDT.FISCAL)
                                            ITEMOV.GRUPO = ""
                                            ITEMOV.IMPRA = mCstr(PDT.IMPRESSO)
                                            ITEMOV.IMPRB = mCstr(PDT.IMPRESSE)
                                            ITEMOV.IMPRC = mCstr(PDT.IMPRESSI)
                                            ITEMOV.IMPRESSE = "X"
                                            ITEMOV.IMPRESSO = "X"
                                            ITEMOV.IMPRESSI = "X"
                                            ITEMOV.impresseWinVideo = "X"
                                            ITEMOV.impressoWinVideo = "X"
                                            ITEMOV.MAQUINO = VMaquina

                                            ITEMOV.NOMEPROD = mCstr(PDT.NOME)
                                            ITEMOV.TIPO = "0"
                                            ITEMOV.WINVIDEO = ""
                                            ITEMOV.DESCRITIVO = PDT.NOME
                                            ITEMOV.INDICEAGRU = itm.IndiceAgru
                                            ITEMOV.VALOBS = 0
                                            TMoventra.Add(ITEMOV)


                                        End If
                                    Next

                                Next
                            Else
                                ' Path for items with extras and no flavours whose own product is
                                ' not found. The note is built as in the flavour path, and each
                                ' found extra becomes one line per unit of item quantity. The
                                ' quantity here is mCdec of the extra's quantity directly, without
                                ' RetornaValorFormatado.
                                obs = itm.obs & "\"

                                For Each Dis In itm.extras
                                    If RetornaSomenteNumero(Dis.product_code).Length = 0 Then
                                        obs += Dis.product_name & "\"
                                    End If
                                Next

                                For Each ext In itm.extras
                                    For i As Decimal = 1 To mCdec(itm.quantity)
                                        Dim PDT As ProdutoTaltatix = New ProdutoTaltatix
                                        If RetornaSomenteNumero(ext.product_code).Length > 0 Then
                                            PDT = PDT.RetornaProduto(RetornaSomenteNumero(ext.product_code), 1, "", 0, "")
                                        End If

                                        If PDT.CODIGO > 0 Then

                                            Dim ITEMOV As MovEntra = New MovEntra
                                            ITEMOV.idvinculo = ext.IdVinculo
                                            ITEMOV.NUMERO = SEQSUBITENS
                                            ITEMOV.PRODUTO = PDT.CODIGO
                                            ITEMOV.MAIOR = PDT.Maior
                                            ITEMOV.QUANT = mCdec(ext.quantity)

                                            ' Uses the same fraction mapping as the flavour path,
                                            ' with no PIZZAS tag to check: every fractional line
                                            ' advances the counter and has its price divided by
                                            ' the fraction.
                                            If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Or
                                    RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then

                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/2" Then
                                                    ITEMOV.QUANT = 0.5
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/3" Then
                                                    If SEQSUBITENS = 0 Then
                                                        ITEMOV.QUANT = 0.334
                                                    Else
                                                        ITEMOV.QUANT = 0.333
                                                    End If

                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/4" Then
                                                    ITEMOV.QUANT = 0.25
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "1/5" Then
                                                    ITEMOV.QUANT = 0.2
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(ext.product_name), 1, 5)) = "3/4" Then
                                                    ITEMOV.QUANT = 0.75

                                                End If
                                                SEQSUBITENS += 1
                                                If ITEMOV.QUANT > 0 Then
                                                    ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price)) / ITEMOV.QUANT
                                                Else
                                                    ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                End If

                                                ITEMOV.VALORREAL = ITEMOV.VALOR

                                            Else
                                                ' Without a fraction, the price is still divided by
                                                ' the extra's quantity; for example, price 12 and
                                                ' quantity 3 give VALOR 4.
                                                If ITEMOV.QUANT > 0 Then
                                                    ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price)) / ITEMOV.QUANT
                                                Else
                                                    ITEMOV.VALOR = mCdec(RetornaValorFormatado(ext.price))
                                                End If

                                                ITEMOV.VALORREAL = ITEMOV.VALOR
                                            End If

                                            ITEMOV.MAIOR = mCstr(PDT.Maior)

                                            ' As in the flavour path, a MAIOR of "S" survives only
                                            ' on fractional quantities.
                                            If ITEMOV.MAIOR = "S" And (ITEMOV.QUANT >= 1 Or ITEMOV.QUANT = 0) Then
                                                ITEMOV.MAIOR = "N"
                                            End If

                                            ITEMOV.Aplicacao = "I"
                                            ITEMOV.CLIENTE = XEntrega.CLIENTE
                                            ITEMOV.DATAC = XEntrega.DATAC
                                            ITEMOV.EMPRESA = "1"
                                            ITEMOV.FUNCIONAR = Operador
                                            ITEMOV.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)

                                            ITEMOV.NomeVended = NomeOperador
                                            ITEMOV.OBS = obs

                                            ' On pickup orders this replaces the OBS built above,
                                            ' which still holds itm.obs and the notes from extras,
                                            ' and ends with Vem Buscar.
                                            If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                                If obs.Length > 0 Then
                                                    ITEMOV.OBS = obs & "\Vem Buscar\"
                                                Else
                                                    ITEMOV.OBS = "Vem Buscar\"
                                                End If
                                            End If

                                            ITEMOV.PROCESSADO = "N"
                                            ITEMOV.CANCELA = ""
                                            ITEMOV.CODOBS = ""
                                            ITEMOV.COMBO = ""
                                            ITEMOV.COZA = mCstr(PDT.COZINHA)
                                            ITEMOV.COZB = mCstr(PDT.COZINHE)
                                            ITEMOV.COZC = mCstr(PDT.COZINHI)
                                            ITEMOV.DEPART = mCstr(PDT.DEPART)
                                            ITEMOV.FISCAL = mCstr(PDT.FISCAL)
                                            ITEMOV.GRUPO = ""
                                            ITEMOV.IMPRA = mCstr(PDT.IMPRESSO)
                                            ITEMOV.IMPRB = mCstr(PDT.IMPRESSE)
                                            ITEMOV.IMPRC = mCstr(PDT.IMPRESSI)
                                            ITEMOV.IMPRESSE = "X"
                                            ITEMOV.IMPRESSO = "X"
                                            ITEMOV.IMPRESSI = "X"
                                            ITEMOV.impresseWinVideo = "X"
                                            ITEMOV.impressoWinVideo = "X"
                                            ITEMOV.MAQUINO = VMaquina

                                            ITEMOV.NOMEPROD = mCstr(PDT.NOME)
                                            ITEMOV.TIPO = "0"
                                            ITEMOV.WINVIDEO = ""
                                            ITEMOV.DESCRITIVO = PDT.NOME
                                            ITEMOV.INDICEAGRU = itm.IndiceAgru
                                            ITEMOV.VALOBS = 0
                                            TMoventra.Add(ITEMOV)

                                        End If
                                    Next

                                Next
                            End If

                        End If


                    End If
                Next


                ' Final pass over every line in TMoventra, including any the caller added before.
                ' Letters start from "A", and the letter advances once the accumulated QUANT
                ' reaches 1, so the fractions of one pizza share a letter. For example, QUANT 0.5,
                ' 0.5, 2, 0.25 gives A, A, B, C, and the single line of 2 closes its group alone.
                Dim SOMA As Double = 0


                For Each ITMOV In TMoventra
                    ITMOV.INDICEAGRU = Chr(IndicePAI)
                    SOMA += mCdec(ITMOV.QUANT)
                    If SOMA >= 1 Then
                        SOMA = 0
                        IndicePAI += 1
                    End If
                Next
            Catch ex As Exception

            End Try

        End Function


    End Class

End Namespace
