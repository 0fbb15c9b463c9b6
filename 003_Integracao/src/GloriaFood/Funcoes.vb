Imports Integracao.API_Aiqfome.Pedidos
Imports Integracao.API_Aiqfome

Namespace GloriaFood
''' <summary>
''' Maps an order from the online ordering service onto a local delivery record and its sales and
''' kitchen lines.
''' </summary>
Public Class Funcoes
    ''' <summary>
    ''' Fills XEntrega and appends lines to TMoventra in place; nothing useful is returned. XCliente
    ''' is passed ByVal, so the reassignment below is not seen by the caller, and the customer
    ''' reaches the order only through XEntrega.CLIENTE. Any exception is rethrown to the caller,
    ''' so a half-filled delivery is not passed on.
    ''' </summary>
    Public Function RetornaEntregaGloriaFood(XPedido As Order, XEntrega As Entrega, TMoventra As List(Of MovEntra), XCliente As Clientes)
        Try

            ' Each field on XEntrega is set here from XPedido, from the shared Operador value, or
            ' to a fixed code such as "I", "N", "W", "0" or an empty string. The fixed codes do
            ' not depend on the order. Fields this method never assigns keep whatever the caller's
            ' XEntrega already held.
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "GloriaFood"
            ' TipoDelivery is cleared for every order. Pickup versus delivery is recorded instead
            ' in RETIRARBALCAO further down.
            XEntrega.TipoDelivery = ""
            ' The service's order id is copied as given, without going through mCstr as most text
            ' fields here do.
            XEntrega.NumeroPedidoDelivery = XPedido.id
            ' BAIRRO is emptied for every order, and a newly registered customer copies this empty
            ' value into its own BAIRRO.
            XEntrega.BAIRRO = ""
            XEntrega.BAIXA = "N"
            ' The client phone fills CELULAR here and FONE further down, so both hold the same
            ' text, and a new customer receives both.
            XEntrega.CELULAR = mCstr(XPedido.client_phone)
            ' Without address parts, city, complement and CEP keep whatever XEntrega already held.
            If XPedido.client_address_parts IsNot Nothing Then
                ' These three fields are read only inside this If. With address parts present but
                ' one part missing, that field gets whatever mCstr returns for the missing value,
                ' not the value XEntrega held before.
                XEntrega.Cidade = mCstr(XPedido.client_address_parts.city)
                XEntrega.Complement = mCstr(XPedido.client_address_parts.more_address)
                XEntrega.CEP = mCstr(XPedido.client_address_parts.zipcode)
            End If
            ' UF is cleared for every order, and a new customer's ESTADO copies this empty value.
            XEntrega.UF = ""
            ' The service's client id is the key passed to the customer lookup below and is stored
            ' on a new customer as IdClienteGloriaFood, so it must be set before the customer step
            ' runs.
            XEntrega.IdClienteIntegracao = mCstr(XPedido.client_id)
            XEntrega.EMAIL = mCstr(XPedido.client_email)
            ' The document number is trimmed because it is later used as the customer's CPF when
            ' the customer is registered.
            If XPedido.billing_details IsNot Nothing Then
                XEntrega.cpf = mCstr(XPedido.billing_details.person_doc_number).Trim
            End If
            ' Expects accepted_at to begin "yyyy-MM-dd". The parts are rebuilt as "dd/MM/yyyy" for
            ' CDate, so parsing needs a day-first culture. The time of day is dropped, and DATAC
            ' is midnight of that day.
            ' Without accepted_at, today's date is used.
            XEntrega.DATAC = If(mCstr(XPedido.accepted_at).Trim.Length > 0, CDate(Mid(XPedido.accepted_at, 9, 2) & "/" & Mid(XPedido.accepted_at, 6, 2) & "/" & Mid(XPedido.accepted_at, 1, 4)), Now.Date)
            ' Because of the Trim before the length test, a fulfill_at made only of spaces counts
            ' as absent and falls to the configured-minutes branch.
            If mCstr(XPedido.fulfill_at).Trim.Length > 0 Then
                ' Unlike accepted_at, the value goes through mCdate before characters 9-10, 6-7
                ' and 1-4 are taken, so the rebuilt day/month/year depends on how mCdate's result
                ' renders as text. CDate then yields midnight of that day, and the time of day is
                ' dropped.
                XEntrega.DATAENTREGA = CDate(Mid(mCdate(XPedido.fulfill_at), 9, 2) & "/" & Mid(mCdate(XPedido.fulfill_at), 6, 2) & "/" & Mid(mCdate(XPedido.fulfill_at), 1, 4))
            Else
                ' Without fulfill_at, delivery is the accepted day at midnight plus the configured
                ' minutes. With 45 minutes it is 00:45 of that day, not 45 minutes after
                ' acceptance.
                XEntrega.DATAENTREGA = XEntrega.DATAC.AddMinutes(VPrazoMinutosEntregaAposExpedicaoIntegracao)
            End If
            ' The delivery record is stamped with EMPRESA "W", while every line built below is
            ' stamped with EMPRESA "1".
            XEntrega.EMPRESA = "W"
            ' The street text is stored exactly as sent. It is joined with the complement only for
            ' a new customer's delivery address.
            XEntrega.Endereco = mCstr(XPedido.client_address)
            ' Reference is copied directly, without the mCstr pass that most neighbouring fields
            ' get.
            XEntrega.Reference = XPedido.reference
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.FONE = mCstr(XPedido.client_phone)
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            ' The shared Operador value is also what each line built below copies into FUNCIONAR,
            ' so the delivery and its lines name the same operator.
            XEntrega.FUNCIONARI = Operador
            ' TimeOfDay renders as "hh:mm:ss.fffffff", so the first five characters give "hh:mm".
            ' Example: "14:07:33.1234567" gives "14:07".
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            ' Distance is not read from the order and is stored as 0.
            XEntrega.KM = 0
            ' First and last name are joined by one space. With both missing, the name is a single
            ' space, and with one missing it keeps a leading or trailing space.
            XEntrega.NOMCLIENTE = mCstr(XPedido.client_first_name) & " " & mCstr(XPedido.client_last_name)
            ' Nome repeats NOMCLIENTE, and a newly registered customer's NOME copies the same
            ' text.
            XEntrega.Nome = XEntrega.NOMCLIENTE
            ' FINCODIGO receives the tender code returned by PegaCodigoFinalizadora. CARTAO,
            ' valorpagar and valorcredito are handed to that call, and CARTAO and valorcredito are
            ' read after it.
            Dim FINCODIGO = ""
            Dim CARTAO = ""
            Dim valorcredito As Boolean = False
            Dim valorpagar As Double
            ' OBS starts as the customer's instructions. The pickup branch below may append its
            ' marker to this text.
            XEntrega.OBS = mCstr(XPedido.instructions)
            XEntrega.PorcentTaxa = 0

            ' The comparison ignores case, so any casing of "pickup" marks counter collection.
            If mCstr(XPedido.type).ToUpper <> "PICKUP" Then 'se for vem buscar
                ' Any other type, including a missing or empty one, is treated as a delivery.
                XEntrega.RETIRARBALCAO = "N"
            Else
                XEntrega.RETIRARBALCAO = "S"
                ' The marker is appended after the customer's instructions. With no instructions,
                ' OBS starts with the separator.
                XEntrega.OBS = XEntrega.OBS & "\Vem Buscar"
            End If

            XEntrega.SitCancela = ""
            ' Subtotal and total pass through RetornaValorFormatado with False and then mCdec.
            ' Every price read from the order in this method goes through the same pair.
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XPedido.sub_total_price, False))
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.total_price, False))
            ' The gap between total and subtotal is stored as the delivery fee. Example: total
            ' 55.00 and subtotal 50.00 give TARIFA 5.00. When the two are equal, TARIFA is left as
            ' it was.
            If XEntrega.TOTAL > XEntrega.SUBTOTAL Then
                ' Only the fee is set in this case. DESCONTO is cleared a few lines below, because
                ' the total is not below the subtotal.
                XEntrega.TARIFA = XEntrega.TOTAL - XEntrega.SUBTOTAL
            ElseIf XEntrega.TOTAL < XEntrega.SUBTOTAL Then
                ' A total below the subtotal is stored as a discount. Example: subtotal 50.00 and
                ' total 45.00 give DESCONTO 5.00, and TARIFA keeps whatever it held before.
                XEntrega.DESCONTO = XEntrega.SUBTOTAL - XEntrega.TOTAL
            End If
            XEntrega.TIPO = "0"

            ' Clears any earlier discount whenever no discount applies, including when total
            ' equals subtotal. TARIFA has no matching reset.
            If XEntrega.TOTAL >= XEntrega.SUBTOTAL Then XEntrega.DESCONTO = 0
            ' TROCO is computed from the same total_price as TOTAL, so the two hold the same value
            ' after this line.
            XEntrega.TROCO = mCdec(RetornaValorFormatado(XPedido.total_price, False))
            ' The tender code is chosen from the order's payment text, the platform name
            ' "GloriaFood" and the total. The returned code becomes the prefix of FORMA below.
            FINCODIGO = PegaCodigoFinalizadora(mCstr(XPedido.payment), CARTAO, "GloriaFood", XEntrega.TOTAL, valorpagar, valorcredito, "", "", "", False)
            ' A gateway type means the order was paid through the platform. Otherwise the payment
            ' state follows valorcredito as it stands after the PegaCodigoFinalizadora call.
            If mCstr(XPedido.gateway_type).Length > 0 Then
                ' A non-empty gateway type marks the order paid whatever PegaCodigoFinalizadora
                ' left in valorcredito.
                XEntrega.SITUACAOPGTO = "S"
            Else
                XEntrega.SITUACAOPGTO = IIf(valorcredito, "S", "N")
            End If
            If XEntrega.TROCO > 0 Then
                ' Payment string is the tender code followed by the amount right-aligned in 8
                ' characters. Example: code "01" and 45.5 give "01" & "   45,50" under a
                ' comma-decimal culture. Longer amounts lose their leftmost characters to Right(…,
                ' 8).
                XEntrega.FORMA = FINCODIGO & Right(Space(6) & (FormatNumber(XEntrega.TROCO, 2)), 8)
                ' The card text from CARTAO is appended to FORMACARTAO, not assigned, so anything
                ' the caller's XEntrega already held stays in front of it.
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & CARTAO
            ElseIf XEntrega.TOTAL > 0 Then
                ' This branch formats the total with digit grouping off (the last TriState.False)
                ' and trims it before padding. Example: 1234.5 renders "1234,50" under a
                ' comma-decimal culture, and Right(Space(6) & "1234,50", 8) gives " 1234,50".
                XEntrega.FORMA = FINCODIGO & Right(Space(6) & Trim(FormatNumber(XEntrega.TOTAL, 2, TriState.UseDefault, TriState.UseDefault, TriState.False)), 8)
                XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & CARTAO
            End If
            'escreve no arquivo do VB os dados do cliente do Dele
            XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "")

            ' The customer is looked up by the ordering service's client id. CODIGO 0 means no
            ' match, so a new customer is registered from the order data.
            If mCint(XCliente.CODIGO, 0) = 0 Then
                ' A new customer copies address, contact and document fields from XEntrega, so
                ' those fields must be filled before this point. BAIRRO and ESTADO arrive here
                ' empty.
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                ' CEP may still be the value the caller's XEntrega held, when the order had no
                ' address parts.
                XCliente.CEP = mCstr(XEntrega.CEP)
                XCliente.CIDADE = XEntrega.Cidade
                ' CPF is the trimmed document number, or the earlier XEntrega.cpf when the order
                ' carried no billing details.
                XCliente.CPF = XEntrega.cpf
                XCliente.EMAIL = XEntrega.EMAIL
                XCliente.ENDER = XEntrega.Endereco
                ' The delivery address always joins street and complement with " - ", even when
                ' the complement is empty.
                XCliente.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                ' The street number is not split out of the address. The whole street text sits in
                ' ENDER.
                XCliente.NUMERO = ""
                XCliente.ESTADO = XEntrega.UF
                ' A new customer starts with fidelity count 0 and FIDELIZADO "N".
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = ""
                ' This is the same service client id that was passed to the lookup above.
                XCliente.IdClienteGloriaFood = XEntrega.IdClienteIntegracao
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                ' InsereCliente receives the filled customer together with the service's client id
                ' again. The Long it returns becomes the delivery's CLIENTE when positive.
                Dim IDCLIJLREST As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "")
                ' If the insert returns no id, XEntrega.CLIENTE keeps whatever it held before, and
                ' the lines below copy that value.
                If IDCLIJLREST > 0 Then
                    ' Every line built below copies XEntrega.CLIENTE, so the customer step must
                    ' finish before the item loop.
                    XEntrega.CLIENTE = IDCLIJLREST
                End If
            Else
                ' For a customer already on file, the delivery points to the stored CODIGO.
                XEntrega.CLIENTE = XCliente.CODIGO
                ' For a known customer, the stored CPF replaces the document number sent with the
                ' order.
                XEntrega.cpf = XCliente.CPF
            End If

            'Itens
            Dim IDVINCULO As Integer = 0
            ' Character code 65 is "A". The lettering pass at the end turns this counter into
            ' letters with Chr. That pass is the only place it is raised, once per closed group.
            Dim IndiceAgru As Integer = 65 'Letra A
            ' Numbers the lines of one item. It feeds NUMERO, and for thirds it decides which line
            ' gets 0.334.
            Dim NumeroSequenciaMoventra = 0
            ' Running sum of the main and second-flavour quantities of the current item. It is
            ' reset for each item and whenever it reaches 0.96.
            Dim Quantidade As Double = 0
            Dim ListaIndiceAgru As New List(Of String)
            ' Declared once for the whole loop, but each branch resets it before appending, so no
            ' text from one item reaches the next.
            Dim ComplementoOBSAdd As String = ""
            ' The loop writes codes, links, "1/2 " prefixes and IdVinculo onto the order's items
            ' and options as it goes, and later steps for the same item read those values back.
            For Each Item In XPedido.items
                ' Only top-level items that are not flagged for exclusion become lines. Child
                ' items (parent_id set) are folded into their parent's OBS text below.
                If Not Item.Excluir And mCint(Item.parent_id, 0) = 0 Then
                    ' A fresh product object is used for each lookup. Its CODIGO decides below
                    ' whether the name held a known code.
                    Dim Produto As New ProdutoTaltatix
                    Dim codprodaux As String = ""
                    ' The product code is the number in parentheses inside the item name. A second
                    ' code in parentheses in the instructions names a second flavour.
                    If RetornaNumeroEntreParentesesAbreParentesesFecha(Item.name, codprodaux) Then
                        ' The lookups that read codes from names and instructions pass "FORM1".
                        ' The lookups that build lines later pass an empty string in that
                        ' position.
                        Produto = Produto.RetornaProduto(codprodaux, 1, "", 0, "FORM1", Nothing, False, False)
                    End If
                    ' Only a product found with a positive CODIGO marks the item; otherwise the
                    ' item keeps the code and link it arrived with.
                    If Produto.CODIGO > 0 Then
                        ' The code is stored as trimmed text. RetornaSomenteNumero later reduces
                        ' it to digits before the main-line lookup.
                        Item.CodigoProduto = Produto.CODIGO.ToString.Trim
                        Item.Vinculo = Produto.Vinculo
                    End If
                    ' The same lookup is repeated on the instructions text, whose code fills the
                    ' second-flavour fields CodigoProduto1 and Vinculo1.
                    Dim Produto1 As New ProdutoTaltatix
                    codprodaux = ""
                    If RetornaNumeroEntreParentesesAbreParentesesFecha(Item.instructions, codprodaux) Then
                        Produto1 = Produto1.RetornaProduto(codprodaux, 1, "", 0, "FORM1", Nothing, False, False)
                    End If
                    If Produto1.CODIGO > 0 Then
                        Item.CodigoProduto1 = Produto1.CODIGO.ToString.Trim
                        Item.Vinculo1 = Produto1.Vinculo
                    End If
                    ' Both the name and the instructions name a product linked to PIZZAS, so this
                    ' is a half-and-half pizza. The "1/2 " prefix is what later sets QUANT to 0.5
                    ' on each of the two lines.
                    If Item.CodigoProduto.Trim.Length > 0 And Item.Vinculo.Trim.ToUpper = "PIZZAS" And Item.CodigoProduto1.Trim.Length > 0 And Item.Vinculo1.Trim.ToUpper = "PIZZAS" Then
                        ' The prefixes are written onto the item itself, so every OBS text built
                        ' from the name or instructions below also carries "1/2 ".
                        Item.name = "1/2 " & Item.name
                        Item.instructions = "1/2 " & Item.instructions
                    End If
                    ' IDVINCULO goes up once per top-level item. It links the item, its options
                    ' and every line built from them.
                    IDVINCULO = IDVINCULO + 1
                    ' Quantity sum and line numbering restart with each top-level item.
                    Quantidade = 0
                    NumeroSequenciaMoventra = 0
                    ' Share of one pizza option for this item. Only whether it is above zero is
                    ' read later.
                    Dim QuantidadeMeiaPizzaTotal As Double = 0
                    ' Counts this item's options whose code resolved to a product linked to
                    ' PIZZAS.
                    Dim QTDmeiapizza As Integer = 0
                    ' The item's link number is copied later into the idvinculo of its main and
                    ' second-flavour lines.
                    Item.IdVinculo = IDVINCULO

                    ' An item without options skips the pizza count, so QTDmeiapizza stays 0.
                    If Not Item.options Is Nothing Then
                        For Each Opc In Item.options
                            ' Every option gets the item's link number, and each option line
                            ' copies it into idvinculo.
                            Opc.IdVinculo = IDVINCULO
                            Dim Produto3 As New ProdutoTaltatix

                            codprodaux = ""
                            ' As for items, the option's product code is the number in parentheses
                            ' inside its name.
                            If RetornaNumeroEntreParentesesAbreParentesesFecha(Opc.name, codprodaux) Then
                                Produto3 = Produto3.RetornaProduto(codprodaux, 1, "", 0, "FORM1", Nothing, False, False)
                            End If
                            ' An option whose code does not resolve keeps the CodigoProduto it
                            ' arrived with. The option branches below read that value.
                            If Produto3.CODIGO > 0 Then
                                Opc.CodigoProduto = Produto3.CODIGO.ToString.Trim
                                ' The test ignores case, but it writes the exact uppercase
                                ' "PIZZAS" into Opc.Vinculo, which the pizza branch later compares
                                ' case-sensitively.
                                If Produto3.Vinculo.ToUpper = "PIZZAS" Then
                                    QTDmeiapizza = QTDmeiapizza + 1
                                    Opc.Vinculo = "PIZZAS"
                                End If
                            End If
                        Next
                    End If
                    ' Only whether this is above zero is read below, at the PIZZAS branch. A count
                    ' from 1 to 6 gives a positive value; 0, or more than 6, leaves it 0.
                    If QTDmeiapizza = 1 Then
                        QuantidadeMeiaPizzaTotal = 1
                    ElseIf QTDmeiapizza = 2 Then
                        QuantidadeMeiaPizzaTotal = 0.5
                    ElseIf QTDmeiapizza = 3 Then
                        QuantidadeMeiaPizzaTotal = 0.333
                    ElseIf QTDmeiapizza = 4 Then
                        QuantidadeMeiaPizzaTotal = 0.25
                    ElseIf QTDmeiapizza = 5 Then
                        QuantidadeMeiaPizzaTotal = 0.2
                    ElseIf QTDmeiapizza = 6 Then
                        QuantidadeMeiaPizzaTotal = 0.167
                    End If

                    ' produto2 is the product sold on the main line. It is reused and overwritten
                    ' for the second flavour.
                    Dim produto2 As New ProdutoTaltatix
                    ' Items whose name carried no code resolved above skip this branch. Their
                    ' options are turned into lines in the branch below.
                    If RetornaSomenteNumero(Item.CodigoProduto).Length > 0 Then
                        ' Only the digits of CodigoProduto are looked up. An empty digit string
                        ' skips the lookup.
                        produto2 = produto2.RetornaProduto(RetornaSomenteNumero(Item.CodigoProduto), 1, "", 0, "", Nothing, False, False)
                    End If

                    ' An item whose code resolves gets a main line, plus a second-flavour line
                    ' when one was found. Its options then add only text to OBS here, not lines of
                    ' their own.
                    If produto2.CODIGO > 0 Then
                        If mCstr(Item.instructions).Trim.Length > 0 Then
                            ' The complement starts with the instructions and a "\". Because the
                            ' main line later appends "/" and the instructions again, instructions
                            ' "X" with no children or options give OBS "X\/X".
                            ComplementoOBSAdd = mCstr(Item.instructions) & "\"
                        Else
                            ComplementoOBSAdd = ""
                        End If
                        ' Child items of this item add their name and instructions to the kitchen
                        ' note, each part closed by "\".
                        For Each ItenFinal In XPedido.items
                            ' Unlike the outer filter, this match does not test Excluir, so a
                            ' child flagged for exclusion still adds its text. A child with a
                            ' blank name adds nothing, even when it has instructions.
                            If ItenFinal.parent_id = Item.id And mCstr(ItenFinal.name).Trim.Length > 0 Then 'se for adicional do item principal 
                                ' A child without instructions leaves two separators in a row.
                                ' Example: child "Cheese" with no instructions adds "Cheese\\".
                                ComplementoOBSAdd = ComplementoOBSAdd & ItenFinal.name & "\" & ItenFinal.instructions & "\"
                            End If
                        Next
                        If Not Item.options Is Nothing Then 'Se tiver adicionais na composicao do item principal
                            For Each Opc In Item.options
                                ' Options with a blank name add nothing. The others are repeated
                                ' by quantity below.
                                If mCstr(Opc.name).Trim.Length > 0 Then
                                    ' Each option name is repeated once per unit. Quantity 2 of
                                    ' "Bacon" adds "Bacon\Bacon\". CInt rounds half to even, so
                                    ' 2.5 repeats twice.
                                    For NumeroSegundaVez = 1 To CInt(mCdec(Opc.quantity))
                                        ComplementoOBSAdd = ComplementoOBSAdd & Opc.name & "\"
                                    Next
                                End If
                            Next
                        End If
                        ' The counter restarts at 0 for every item. The main line is number 1, and
                        ' the second flavour reuses the same number.
                        NumeroSequenciaMoventra = NumeroSequenciaMoventra + 1
                        ' The Integer is converted to its text form when it is added, since the
                        ' list holds strings.
                        ListaIndiceAgru.Add(NumeroSequenciaMoventra)
                        Dim MontMOVENTRAPrincipal As New MovEntra
                        MontMOVENTRAPrincipal.idvinculo = Item.IdVinculo
                        MontMOVENTRAPrincipal.NUMERO = NumeroSequenciaMoventra
                        ' VALOR and VALORREAL both carry the item's unit price. For a
                        ' half-and-half at 40.00, each flavour line has VALOR 40.00 and QUANT 0.5,
                        ' so QUANT times VALOR over the pair is 40.00.
                        MontMOVENTRAPrincipal.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                        MontMOVENTRAPrincipal.VALORREAL = mCdec(RetornaValorFormatado(Item.price, False))
                        MontMOVENTRAPrincipal.PRODUTO = produto2.CODIGO
                        ' "1/2" here comes only from the prefix added above. Each flavour of a
                        ' half-and-half then counts as 0.5, and the pair makes one pizza.
                        If Mid(Item.name, 1, 3) = "1/2" Then
                            MontMOVENTRAPrincipal.QUANT = 0.5
                        Else
                            ' Without the prefix, the line takes the item's own quantity.
                            MontMOVENTRAPrincipal.QUANT = mCdec(Item.quantity)
                        End If
                        MontMOVENTRAPrincipal.Aplicacao = "I"
                        ' Lines copy the delivery's customer and date, so these XEntrega fields
                        ' must be final before the item loop starts.
                        MontMOVENTRAPrincipal.CLIENTE = XEntrega.CLIENTE
                        MontMOVENTRAPrincipal.DATAC = XEntrega.DATAC
                        MontMOVENTRAPrincipal.EMPRESA = "1"
                        MontMOVENTRAPrincipal.FUNCIONAR = Operador
                        ' HORA is taken again for each line, so a line can show a later minute
                        ' than XEntrega.HORA when the clock passes a minute boundary during the
                        ' call.
                        MontMOVENTRAPrincipal.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                        MontMOVENTRAPrincipal.NomeVended = NomeOperador
                        ' "/" separates the complement from the instructions. An item with no
                        ' instructions, children or options gets OBS "/".
                        MontMOVENTRAPrincipal.OBS = ComplementoOBSAdd & "/" & mCstr(Item.instructions)
                        MontMOVENTRAPrincipal.PROCESSADO = "N"
                        MontMOVENTRAPrincipal.CANCELA = ""
                        MontMOVENTRAPrincipal.CODOBS = ""
                        MontMOVENTRAPrincipal.COMBO = ""
                        ' Kitchen, department, fiscal and print routing come from the product
                        ' record. Main lines fill only the A and B slots, while option lines also
                        ' fill COZC and IMPRC.
                        MontMOVENTRAPrincipal.COZA = mCstr(produto2.COZINHA)
                        MontMOVENTRAPrincipal.COZB = mCstr(produto2.COZINHE)
                        MontMOVENTRAPrincipal.DEPART = mCstr(produto2.DEPART)
                        MontMOVENTRAPrincipal.FISCAL = mCstr(produto2.FISCAL)
                        MontMOVENTRAPrincipal.GRUPO = ""
                        MontMOVENTRAPrincipal.IMPRA = mCstr(produto2.IMPRESSO)
                        MontMOVENTRAPrincipal.IMPRB = mCstr(produto2.IMPRESSE)
                        ' Every line this method builds gets "X" in these four print status
                        ' fields.
                        MontMOVENTRAPrincipal.IMPRESSE = "X"
                        MontMOVENTRAPrincipal.IMPRESSO = "X"
                        MontMOVENTRAPrincipal.impresseWinVideo = "X"
                        MontMOVENTRAPrincipal.impressoWinVideo = "X"
                        MontMOVENTRAPrincipal.MAIOR = produto2.Maior
                        MontMOVENTRAPrincipal.MAQUINO = VMaquina
                        MontMOVENTRAPrincipal.NOMEPROD = produto2.NOME
                        MontMOVENTRAPrincipal.TIPO = "0"
                        MontMOVENTRAPrincipal.WINVIDEO = ""
                        ' Instructions that hold a parenthesised code carry the second flavour,
                        ' not a note for the kitchen, so they are kept out of the descriptive
                        ' text.
                        If Not RetornaNumeroEntreParentesesAbreParentesesFecha(Item.instructions, "") Then
                            ' Plain instructions, with no parenthesised code, become the line's
                            ' descriptive text.
                            MontMOVENTRAPrincipal.DESCRITIVO = Item.instructions
                        Else
                            MontMOVENTRAPrincipal.DESCRITIVO = ""
                        End If
                        MontMOVENTRAPrincipal.INDICEAGRU = Item.IndiceAgru
                        ' Only main and second-flavour lines add to Quantidade. Option lines do
                        ' not.
                        Quantidade = Quantidade + MontMOVENTRAPrincipal.QUANT
                        TMoventra.Add(MontMOVENTRAPrincipal)
                        ' The second flavour becomes its own line, tied to the same item by
                        ' IdVinculo and NUMERO. It takes its quantity from the "1/2" prefix on the
                        ' instructions.
                        If Item.CodigoProduto1.Trim.Length > 0 Then
                            ' produto2 is overwritten here, so the second line takes its kitchen,
                            ' print and name fields from the second-flavour product.
                            produto2 = produto2.RetornaProduto(RetornaSomenteNumero(Item.CodigoProduto1), 1, "", 0, "", Nothing, False, False)
                            ' If the second code does not resolve here, the item ends with only
                            ' its main line.
                            If produto2.CODIGO > 0 Then
                                Dim MontMOVENTRAPrincipal2 As New MovEntra
                                MontMOVENTRAPrincipal2.idvinculo = Item.IdVinculo
                                MontMOVENTRAPrincipal2.NUMERO = NumeroSequenciaMoventra
                                MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                                MontMOVENTRAPrincipal2.VALORREAL = mCdec(RetornaValorFormatado(Item.price, False))
                                MontMOVENTRAPrincipal2.PRODUTO = produto2.CODIGO
                                If Mid(Item.instructions, 1, 3) = "1/2" Then
                                    MontMOVENTRAPrincipal2.QUANT = 0.5
                                Else
                                    ' When a second code exists but the pair is not both PIZZAS,
                                    ' no prefix was added, so the second product line takes the
                                    ' item's full quantity. Example: quantity 2 gives two lines,
                                    ' each with QUANT 2.
                                    MontMOVENTRAPrincipal2.QUANT = mCdec(Item.quantity)
                                End If
                                MontMOVENTRAPrincipal2.Aplicacao = "I"
                                MontMOVENTRAPrincipal2.CLIENTE = XEntrega.CLIENTE
                                MontMOVENTRAPrincipal2.DATAC = XEntrega.DATAC
                                MontMOVENTRAPrincipal2.EMPRESA = "1"
                                MontMOVENTRAPrincipal2.FUNCIONAR = Operador
                                MontMOVENTRAPrincipal2.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                MontMOVENTRAPrincipal2.NomeVended = NomeOperador
                                MontMOVENTRAPrincipal2.OBS = ComplementoOBSAdd & "/" & mCstr(Item.instructions)
                                MontMOVENTRAPrincipal2.PROCESSADO = "N"
                                MontMOVENTRAPrincipal2.CANCELA = ""
                                MontMOVENTRAPrincipal2.CODOBS = ""
                                MontMOVENTRAPrincipal2.COMBO = ""
                                MontMOVENTRAPrincipal2.COZA = mCstr(produto2.COZINHA)
                                MontMOVENTRAPrincipal2.COZB = mCstr(produto2.COZINHE)
                                MontMOVENTRAPrincipal2.DEPART = mCstr(produto2.DEPART)
                                MontMOVENTRAPrincipal2.FISCAL = mCstr(produto2.FISCAL)
                                MontMOVENTRAPrincipal2.GRUPO = ""
                                MontMOVENTRAPrincipal2.IMPRA = mCstr(produto2.IMPRESSO)
                                MontMOVENTRAPrincipal2.IMPRB = mCstr(produto2.IMPRESSE)
                                MontMOVENTRAPrincipal2.IMPRESSE = "X"
                                MontMOVENTRAPrincipal2.IMPRESSO = "X"
                                MontMOVENTRAPrincipal2.impresseWinVideo = "X"
                                MontMOVENTRAPrincipal2.impressoWinVideo = "X"
                                MontMOVENTRAPrincipal2.MAIOR = produto2.Maior
                                MontMOVENTRAPrincipal2.MAQUINO = VMaquina
                                MontMOVENTRAPrincipal2.NOMEPROD = produto2.NOME
                                MontMOVENTRAPrincipal2.TIPO = "0"
                                MontMOVENTRAPrincipal2.WINVIDEO = ""
                                ' The second line never carries descriptive text, since its
                                ' instructions held the code.
                                MontMOVENTRAPrincipal2.DESCRITIVO = ""
                                MontMOVENTRAPrincipal2.INDICEAGRU = Item.IndiceAgru
                                Quantidade = Quantidade + MontMOVENTRAPrincipal2.QUANT
                                TMoventra.Add(MontMOVENTRAPrincipal2)
                            End If
                        End If
                        ' Two halves (0.5 + 0.5) reach 1.0 and reset the sum. The next item resets
                        ' it as well.
                        If Quantidade >= 0.96 Then
                            Quantidade = 0
                        End If
                    ElseIf Not Item.options Is Nothing Then
                        ' Items without a resolved main product but with options become option
                        ' lines. This branch handles items where at least one option resolved to a
                        ' PIZZAS product.
                        If QTDmeiapizza > 0 Then
                            ' There is no empty check here, unlike the other two branches, so an
                            ' item without instructions starts its complement with "\".
                            ComplementoOBSAdd = Item.instructions & "\"
                            For Each Opc In Item.options
                                ' Options without a product code are not sold as lines. They only
                                ' travel as text in the kitchen observation.
                                If RetornaSomenteNumero(Opc.CodigoProduto).Length = 0 Then
                                    ' Options without a code are only text. The loop below skips
                                    ' them when it builds lines.
                                    ComplementoOBSAdd = ComplementoOBSAdd & Opc.name & "\"
                                End If
                            Next
                            For y = 1 To mCdec(Item.quantity)
                                ' Every option line is repeated once per unit of the parent item.
                                ' The loop runs on Decimal, so quantity 0 adds none and 2.5 adds
                                ' two.
                                For Each Opc In Item.options
                                    Dim ProdutoOpcao As New ProdutoTaltatix
                                    ' Options with no digits in their code skip the lookup.
                                    ' Without a resolved product, no line is added for them.
                                    If RetornaSomenteNumero(Opc.CodigoProduto).Length > 0 Then
                                        ProdutoOpcao = ProdutoOpcao.RetornaProduto(RetornaSomenteNumero(Opc.CodigoProduto), 1, "", 0, "", Nothing, False, False)
                                    End If
                                    If ProdutoOpcao.CODIGO > 0 Then
                                        Dim MontMOVENTRAPrincipal2 As New MovEntra
                                        MontMOVENTRAPrincipal2.idvinculo = Opc.IdVinculo
                                        ' NUMERO is taken before the counter moves. The first
                                        ' fraction line of an item therefore gets 0, the next 1,
                                        ' and so on, and the counter keeps going across the
                                        ' per-unit repeats.
                                        MontMOVENTRAPrincipal2.NUMERO = NumeroSequenciaMoventra
                                        MontMOVENTRAPrincipal2.PRODUTO = ProdutoOpcao.CODIGO
                                        MontMOVENTRAPrincipal2.MAIOR = ProdutoOpcao.Maior
                                        ' The option's own quantity is the starting value, and it
                                        ' is kept when the name has no leading fraction.
                                        MontMOVENTRAPrincipal2.QUANT = mCdec(RetornaValorFormatado(Opc.quantity, False))
                                        ' This is positive when one to six options resolved to
                                        ' PIZZAS. With more than six, the lines go through the
                                        ' last branch below.
                                        If QuantidadeMeiaPizzaTotal > 0 Then 'Existe Meia pizza no Pedido
                                            ' Opc.Vinculo is set to "PIZZAS" only by the count
                                            ' loop above, and this comparison is case-sensitive.
                                            If mCstr(Opc.Vinculo) = "PIZZAS" Then
                                                ' The fraction is read from the first five
                                                ' characters of the option name, kept to digits and
                                                ' "/". "1/2 Calabresa" gives "1/2". Names without a
                                                ' leading 1/2, 1/3, 1/4 or 1/5 keep the option's own
                                                ' quantity.
                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Or
                                                    RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.5
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Then
                                                        ' The first fraction of an item (counter still 0)
                                                        ' takes 0.334 and the rest take 0.333, so three
                                                        ' thirds sum to exactly 1.000. With 0.333 each the
                                                        ' sum would be 0.999, the lettering loop would not
                                                        ' close the group, and the next line would join it.
                                                        If NumeroSequenciaMoventra = 0 Then
                                                            MontMOVENTRAPrincipal2.QUANT = 0.334
                                                        Else
                                                            MontMOVENTRAPrincipal2.QUANT = 0.333
                                                        End If
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.25
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.2
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "3/4" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.75
                                                    End If

                                                    ' Fractional lines keep the full option price as
                                                    ' their unit value, so 0.5 of a 40.00 flavour
                                                    ' carries VALOR 40.00.
                                                    If MontMOVENTRAPrincipal2.QUANT > 0 And MontMOVENTRAPrincipal2.QUANT < 1 Then
                                                        MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                    Else
                                                        MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False)) / MontMOVENTRAPrincipal2.QUANT
                                                    End If
                                                    MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR
                                                    ' On PIZZAS options the counter moves only for
                                                    ' fractional lines, so a whole-pizza option keeps
                                                    ' the current NUMERO.
                                                    NumeroSequenciaMoventra = NumeroSequenciaMoventra + 1
                                                Else
                                                    ' An option with no leading fraction keeps its own
                                                    ' quantity and its full price.
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                    MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR
                                                End If


                                            Else
                                                ' Non-pizza options of a pizza item read the leading
                                                ' fraction the same way pizza options do.
                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Or
                                                    RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.5
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Then
                                                        If NumeroSequenciaMoventra = 0 Then
                                                            MontMOVENTRAPrincipal2.QUANT = 0.334
                                                        Else
                                                            MontMOVENTRAPrincipal2.QUANT = 0.333
                                                        End If
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.25
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.2
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "3/4" Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.75
                                                    End If

                                                    If MontMOVENTRAPrincipal2.QUANT > 0 And MontMOVENTRAPrincipal2.QUANT < 1 Then
                                                        MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                    Else
                                                        MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False)) / MontMOVENTRAPrincipal2.QUANT
                                                    End If
                                                    MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR
                                                Else
                                                    ' Without a leading fraction, the option keeps its
                                                    ' own quantity and full price.
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                    MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR
                                                End If
                                                ' Unlike the PIZZAS path, the counter moves for
                                                ' every non-pizza option line, fraction or not.
                                                NumeroSequenciaMoventra = NumeroSequenciaMoventra + 1
                                            End If
                                        Else
                                            ' This branch is reached when more than six options
                                            ' resolved to PIZZAS. The fraction reading is the same
                                            ' as above.
                                            If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Or
                                                    RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Then
                                                    MontMOVENTRAPrincipal2.QUANT = 0.5
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Then
                                                    If NumeroSequenciaMoventra = 0 Then
                                                        MontMOVENTRAPrincipal2.QUANT = 0.334
                                                    Else
                                                        MontMOVENTRAPrincipal2.QUANT = 0.333
                                                    End If
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Then
                                                    MontMOVENTRAPrincipal2.QUANT = 0.25
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                    MontMOVENTRAPrincipal2.QUANT = 0.2
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "3/4" Then
                                                    MontMOVENTRAPrincipal2.QUANT = 0.75
                                                End If
                                                ' Here the counter moves before the price is set.
                                                ' Pricing does not read the counter, so the order of
                                                ' these steps does not change VALOR.
                                                NumeroSequenciaMoventra = NumeroSequenciaMoventra + 1
                                                If MontMOVENTRAPrincipal2.QUANT > 0 And MontMOVENTRAPrincipal2.QUANT < 1 Then
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                Else
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False)) / MontMOVENTRAPrincipal2.QUANT
                                                End If
                                                MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR
                                            Else
                                                ' Without a fraction, QUANT is the option's
                                                ' quantity, and at 1 or above the price is divided
                                                ' by it. Example: price 10.00 and quantity 2 give
                                                ' VALOR 5.00.
                                                If MontMOVENTRAPrincipal2.QUANT > 0 And MontMOVENTRAPrincipal2.QUANT < 1 Then
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                Else
                                                    MontMOVENTRAPrincipal2.VALOR = mCdec(RetornaValorFormatado(Opc.price, False)) / MontMOVENTRAPrincipal2.QUANT
                                                End If
                                                MontMOVENTRAPrincipal2.VALORREAL = MontMOVENTRAPrincipal2.VALOR

                                            End If
                                            ' MAIOR is refreshed from the product and cleared to
                                            ' "N" for whole or zero quantities, so only fractional
                                            ' lines keep "S". This reset runs only in the branch
                                            ' without a pizza share.
                                            MontMOVENTRAPrincipal2.MAIOR = mCstr(ProdutoOpcao.Maior)
                                            If MontMOVENTRAPrincipal2.MAIOR = "S" And (MontMOVENTRAPrincipal2.QUANT >= 1 Or MontMOVENTRAPrincipal2.QUANT = 0) Then
                                                MontMOVENTRAPrincipal2.MAIOR = "N"
                                            End If
                                        End If
                                        MontMOVENTRAPrincipal2.Aplicacao = "I"
                                        MontMOVENTRAPrincipal2.CLIENTE = XEntrega.CLIENTE
                                        MontMOVENTRAPrincipal2.DATAC = XEntrega.DATAC
                                        MontMOVENTRAPrincipal2.EMPRESA = "1"
                                        MontMOVENTRAPrincipal2.FUNCIONAR = Operador
                                        MontMOVENTRAPrincipal2.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                        MontMOVENTRAPrincipal2.NomeVended = NomeOperador
                                        ' Item.instructions is trimmed directly here, so it must
                                        ' not be Nothing. When it has text, the instructions
                                        ' appear after the complement, which already starts with
                                        ' them.
                                        MontMOVENTRAPrincipal2.OBS = ComplementoOBSAdd + IIf(Item.instructions.Trim.Length > 0, "\" & Item.instructions, "")
                                        ' Pickup orders tag every option line so the kitchen print
                                        ' shows the counter pickup.
                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                            ' The marker is appended directly after the OBS.
                                            ' Example: with no instructions and no codeless
                                            ' options, the complement is "\" and OBS becomes "\Vem
                                            ' Buscar\".
                                            MontMOVENTRAPrincipal2.OBS = MontMOVENTRAPrincipal2.OBS & "Vem Buscar\"
                                        End If
                                        MontMOVENTRAPrincipal2.PROCESSADO = "N"
                                        MontMOVENTRAPrincipal2.CANCELA = ""
                                        MontMOVENTRAPrincipal2.CODOBS = ""
                                        MontMOVENTRAPrincipal2.COMBO = ""
                                        ' Option lines also fill the third kitchen and print slots
                                        ' (COZC, IMPRC), which main lines leave unset.
                                        MontMOVENTRAPrincipal2.COZA = mCstr(ProdutoOpcao.COZINHA)
                                        MontMOVENTRAPrincipal2.COZB = mCstr(ProdutoOpcao.COZINHE)
                                        MontMOVENTRAPrincipal2.COZC = mCstr(ProdutoOpcao.COZINHI)
                                        MontMOVENTRAPrincipal2.DEPART = mCstr(ProdutoOpcao.DEPART)
                                        MontMOVENTRAPrincipal2.FISCAL = mCstr(ProdutoOpcao.FISCAL)
                                        MontMOVENTRAPrincipal2.GRUPO = ""
                                        MontMOVENTRAPrincipal2.IMPRA = mCstr(ProdutoOpcao.IMPRESSO)
                                        MontMOVENTRAPrincipal2.IMPRB = mCstr(ProdutoOpcao.IMPRESSE)
                                        MontMOVENTRAPrincipal2.IMPRC = mCstr(ProdutoOpcao.IMPRESSI)
                                        MontMOVENTRAPrincipal2.IMPRESSE = "X"
                                        MontMOVENTRAPrincipal2.IMPRESSO = "X"
                                        MontMOVENTRAPrincipal2.IMPRESSI = "X"
                                        MontMOVENTRAPrincipal2.impresseWinVideo = "X"
                                        MontMOVENTRAPrincipal2.impressoWinVideo = "X"
                                        ' MAIOR passes through mCstr once more before the line is
                                        ' stored.
                                        MontMOVENTRAPrincipal2.MAIOR = mCstr(MontMOVENTRAPrincipal2.MAIOR)
                                        MontMOVENTRAPrincipal2.MAQUINO = VMaquina
                                        MontMOVENTRAPrincipal2.NOMEPROD = mCstr(ProdutoOpcao.NOME)
                                        MontMOVENTRAPrincipal2.TIPO = "0"
                                        MontMOVENTRAPrincipal2.WINVIDEO = ""
                                        ' Option lines take the product name as descriptive text,
                                        ' whereas main lines use the item's instructions.
                                        MontMOVENTRAPrincipal2.DESCRITIVO = ProdutoOpcao.NOME
                                        MontMOVENTRAPrincipal2.INDICEAGRU = Item.IndiceAgru
                                        ' Option lines are stamped with VALOBS 0.
                                        MontMOVENTRAPrincipal2.VALOBS = 0
                                        TMoventra.Add(MontMOVENTRAPrincipal2)
                                    End If
                                Next
                            Next
                        Else
                            ' This branch handles items where no option resolved to a PIZZAS
                            ' product.
                            If mCstr(Item.instructions).Trim.Length > 0 Then
                                ComplementoOBSAdd = Item.instructions & "\"
                            Else
                                ComplementoOBSAdd = ""
                            End If
                            For Each Opc In Item.options
                                If RetornaSomenteNumero(Opc.CodigoProduto).Length = 0 Then
                                    ' Codeless options travel only as text in this branch too.
                                    ComplementoOBSAdd = ComplementoOBSAdd & Opc.name & "\"
                                End If
                            Next
                            ' As in the pizza branch, each unit of the parent repeats all of its
                            ' option lines.
                            For y = 1 To mCdec(Item.quantity)
                                For Each Opc In Item.options
                                    Dim ProdutoOpcao As New ProdutoTaltatix
                                    If RetornaSomenteNumero(Opc.CodigoProduto).Length > 0 Then
                                        ProdutoOpcao = ProdutoOpcao.RetornaProduto(RetornaSomenteNumero(Opc.CodigoProduto), 1, "", 0, "", Nothing, False, False)
                                    End If
                                    If ProdutoOpcao.CODIGO > 0 Then
                                        Dim MontMOVENTRAOpcao As New MovEntra
                                        MontMOVENTRAOpcao.idvinculo = Opc.IdVinculo
                                        ' NUMERO is taken before the counter moves. Options
                                        ' without a leading fraction all share the current number.
                                        MontMOVENTRAOpcao.NUMERO = NumeroSequenciaMoventra
                                        MontMOVENTRAOpcao.PRODUTO = ProdutoOpcao.CODIGO
                                        MontMOVENTRAOpcao.MAIOR = ProdutoOpcao.Maior
                                        ' The quantity goes through mCdec only, without the
                                        ' RetornaValorFormatado step the pizza branch applies to
                                        ' option quantities.
                                        MontMOVENTRAOpcao.QUANT = mCdec(Opc.quantity)
                                        If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Or
                                                    RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Or RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                            If RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/2" Then
                                                MontMOVENTRAOpcao.QUANT = 0.5
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/3" Then
                                                If NumeroSequenciaMoventra = 0 Then
                                                    MontMOVENTRAOpcao.QUANT = 0.334
                                                Else
                                                    MontMOVENTRAOpcao.QUANT = 0.333
                                                End If
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/4" Then
                                                MontMOVENTRAOpcao.QUANT = 0.25
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "1/5" Then
                                                MontMOVENTRAOpcao.QUANT = 0.2
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Opc.name), 1, 5)) = "3/4" Then
                                                MontMOVENTRAOpcao.QUANT = 0.75
                                            End If
                                            ' In this branch the counter moves only for fraction
                                            ' lines.
                                            NumeroSequenciaMoventra = NumeroSequenciaMoventra + 1
                                            ' When the option has no price of its own, the line
                                            ' takes the parent item's price. Example: option 0.00
                                            ' and item 30.00 give VALOR 30.00.
                                            If MontMOVENTRAOpcao.QUANT > 0 Then
                                                If mCdec(RetornaValorFormatado(Opc.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                ElseIf mCdec(RetornaValorFormatado(Item.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                                                End If
                                            Else
                                                ' This arm repeats the QUANT > 0 arm, so the chosen
                                                ' price does not depend on QUANT. With both prices
                                                ' at 0 or below, VALOR keeps what the new line held.
                                                If mCdec(RetornaValorFormatado(Opc.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                ElseIf mCdec(RetornaValorFormatado(Item.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                                                End If
                                            End If
                                            MontMOVENTRAOpcao.VALORREAL = MontMOVENTRAOpcao.VALOR
                                        Else
                                            ' Options without a leading fraction use the same
                                            ' price fallback, from option price to item price.
                                            If MontMOVENTRAOpcao.QUANT > 0 Then
                                                If mCdec(RetornaValorFormatado(Opc.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                ElseIf mCdec(RetornaValorFormatado(Item.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                                                End If
                                            Else
                                                If mCdec(RetornaValorFormatado(Opc.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Opc.price, False))
                                                ElseIf mCdec(RetornaValorFormatado(Item.price, False)) > 0 Then
                                                    MontMOVENTRAOpcao.VALOR = mCdec(RetornaValorFormatado(Item.price, False))
                                                End If
                                            End If
                                            MontMOVENTRAOpcao.VALORREAL = MontMOVENTRAOpcao.VALOR
                                        End If
                                        ' Example: a product with Maior "S" on a line with QUANT
                                        ' 0.5 keeps "S", while QUANT 1 or 0 turns it to "N".
                                        MontMOVENTRAOpcao.MAIOR = mCstr(ProdutoOpcao.Maior)
                                        If MontMOVENTRAOpcao.MAIOR = "S" And (MontMOVENTRAOpcao.QUANT >= 1 Or MontMOVENTRAOpcao.QUANT = 0) Then
                                            MontMOVENTRAOpcao.MAIOR = "N"
                                        End If
                                        MontMOVENTRAOpcao.Aplicacao = "I"
                                        MontMOVENTRAOpcao.CLIENTE = XEntrega.CLIENTE
                                        MontMOVENTRAOpcao.DATAC = XEntrega.DATAC
                                        MontMOVENTRAOpcao.EMPRESA = "1"
                                        MontMOVENTRAOpcao.FUNCIONAR = Operador
                                        MontMOVENTRAOpcao.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                        MontMOVENTRAOpcao.NomeVended = NomeOperador
                                        ' This branch joins the instructions with "/", where the
                                        ' pizza branch uses "\".
                                        MontMOVENTRAOpcao.OBS = ComplementoOBSAdd + IIf(Item.instructions.Trim.Length > 0, "/" & Item.instructions, "")
                                        ' For pickup, the OBS built above is replaced by the
                                        ' complement text plus the pickup marker.
                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                            If ComplementoOBSAdd.Length > 0 Then
                                                ' For pickup, the instructions tail added above is
                                                ' dropped. Example: complement "X\" gives OBS
                                                ' "X\\Vem Buscar\".
                                                MontMOVENTRAOpcao.OBS = ComplementoOBSAdd & "\Vem Buscar\"
                                            Else
                                                ' With no complement text, OBS is only the pickup
                                                ' marker.
                                                MontMOVENTRAOpcao.OBS = "Vem Buscar\"
                                            End If
                                        End If
                                        MontMOVENTRAOpcao.PROCESSADO = "N"
                                        MontMOVENTRAOpcao.CANCELA = ""
                                        MontMOVENTRAOpcao.CODOBS = ""
                                        MontMOVENTRAOpcao.COMBO = ""
                                        MontMOVENTRAOpcao.COZA = mCstr(ProdutoOpcao.COZINHA)
                                        MontMOVENTRAOpcao.COZB = mCstr(ProdutoOpcao.COZINHE)
                                        MontMOVENTRAOpcao.COZC = mCstr(ProdutoOpcao.COZINHI)
                                        MontMOVENTRAOpcao.DEPART = mCstr(ProdutoOpcao.DEPART)
                                        MontMOVENTRAOpcao.FISCAL = mCstr(ProdutoOpcao.FISCAL)
                                        MontMOVENTRAOpcao.GRUPO = ""
                                        MontMOVENTRAOpcao.IMPRA = mCstr(ProdutoOpcao.IMPRESSO)
                                        MontMOVENTRAOpcao.IMPRB = mCstr(ProdutoOpcao.IMPRESSE)
                                        MontMOVENTRAOpcao.IMPRC = mCstr(ProdutoOpcao.IMPRESSI)
                                        MontMOVENTRAOpcao.IMPRESSE = "X"
                                        MontMOVENTRAOpcao.IMPRESSO = "X"
                                        MontMOVENTRAOpcao.IMPRESSI = "X"
                                        MontMOVENTRAOpcao.impresseWinVideo = "X"
                                        MontMOVENTRAOpcao.impressoWinVideo = "X"
                                        MontMOVENTRAOpcao.MAIOR = mCstr(MontMOVENTRAOpcao.MAIOR)
                                        MontMOVENTRAOpcao.MAQUINO = VMaquina
                                        MontMOVENTRAOpcao.NOMEPROD = mCstr(ProdutoOpcao.NOME)
                                        MontMOVENTRAOpcao.TIPO = "0"
                                        MontMOVENTRAOpcao.WINVIDEO = ""
                                        ' As in the pizza branch, the descriptive text is the
                                        ' product name.
                                        MontMOVENTRAOpcao.DESCRITIVO = ProdutoOpcao.NOME
                                        MontMOVENTRAOpcao.INDICEAGRU = Item.IndiceAgru
                                        MontMOVENTRAOpcao.VALOBS = 0
                                        TMoventra.Add(MontMOVENTRAOpcao)
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            Next
            'inclui indice A e já coloca o B quando somar uma quantidade de 1
            Dim QtdInicial As Double = 0
            ' Letters every line in TMoventra, including lines it held before this call. It
            ' overwrites the INDICEAGRU copied from the item. One letter covers lines until their
            ' running quantity reaches 1; then the next letter starts. Example: quantities 0.5,
            ' 0.5, 1 get A, A, B. Three thirds of 0.334, 0.333 and 0.333 make 1.000, so all three
            ' get A.
            For Each Moventrain In TMoventra
                ' Chr maps the counter to letters: 65 gives "A" and 66 gives "B".
                Moventrain.INDICEAGRU = Chr(IndiceAgru)
                ' Each line's QUANT is read through mCdec before it is added to the running sum.
                QtdInicial = QtdInicial + mCdec(Moventrain.QUANT)
                ' Any excess is not carried over. Example: 0.75 then 0.5 reach 1.25 and reset to
                ' 0, so the next line starts a fresh letter with no leftover 0.25.
                If QtdInicial >= 1 Then
                    QtdInicial = 0
                    ' The next line, if any, starts the next letter.
                    IndiceAgru = IndiceAgru + 1
                End If
            Next
        Catch ex As Exception
            ' Throw without an operand keeps the original stack trace. Fields already set on
            ' XEntrega and lines already added to TMoventra stay in place when the exception
            ' leaves.
            Throw
        End Try
    End Function

End Class
End Namespace
