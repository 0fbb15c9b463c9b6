' Converts one order held in a PEDIDO into a delivery record (Entrega), a customer record and a
' list of MovEntra item lines. The single method works in a fixed sequence. It copies header and
' money fields into XEntrega, then resolves or inserts the customer keyed on the phone. It spreads
' "|"-joined product codes over up to five flavour slots, and finally walks every item to append
' MovEntra lines to TMoventra. Counters that span the whole order (xcontador, Letra) number and
' group those lines, so items are handled in the order PRODUTOS yields them.
Imports Integracao.ELREBEX

Namespace ELREBEX
''' <summary>
''' Keeps no fields, so all state lives in locals of the method or in the objects passed to it.
''' </summary>
Public Class Funcoes

    ''' <summary>
    ''' Fills XEntrega from XPedido and may rewrite XPedido.TOTALCONTA and, per item, OBSERVACAO,
    ''' the CODIGOPDV slots, QUANTIDADEFRACAO and IdVinculo. The item lines leave the method by
    ''' being appended to TMoventra.
    ''' </summary>
    Public Function RetornaEntregaELREBEX(ByVal XPedido As PEDIDO, ByVal XEntrega As Entrega, TMoventra As List(Of MovEntra), XCliente As Clientes)
        ' An exception anywhere stops the conversion at that point and is absorbed by the empty
        ' Catch, so fields already set on XEntrega and lines already added to TMoventra stay as
        ' they are.
        Try


            ' The constants here and below are the same for every order; after this header block
            ' only RETIRARBALCAO, TARIFA, FORMA, FORMACARTAO, CLIENTE and cpf are assigned
            ' conditionally.
            XEntrega.Aplicacao = "I"

            XEntrega.Plataforma = "ELREBEX"
            XEntrega.TipoDelivery = ""

            XEntrega.NumeroPedidoDelivery = mCstr(XPedido.NUMEROPEDIDO)

            XEntrega.BAIRRO = mCstr(XPedido.BAIRRO)
            XEntrega.BAIXA = "N"
            XEntrega.CELULAR = mCstr(XPedido.TELEFONE)
            XEntrega.Cidade = mCstr(XPedido.CIDADE)


            ' The customer key is the phone passed through RetornaSomenteNumero; the same value
            ' drives the customer lookup and insert below, so two orders with the same phone give
            ' the same key.
            XEntrega.IdClienteIntegracao = RetornaSomenteNumero(mCstr(XPedido.TELEFONE))


            XEntrega.cpf = ""

            ' The date comes from the first ten characters of DATAHORA and the time from the first
            ' five characters of the current TimeOfDay text, so the stamp joins the order's date
            ' with the moment of import; CType follows the current culture and text it cannot
            ' convert throws, ending the method through the Catch.
            XEntrega.DATAC = CType(Mid(XPedido.DATAHORA, 1, 10) + " " + Mid(CStr(TimeOfDay), 1, 5), Date)

            XEntrega.DATAENTREGA = XEntrega.DATAC

            XEntrega.EMPRESA = "W"

        XEntrega.Endereco = mCstr(XPedido.ENDERECO)

        XEntrega.Complement = ""
        XEntrega.Reference = ""

        XEntrega.Latitude = mCstr(XPedido.LATITUDE)
        XEntrega.Longitude = mCstr(XPedido.LONGITUDE)

            XEntrega.Expedido = "N"

            XEntrega.FIADO = "N"
            XEntrega.FONE = mCstr(XPedido.TELEFONE)
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Operador


            ' The TimeSpan text has the form hh:mm:ss.fffffff for a time within one day, so the
            ' first five characters give "hh:mm".
            XEntrega.HORA = Mid((Now.TimeOfDay).ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""

            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            XEntrega.NOMCLIENTE = mCstr(XPedido.NOME)
            XEntrega.Nome = mCstr(XPedido.NOME)

            XEntrega.UF = mCstr(XPedido.ESTADO)

            ' Recebimento receives the payment code, and NomeRecebimento and PedidoPago are passed
            ' to PegaCodigoFinalizadora as arguments; only Recebimento and NomeRecebimento are
            ' read afterwards.
            Dim Recebimento As String = ""
            Dim NomeRecebimento As String = ""
            Dim PedidoPago As Boolean = False

            XEntrega.OBS = mCstr(XPedido.OBSERVACAO)

            XEntrega.PorcentTaxa = 0


            XEntrega.RETIRARBALCAO = "N"


            ' A counter pickup is recognised only when the trimmed address is exactly "-" and the
            ' untrimmed freight text is exactly "-"; RETIRARBALCAO "S" later adds "Vem Buscar" to
            ' the notes of lines built from add-ons.
            If XPedido.ENDERECO.Trim = "-" And XPedido.VALORFRETE = "-" Then
                XEntrega.RETIRARBALCAO = "S"
            End If


            XEntrega.SitCancela = ""


            ' A zero total is rebuilt from the items: the sum of PRECOVENDA × QUANTIDADE, then
            ' plus ACRESCIMO and VALORFRETE minus DESCONTO. Items 10 × 2 and 5 × 1 with freight 5
            ' and discount 3 give 25, then 27, written back as text into TOTALCONTA, which all
            ' later figures read.
            If mCdec(RetornaValorFormatado(XPedido.TOTALCONTA, False)) = 0 Then
                XPedido.TOTALCONTA = CStr(XPedido.PRODUTOS.Sum(Function(e) mCdec(RetornaValorFormatado(e.PRECOVENDA, False)) * mCdec(RetornaValorFormatado(e.QUANTIDADE, False))))

                XPedido.TOTALCONTA = CStr((mCdec(RetornaValorFormatado(XPedido.TOTALCONTA, False)) + mCdec(RetornaValorFormatado(XPedido.ACRESCIMO, False))) + mCdec(RetornaValorFormatado(XPedido.VALORFRETE, False)) - mCdec(RetornaValorFormatado(XPedido.DESCONTO, False)))
            End If


            ' SUBTOTAL recovers the products value by undoing the extras, TOTALCONTA − ACRESCIMO −
            ' VALORFRETE + DESCONTO; the 27 above gives 27 − 0 − 5 + 3 = 25. Every figure is
            ' filtered by RetornaSomenteNumeroVirgulaPonto before conversion, unlike in the
            ' rebuild above.
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.TOTALCONTA), False)) - mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.ACRESCIMO), False)) - mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.VALORFRETE), False)) + mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.DESCONTO), False))

        ' TARIFA gathers the charges beyond the products, freight plus surcharge, which is 5 in
        ' the example.
        XEntrega.TARIFA = mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.VALORFRETE), False)) + mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.ACRESCIMO), False))

            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.DESCONTO), False))
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.TOTALCONTA), False))

            ' Any part of TOTAL above SUBTOTAL − DESCONTO + TARIFA is folded into TARIFA so the
            ' three add back to TOTAL: TOTAL 30, SUBTOTAL 20, DESCONTO 0 and TARIFA 5 leave an
            ' excess of 5, raising TARIFA to 10. A TOTAL below that sum is left as it is.
            If XEntrega.TOTAL > XEntrega.SUBTOTAL - XEntrega.DESCONTO + XEntrega.TARIFA Then
                XEntrega.TARIFA = XEntrega.TARIFA + (XEntrega.TOTAL - (XEntrega.SUBTOTAL - XEntrega.DESCONTO + XEntrega.TARIFA))
            End If


            ' TROCO comes from TROCOPARA; when positive it replaces TOTAL as the amount written
            ' into FORMA below.
            XEntrega.TROCO = mCdec(RetornaValorFormatado(RetornaSomenteNumeroVirgulaPonto(XPedido.TROCOPARA), False))

            XEntrega.SITUACAOPGTO = "N"



            ' The payment code is resolved for the "ELREBEX" platform from the order's payment
            ' form and total; the name in NomeRecebimento is appended to FORMACARTAO in either
            ' branch below.
            Recebimento = PegaCodigoFinalizadora(XPedido.FORMAPAGAMENTO, NomeRecebimento, "ELREBEX", mCdec(RetornaValorFormatado(XPedido.TOTALCONTA, False)), 0, PedidoPago, "", "", "", False)

            If XEntrega.TROCO > 0 Then

                ' FORMA is the payment code followed by the amount right-aligned in eight
                ' characters: Space(6) pads the formatted number and Right keeps the last eight,
                ' so "50.00" becomes three spaces plus "50.00", while a formatted amount longer
                ' than eight characters keeps only its rightmost eight. Separators follow the
                ' current culture.
                XEntrega.FORMA = Recebimento & Right(Space(6) + FormatNumber(XEntrega.TROCO, 2, , , ), 8)
                XEntrega.FORMACARTAO += NomeRecebimento

            ElseIf XEntrega.TOTAL >= 0 Then
                ' Without change the TOTAL is written, formatted with no digit grouping and
                ' trimmed before padding; a negative TOTAL matches neither branch and leaves FORMA
                ' and FORMACARTAO unassigned.
                XEntrega.FORMA = Recebimento & Right(Space(6) + Trim(FormatNumber(XEntrega.TOTAL, 2, , , TriState.False)), 8)
                XEntrega.FORMACARTAO += NomeRecebimento
            End If

        ' The customer is searched only by IdClienteIntegracao, every other argument being zero or
        ' empty, and the result replaces the XCliente reference for the rest of the method.
        XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "")
        ' A CODIGO that mCint turns into 0 means no match, so a new customer is built from the
        ' delivery fields; ENDERENT joins the address with Complement, which is empty here, so it
        ' ends in " - ".
        If mCint(XCliente.CODIGO, 0) = 0 Then
            XCliente.BAIRRO = XEntrega.BAIRRO
        XCliente.CELULAR = XEntrega.CELULAR
        XCliente.CEP = XEntrega.CEP
        XCliente.CIDADE = XEntrega.Cidade
        XCliente.ESTADO = XEntrega.UF
        XCliente.CPF = XEntrega.cpf
        XCliente.EMAIL = ""
        XCliente.ENDER = XEntrega.Endereco
        XCliente.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
        XCliente.NUMERO = ""
        XCliente.FIDELIZACAO = 0
        XCliente.FIDELIZADO = "N"
        XCliente.IdClienteELREBEX = XEntrega.IdClienteIntegracao
        XCliente.FONE = XEntrega.FONE
        XCliente.NOME = XEntrega.NOMCLIENTE
        XCliente.OBSCLI = ""
        XCliente.RG = ""

        XCliente.SITUACAO = "A"

        Dim XCodCli As Long


            ' XEntrega.CLIENTE is assigned only when InsereCliente returns a positive code;
            ' otherwise it keeps its previous value, and every MovEntra line below copies whatever
            ' it holds.
            XCodCli = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", XEntrega.IdClienteIntegracao, "", "", "", "", "", "", "", "", "", "")
            If XCodCli > 0 Then
            XEntrega.CLIENTE = XCodCli
        End If

        Else
            ' An existing customer supplies both the code and the CPF, replacing the empty cpf set
            ' earlier.
            XEntrega.CLIENTE = XCliente.CODIGO
            XEntrega.cpf = XCliente.CPF
        End If

            ' Order-wide counters for the item loop: xcontador numbers items from 1 and becomes
            ' IdVinculo, and Letra starts at 65 so Chr(Letra) gives "A", "B" and so on for
            ' INDICEAGRU. NumeroReal numbers lines inside one item, and NumeroAgrup sums their
            ' quantities to decide when the letter moves. Letra and xcontador are never reset
            ' between items.
            Dim xcontador As Integer = 0
            Dim Letra As Integer = 65
            Dim NumeroReal As Integer = 0
            Dim NumeroAgrup As Double = 0
            ' TNumero receives each NumeroReal given to a main flavour line; the Integer is
            ' converted to String on Add.
            Dim TNumero As New List(Of String)

            ' The first pass prepares the items for the second: it merges the order note into each
            ' item note and spreads "|"-joined codes over the five code slots.
            For Each XItem In XPedido.PRODUTOS
                ' An item with its own note keeps it in front, joined by a backslash, so "no
                ' onion" with order note "ring bell" becomes "no onion\ring bell"; an item without
                ' one takes the order note alone.
                If mCstr(XItem.OBSERVACAO).Trim.Length > 0 Then
                    XItem.OBSERVACAO = (mCstr(XItem.OBSERVACAO) & "\" & XEntrega.OBS)
                Else
                XItem.OBSERVACAO = XEntrega.OBS
            End If



                ' Only codes containing "|" are split; a single code stays in CODIGOPDV as
                ' received and QUANTIDADEFRACAO keeps whatever value the item already carried.
                If XItem.CODIGOPDV.IndexOf("|") >= 0 Then
                    Dim XPartes() As String = Split(XItem.CODIGOPDV, "|")
                If Not IsNothing(XPartes) Then
                    If XPartes.Count > 0 Then
                        Dim iteracao As Integer = 0

                        ' Parts for which RetornaSomenteNumero returns an empty string are skipped
                        ' without advancing iteracao, so they take no slot.
                        For Each xCod As String In XPartes
                            If RetornaSomenteNumero(xCod.Trim).Length > 0 Then
                                Dim XProd As New ProdutoTaltatix


                                If TemNumeroESomenteNumero(xCod) = True Then
                                    ' A part made only of digits is looked up as a product, and
                                    ' one whose Vinculo is "PIZZAS" in any letter case tags the
                                    ' whole item "PIZZAS"; this lookup passes "FORM1" where the
                                    ' later lookups pass an empty string.
                                    XProd = XProd.RetornaProduto(mCint(RetornaSomenteNumero(xCod), 7), 1, "", 0, "FORM1", Nothing, False, False)
                                End If
                                If TemNumeroESomenteNumero(xCod) = True AndAlso XProd.CODIGO > 0 AndAlso XProd.Vinculo.ToUpper = "PIZZAS" Then
                                    XItem.vinculo = "PIZZAS"
                                End If

                                ' The part's position picks its slot and QUANTIDADEFRACAO is
                                ' overwritten each time, so it ends as the share for the number of
                                ' parts used: "12|34|56" fills CODIGOPDV, CODIGOPDV1 and
                                ' CODIGOPDV2 and leaves 0.333. A sixth or later part advances
                                ' iteracao but is not stored.
                                If iteracao = 0 Then

                                    XItem.CODIGOPDV = RetornaSomenteNumero(xCod)
                                    XItem.QUANTIDADEFRACAO = 1

                            End If
                            If iteracao = 1 Then
                                    XItem.CODIGOPDV1 = RetornaSomenteNumero(xCod)
                                    XItem.QUANTIDADEFRACAO = 0.5
                            End If

                            If iteracao = 2 Then
                                    XItem.CODIGOPDV2 = RetornaSomenteNumero(xCod)
                                    XItem.QUANTIDADEFRACAO = 0.333
                            End If

                            If iteracao = 3 Then
                                    XItem.CODIGOPDV3 = RetornaSomenteNumero(xCod)
                                    XItem.QUANTIDADEFRACAO = 0.25
                            End If

                            If iteracao = 4 Then
                                    XItem.CODIGOPDV4 = RetornaSomenteNumero(xCod)
                                    XItem.QUANTIDADEFRACAO = 0.20
                            End If
                                iteracao += 1

                        End If

                        Next

                    End If
                End If
                End If
            Next


            ' The second pass emits the MovEntra lines; each item restarts NumeroAgrup and
            ' NumeroReal but continues the order-wide xcontador and Letra.
            For Each XItem In XPedido.PRODUTOS
                Dim NumeroRealChar As String = ""

                xcontador += 1
                NumeroAgrup = 0
                NumeroReal = 0

                Dim VConsumacao As Double = 0
                Dim VNumMaiores As Integer = 0

                ' The same IdVinculo goes to the item and to each of its add-ons, tying every line
                ' produced below back to the item that made it.
                XItem.IdVinculo = xcontador

                If Not IsNothing(XItem.ACOMPANHAMENTOS) Then

                    For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS

                        Xacompanhamentos.IdVinculo = xcontador

                        Dim Prodacomp As New ProdutoTaltatix

                        ' This add-on pass only classifies: VNumMaiores counts add-ons whose
                        ' digit-only code is a product linked to "PIZZAS", and that count decides
                        ' below whether flavours come from the code slots or from the add-ons.
                        If TemNumeroESomenteNumero(Xacompanhamentos.CODIGOPDV) = True Then
                            Prodacomp = Prodacomp.RetornaProduto(mCint(RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV), 7), 1, "", 0, "FORM1", Nothing, False, False)
                        End If


                        If TemNumeroESomenteNumero(Xacompanhamentos.CODIGOPDV) = True AndAlso Prodacomp.CODIGO > 0 AndAlso Prodacomp.Vinculo.ToUpper = "PIZZAS" Then
                            VNumMaiores += 1
                            Xacompanhamentos.vinculo = "PIZZAS"
                        End If

                        ' When the item has a positive PRECOTOTAL, each add-on's VALOR is set to 0
                        ' before anything reads it, so the observations and add-on lines built
                        ' later from VALOR carry no price of their own.
                        If mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False)) > 0 Then
                            Xacompanhamentos.VALOR = 0
                        End If

                    Next

                End If


                ' VConsumacao is the share each flavour line gets. It is taken from the number of
                ' PIZZAS add-ons or from QUANTIDADEFRACAO, whichever matches first down the chain,
                ' and six PIZZAS add-ons give 0.167. When nothing matches it stays 0, and the main
                ' flavour lines use QUANTIDADE instead.
                If VNumMaiores = 1 Or XItem.QUANTIDADEFRACAO = 1 Then
                    VConsumacao = 1
                ElseIf VNumMaiores = 2 Or XItem.QUANTIDADEFRACAO = 0.5 Then
                    VConsumacao = 0.5
                ElseIf VNumMaiores = 3 Or XItem.QUANTIDADEFRACAO = 0.333 Then
                    VConsumacao = 0.333
                ElseIf VNumMaiores = 4 Or XItem.QUANTIDADEFRACAO = 0.25 Then
                    VConsumacao = 0.25
                ElseIf VNumMaiores = 5 Or XItem.QUANTIDADEFRACAO = 0.2 Then
                    VConsumacao = 0.2
                ElseIf VNumMaiores = 6 Then
                    VConsumacao = 0.167
                End If


                ' Slots 1 to 5 map to CODIGOPDV through CODIGOPDV4; a slot that is empty or not
                ' purely numeric skips the lookup, leaving Prod as a newly constructed
                ' ProdutoTaltatix.
                For YY = 1 To 5


                    Dim Prod As New ProdutoTaltatix
                    Dim XCodPdv As String = ""

                    If YY = 1 Then
                        XCodPdv = XItem.CODIGOPDV

                    ElseIf YY = 2 Then
                        XCodPdv = XItem.CODIGOPDV1

                    ElseIf YY = 3 Then
                        XCodPdv = XItem.CODIGOPDV2

                    ElseIf YY = 4 Then
                        XCodPdv = XItem.CODIGOPDV3
                    ElseIf YY = 5 Then
                        XCodPdv = XItem.CODIGOPDV4

                    End If


                    If TemNumeroESomenteNumero(XCodPdv) = True Then

                        Prod = Prod.RetornaProduto(mCint(RetornaSomenteNumero(XCodPdv), 7), 1, "", 0, "", Nothing, False, False)

                    End If

                    ' NumeroRealChar restarts from the item note for every slot, before either
                    ' branch builds on it.
                    NumeroRealChar = mCstr(XItem.OBSERVACAO)

                    ' A main flavour line is written for each slot whose product exists, but only
                    ' when no add-on is a "PIZZAS" product; with such add-ons the slots are
                    ' ignored and the add-ons become the lines in the branch further down.
                    If (Prod.CODIGO > 0) And VNumMaiores = 0 Then


                        ' NumeroReal counts this item's flavour lines from 1, and the add-on lines
                        ' attached below reuse it, so they share their flavour's NUMERO.
                        NumeroReal += 1

                        TNumero.Add(NumeroReal)


                        Dim Mov As New MovEntra
                        Mov.idvinculo = XItem.IdVinculo


                        Mov.NUMERO = NumeroReal
                        ' QUANT takes the share from VConsumacao when one matched, so a two-code
                        ' item gives two lines of 0.5; otherwise the item QUANTIDADE is used
                        ' unchanged.
                        If VConsumacao > 0 Then
                            Mov.QUANT = VConsumacao
                        Else
                            Mov.QUANT = mCdec(RetornaValorFormatado(XItem.QUANTIDADE, False))
                        End If

                        ' Unit price order: PRECOVENDA when positive, else PRECOTOTAL divided by
                        ' QUANTIDADE when both are positive (40 over 2 gives 20), else 0. Every
                        ' flavour line of a split item gets this same VALOR.
                        If mCdec(RetornaValorFormatado(XItem.PRECOVENDA, False)) > 0 Then
                            Mov.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOVENDA, False))
                        Else

                            If mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False)) > 0 And mCdec(RetornaValorFormatado(XItem.QUANTIDADE, False)) > 0 Then
                                Mov.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False)) / mCdec(RetornaValorFormatado(XItem.QUANTIDADE, False))
                            Else
                                Mov.VALOR = 0
                            End If
                        End If

                        Mov.VALORREAL = Mov.VALOR

                        Mov.PRODUTO = Prod.CODIGO
                        Mov.Aplicacao = "I"
                        Mov.CLIENTE = XEntrega.CLIENTE
                        Mov.DATAC = XEntrega.DATAC
                        Mov.EMPRESA = "1"
                        Mov.FUNCIONAR = Operador
                        Mov.HORA = Mid((Now.TimeOfDay).ToString, 1, 5)
                        Mov.NomeVended = NomeOperador
                        Mov.OBS = NumeroRealChar
                        Mov.PROCESSADO = "N"
                        Mov.CANCELA = ""
                        Mov.CODOBS = ""
                        Mov.COMBO = ""
                        Mov.COZA = mCstr(Prod.COZINHA)
                        Mov.COZB = mCstr(Prod.COZINHE)
                        Mov.DEPART = mCstr(Prod.DEPART)
                        Mov.FISCAL = mCstr(Prod.FISCAL)
                        Mov.GRUPO = ""
                        Mov.IMPRA = mCstr(Prod.IMPRESSO)
                        Mov.IMPRB = mCstr(Prod.IMPRESSE)
                        ' The print-control fields are set to "X" on each line built here, while
                        ' the product's own printer fields go into IMPRA and IMPRB.
                        Mov.IMPRESSE = "X"
                        Mov.IMPRESSO = "X"
                        Mov.impresseWinVideo = "X"
                        Mov.impressoWinVideo = "X"
                        Mov.MAIOR = Prod.Maior
                        Mov.MAQUINO = VMaquina
                        Mov.NOMEPROD = Prod.NOME
                        Mov.TIPO = "0"

                        Mov.WINVIDEO = ""
                        Mov.DESCRITIVO = ""

                        ' INDICEAGRU takes the letter now, before it may advance below, so a
                        ' flavour and its add-on lines share one letter.
                        Mov.INDICEAGRU = Chr(Letra)

                        Dim ListaObLancada As New List(Of ObsLancada)

                        Dim TemAcompanhamento As Boolean = False


                        Dim ListaMovAgrupa As New List(Of MovEntra)

                        If Not IsNothing(XItem.ACOMPANHAMENTOS) Then


                            ' This add-on loop runs once for each slot that produced a main line,
                            ' so with two flavours each add-on yields its observation and its line
                            ' twice, once under each NUMERO.
                            For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS


                                ' A trimmed add-on code containing an uppercase "O" and some
                                ' digits is looked up as a registered observation by those digits.
                                ' Found ones (CodObs > 0) go into ListaObsLancada with quantity 1
                                ' and the add-on's description, and unknown ones add their
                                ' description to Mov.OBS after a backslash.
                                If mCstr(Xacompanhamentos.CODIGOPDV).Trim.IndexOf("O") >= 0 AndAlso RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV).Length > 0 Then

                                    Dim ObsAco As New ObsLancada


                                    ObsAco = ObsAco.RetornaObsLancada(RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV), Nothing)

                                    If ObsAco.CodObs > 0 Then

                                        Dim ObsLanca As New ObsLancada

                                        ObsLanca.CodObs = ObsAco.CodObs
                                        ObsLanca.CodProduto = ObsAco.CodProduto
                                        ObsLanca.configFracao = ObsAco.configFracao
                                        ObsLanca.Descricao = Xacompanhamentos.DESCRICAO
                                        ObsLanca.DosagemVinculadaObs = ObsAco.DosagemVinculadaObs
                                        ObsLanca.Quantidade = 1
                                        ObsLanca.Valor = mCdec(RetornaValorFormatado(Xacompanhamentos.VALOR, False))

                                        ListaObLancada.Add(ObsLanca)
                                    Else
                                        Mov.OBS += "\" & Xacompanhamentos.DESCRICAO
                                    End If

                                ElseIf TemNumeroESomenteNumero(Xacompanhamentos.CODIGOPDV) = True AndAlso
                                        RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV).Length > 0 Then

                                    ' A digit-only add-on code that matches a product becomes its
                                    ' own MovEntra line under the same NUMERO and letter, with the
                                    ' item QUANTIDADE as quantity; other add-ons, and numeric
                                    ' codes with no matching product, only extend Mov.OBS.
                                    Dim Prodacomp As New ProdutoTaltatix
                                    Prodacomp = Prodacomp.RetornaProduto(mCint(RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV), 7), 1, "", 0, "", Nothing, False, False)

                                    If Prodacomp.CODIGO > 0 Then


                                        Dim MovAcompanhamento As New MovEntra


                                        MovAcompanhamento.idvinculo = XItem.IdVinculo


                                        MovAcompanhamento.NUMERO = NumeroReal
                                        MovAcompanhamento.PRODUTO = Prodacomp.CODIGO

                                        ' Both branches give the line the add-on's own VALOR,
                                        ' which is 0 whenever the item had a positive PRECOTOTAL.
                                        If mCdec(RetornaValorFormatado(XItem.QUANTIDADE, False)) > 0 And mCdec(RetornaValorFormatado(Xacompanhamentos.VALOR, False)) > 0 Then
                                            MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(Xacompanhamentos.VALOR, False)) / 1
                                        Else
                                            MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(Xacompanhamentos.VALOR, False))
                                        End If

                                        MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR

                                        MovAcompanhamento.QUANT = mCdec(RetornaValorFormatado(XItem.QUANTIDADE, False))
                                        MovAcompanhamento.Aplicacao = "I"
                                        MovAcompanhamento.CLIENTE = XEntrega.CLIENTE
                                        MovAcompanhamento.DATAC = XEntrega.DATAC
                                        MovAcompanhamento.EMPRESA = "1"
                                        MovAcompanhamento.FUNCIONAR = Operador
                                        MovAcompanhamento.HORA = Mid((Now.TimeOfDay).ToString, 1, 5)
                                        MovAcompanhamento.NomeVended = NomeOperador

                                        MovAcompanhamento.PROCESSADO = "N"
                                        MovAcompanhamento.CANCELA = ""
                                        MovAcompanhamento.CODOBS = ""
                                        MovAcompanhamento.COMBO = ""
                                        MovAcompanhamento.COZA = mCstr(Prodacomp.COZINHA)
                                        MovAcompanhamento.COZB = mCstr(Prodacomp.COZINHE)
                                        MovAcompanhamento.DEPART = mCstr(Prodacomp.DEPART)
                                        MovAcompanhamento.FISCAL = mCstr(Prodacomp.FISCAL)
                                        MovAcompanhamento.GRUPO = ""
                                        MovAcompanhamento.IMPRA = mCstr(Prodacomp.IMPRESSO)
                                        MovAcompanhamento.IMPRB = mCstr(Prodacomp.IMPRESSE)
                                        MovAcompanhamento.IMPRESSE = "X"
                                        MovAcompanhamento.IMPRESSO = "X"
                                        MovAcompanhamento.impresseWinVideo = "X"
                                        MovAcompanhamento.impressoWinVideo = "X"
                                        MovAcompanhamento.MAIOR = Prodacomp.Maior
                                        MovAcompanhamento.MAQUINO = VMaquina
                                        MovAcompanhamento.NOMEPROD = Prodacomp.NOME
                                        MovAcompanhamento.TIPO = "0"

                                        MovAcompanhamento.WINVIDEO = ""
                                        MovAcompanhamento.DESCRITIVO = ""

                                        MovAcompanhamento.INDICEAGRU = Chr(Letra)
                                        TemAcompanhamento = True

                                        ListaMovAgrupa.Add(MovAcompanhamento)

                                    Else
                                        Mov.OBS += "\" & Xacompanhamentos.DESCRICAO
                                    End If
                                Else
                                    Mov.OBS += "\" & Xacompanhamentos.DESCRICAO
                                End If

                            Next

                        End If

                        ' Observations collected for this flavour travel inside the main line's
                        ' ListaObsLancada rather than as separate MovEntra entries.
                        Mov.ListaObsLancada = ListaObLancada


                        ' The letter advances once the quantities under it reach 0.96, a margin
                        ' that lets rounded shares close a group: three thirds sum to 0.333,
                        ' 0.666, then 0.999, so the next line gets a new letter, and any line of
                        ' quantity 1 or more advances it alone. Because NumeroAgrup restarts per
                        ' item but Letra does not, an item totalling below 0.96 leaves its letter
                        ' for the next item.
                        NumeroAgrup += Mov.QUANT

                        TMoventra.Add(Mov)



                        If NumeroAgrup >= 0.96 Then
                            Letra += 1

                            NumeroAgrup = 0

                        End If

                        ' Add-on lines are appended right after their main line, so TMoventra
                        ' holds each flavour followed by its extras.
                        If TemAcompanhamento = True Then
                            For Each prods In ListaMovAgrupa
                                TMoventra.Add(prods)
                            Next
                        End If


                    ElseIf YY = 1 And Not IsNothing(XItem.ACOMPANHAMENTOS) Then

                        ' Reached only on slot 1 when that slot produced no main line, because
                        ' VNumMaiores is positive or the slot's product was not found, and the
                        ' item has add-ons; the add-ons then become the product lines.
                        If VNumMaiores > 0 Then
                            ' The shared note is the item note followed by the description of each
                            ' add-on whose RetornaSomenteNumero result is empty, each ending in a
                            ' backslash: note "X" plus a free-text "extra cheese" gives "X\extra
                            ' cheese\".
                            NumeroRealChar = XItem.OBSERVACAO & "\"


                            For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS

                                If RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV).Length = 0 Then
                                    NumeroRealChar = NumeroRealChar & Xacompanhamentos.DESCRICAO & "\"
                                End If

                            Next


                            For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS
                                ' Each add-on is emitted once per whole unit of QUANTIDADE: 2
                                ' gives two lines per add-on, and a QUANTIDADE below 1 runs the
                                ' loop zero times.
                                For Rept = 1 To mCdec(XItem.QUANTIDADE)

                                    Dim Prodacomp As New ProdutoTaltatix

                                    If TemNumeroESomenteNumero(Xacompanhamentos.CODIGOPDV) = True Then
                                        Prodacomp = Prodacomp.RetornaProduto(mCint(RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV), 7), 1, "", 0, "", Nothing, False, False)
                                    End If

                                    If Prodacomp.CODIGO > 0 Then

                                        Dim MovAcompanhamento As New MovEntra

                                        MovAcompanhamento.idvinculo = Xacompanhamentos.IdVinculo


                                        MovAcompanhamento.NUMERO = NumeroReal
                                        MovAcompanhamento.PRODUTO = Prodacomp.CODIGO
                                        MovAcompanhamento.MAIOR = Prodacomp.Maior

                                        ' VConsumacao is 0 here only when more than six add-ons
                                        ' are "PIZZAS" products and QUANTIDADEFRACAO matches no
                                        ' share. In every path below, a fraction in the
                                        ' description sets QUANT and the line's VALOR is the full
                                        ' item PRECOTOTAL.
                                        If VConsumacao > 0 Then

                                            ' PIZZAS-linked and other add-ons are treated alike: a
                                            ' recognised fraction sets QUANT and advances
                                            ' NumeroReal, anything else gets QUANT 1.
                                            If mCstr(Xacompanhamentos.vinculo) = "PIZZAS" Then

                                                ' The fraction comes from the first five characters
                                                ' of the add-on description, reduced to digits and
                                                ' "/". For example "1/2 Calabresa" gives "1/2" and
                                                ' QUANT 0.5.
                                                If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5))) >= 0 Then
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/2" Then
                                                        MovAcompanhamento.QUANT = 0.5
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/3" Then
                                                        ' Thirds are rounded to add up to one: the line
                                                        ' written while NumeroReal is still 0 takes 0.334
                                                        ' and later thirds 0.333, so three "1/3" add-ons
                                                        ' give 0.334 + 0.333 + 0.333 = 1.000.
                                                        If NumeroReal = 0 Then
                                                            MovAcompanhamento.QUANT = 0.334
                                                        Else
                                                            MovAcompanhamento.QUANT = 0.333
                                                        End If
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/4" Then
                                                        MovAcompanhamento.QUANT = 0.25

                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/5" Then
                                                        MovAcompanhamento.QUANT = 0.2
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "3/4" Then
                                                        MovAcompanhamento.QUANT = 0.75
                                                    End If


                                                    MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                    MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                                    ' NumeroReal moves only after this line took the old
                                                    ' value as NUMERO, so fraction lines are numbered 0,
                                                    ' 1, 2 and a non-fraction add-on shares the number
                                                    ' the next fraction line will take.
                                                    NumeroReal += 1

                                                Else
                                                    MovAcompanhamento.QUANT = 1
                                                    MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                    MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                                End If
                                            Else

                                                If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5))) >= 0 Then
                                                    If RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/2" Then
                                                        MovAcompanhamento.QUANT = 0.5
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/3" Then
                                                        If NumeroReal = 0 Then
                                                            MovAcompanhamento.QUANT = 0.334
                                                        Else
                                                            MovAcompanhamento.QUANT = 0.333
                                                        End If
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/4" Then
                                                        MovAcompanhamento.QUANT = 0.25

                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/5" Then
                                                        MovAcompanhamento.QUANT = 0.2
                                                    ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "3/4" Then
                                                        MovAcompanhamento.QUANT = 0.75
                                                    End If

                                                    MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                    MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                                    NumeroReal += 1

                                                Else
                                                    MovAcompanhamento.QUANT = 1
                                                    MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                    MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                                End If

                                            End If
                                        Else

                                            ' With no share, QUANT defaults to 1 and only a
                                            ' fraction in the description lowers it.
                                            MovAcompanhamento.QUANT = 1


                                            If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5))) >= 0 Then
                                                If RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/2" Then
                                                    MovAcompanhamento.QUANT = 0.5
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/3" Then
                                                    If NumeroReal = 0 Then
                                                        MovAcompanhamento.QUANT = 0.334
                                                    Else
                                                        MovAcompanhamento.QUANT = 0.333
                                                    End If
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/4" Then
                                                    MovAcompanhamento.QUANT = 0.25

                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/5" Then
                                                    MovAcompanhamento.QUANT = 0.2
                                                ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "3/4" Then
                                                    MovAcompanhamento.QUANT = 0.75
                                                End If

                                                NumeroReal += 1
                                                MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                            Else
                                                MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                                MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                            End If


                                            MovAcompanhamento.MAIOR = mCstr(Prodacomp.Maior)
                                            ' MAIOR "S" survives only when QUANT is below 1 and
                                            ' not 0: 0.5 keeps "S", while 1, 2 or 0 turn it into
                                            ' "N".
                                            If MovAcompanhamento.MAIOR = "S" And (MovAcompanhamento.QUANT >= 1 Or MovAcompanhamento.QUANT = 0) Then
                                                MovAcompanhamento.MAIOR = "N"
                                            End If
                                        End If
                                        MovAcompanhamento.Aplicacao = "I"
                                    MovAcompanhamento.CLIENTE = XEntrega.CLIENTE
                                    MovAcompanhamento.DATAC = XEntrega.DATAC
                                    MovAcompanhamento.EMPRESA = "1"
                                    MovAcompanhamento.FUNCIONAR = Operador
                                    MovAcompanhamento.HORA = Mid((Now.TimeOfDay).ToString, 1, 5)
                                    MovAcompanhamento.NomeVended = NomeOperador
                                    ' The line note is the shared NumeroRealChar, extended with
                                    ' "Vem Buscar\" when the customer note contains that text or
                                    ' the order is a counter pickup.
                                    MovAcompanhamento.OBS = NumeroRealChar
                                    If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                        MovAcompanhamento.OBS += "Vem Buscar\"
                                    End If
                                    MovAcompanhamento.PROCESSADO = "N"
                                    MovAcompanhamento.CANCELA = ""
                                    MovAcompanhamento.CODOBS = ""
                                    MovAcompanhamento.COMBO = ""
                                    MovAcompanhamento.COZA = mCstr(Prodacomp.COZINHA)
                                    MovAcompanhamento.COZB = mCstr(Prodacomp.COZINHE)
                                    ' Only lines built from add-ons in this branch and the one
                                    ' below fill the third kitchen and printer fields (COZC,
                                    ' IMPRC, IMPRESSI).
                                    MovAcompanhamento.COZC = mCstr(Prodacomp.COZINHI)
                                    MovAcompanhamento.DEPART = mCstr(Prodacomp.DEPART)
                                    MovAcompanhamento.FISCAL = mCstr(Prodacomp.FISCAL)
                                    MovAcompanhamento.GRUPO = ""
                                    MovAcompanhamento.IMPRA = mCstr(Prodacomp.IMPRESSO)
                                    MovAcompanhamento.IMPRB = mCstr(Prodacomp.IMPRESSE)
                                    MovAcompanhamento.IMPRC = mCstr(Prodacomp.IMPRESSI)
                                    MovAcompanhamento.IMPRESSE = "X"
                                    MovAcompanhamento.IMPRESSO = "X"
                                    MovAcompanhamento.IMPRESSI = "X"
                                    MovAcompanhamento.impresseWinVideo = "X"
                                    MovAcompanhamento.impressoWinVideo = "X"
                                    ' MAIOR is read again from the product and the same rule
                                    ' reapplied, so its final value depends only on the product
                                    ' flag and QUANT, whichever branch ran above.
                                    MovAcompanhamento.MAIOR = Prodacomp.Maior
                                    If MovAcompanhamento.MAIOR = "S" And (MovAcompanhamento.QUANT >= 1 Or MovAcompanhamento.QUANT = 0) Then
                                        MovAcompanhamento.MAIOR = "N"
                                    End If
                                    MovAcompanhamento.MAQUINO = VMaquina
                                    MovAcompanhamento.NOMEPROD = mCstr(Prodacomp.NOME)
                                    MovAcompanhamento.TIPO = "0"

                                    MovAcompanhamento.WINVIDEO = ""
                                    ' DESCRITIVO carries the product name on these lines, whereas
                                    ' main flavour lines and their attached add-on lines set it
                                    ' empty.
                                    MovAcompanhamento.DESCRITIVO = Prodacomp.NOME

                                    MovAcompanhamento.INDICEAGRU = Chr(Letra)


                                    MovAcompanhamento.VALOBS = 0

                                    TMoventra.Add(MovAcompanhamento)


                                    End If

                                Next
                            Next
                            ' One letter covers every line of this item, advanced once after all
                            ' add-ons are emitted and independent of NumeroAgrup.
                            Letra += 1
                        Else
                            ' An item with no "PIZZAS" add-ons whose first slot found no product:
                            ' its add-ons still become lines with the same note rule, but Letra is
                            ' not advanced afterwards, so the next item's lines continue under the
                            ' same letter.
                            NumeroRealChar = XItem.OBSERVACAO & "\"

                            For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS

                                If RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV).Length = 0 Then
                                    NumeroRealChar = NumeroRealChar & Xacompanhamentos.DESCRICAO & "\"
                                End If

                            Next

                            For Each Xacompanhamentos In XItem.ACOMPANHAMENTOS
                                For Rept = 1 To mCdec(XItem.QUANTIDADE)

                                    Dim Prodacomp As New ProdutoTaltatix

                                    If TemNumeroESomenteNumero(Xacompanhamentos.CODIGOPDV) = True Then
                                        Prodacomp = Prodacomp.RetornaProduto(mCint(RetornaSomenteNumero(Xacompanhamentos.CODIGOPDV), 7), 1, "", 0, "", Nothing, False, False)
                                    End If

                                    If Prodacomp.CODIGO > 0 Then

                                        Dim MovAcompanhamento As New MovEntra

                                        MovAcompanhamento.idvinculo = Xacompanhamentos.IdVinculo


                                        MovAcompanhamento.NUMERO = NumeroReal
                                        MovAcompanhamento.PRODUTO = Prodacomp.CODIGO
                                        MovAcompanhamento.MAIOR = Prodacomp.Maior


                                        ' QUANT starts as the whole item QUANTIDADE and a fraction
                                        ' in the description overrides it; each line carries the
                                        ' full item PRECOTOTAL as VALOR whether or not a fraction
                                        ' was found.
                                        MovAcompanhamento.QUANT = mCdec(XItem.QUANTIDADE)

                                        If Array.IndexOf({"1/2", "1/3", "1/4", "1/5", "3/4"}, RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5))) >= 0 Then
                                            If RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/2" Then
                                                MovAcompanhamento.QUANT = 0.5
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/3" Then
                                                If NumeroReal = 0 Then
                                                    MovAcompanhamento.QUANT = 0.334
                                                Else
                                                    MovAcompanhamento.QUANT = 0.333
                                                End If
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/4" Then
                                                MovAcompanhamento.QUANT = 0.25

                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "1/5" Then
                                                MovAcompanhamento.QUANT = 0.2
                                            ElseIf RetornaSomenteNumeroeBarra(Mid(mCstr(Xacompanhamentos.DESCRICAO), 1, 5)) = "3/4" Then
                                                MovAcompanhamento.QUANT = 0.75
                                            End If

                                            NumeroReal += 1


                                            MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                            MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                        Else
                                            MovAcompanhamento.VALOR = mCdec(RetornaValorFormatado(XItem.PRECOTOTAL, False))
                                            MovAcompanhamento.VALORREAL = MovAcompanhamento.VALOR
                                        End If


                                        MovAcompanhamento.MAIOR = mCstr(Prodacomp.Maior)
                                        ' Same MAIOR rule as above, applied here and again after
                                        ' MAIOR is reread from the product.
                                        If MovAcompanhamento.MAIOR = "S" And (MovAcompanhamento.QUANT >= 1 Or MovAcompanhamento.QUANT = 0) Then
                                            MovAcompanhamento.MAIOR = "N"
                                        End If
                                        MovAcompanhamento.Aplicacao = "I"
                                        MovAcompanhamento.CLIENTE = XEntrega.CLIENTE
                                        MovAcompanhamento.DATAC = XEntrega.DATAC
                                        MovAcompanhamento.EMPRESA = "1"
                                        MovAcompanhamento.FUNCIONAR = Operador
                                        MovAcompanhamento.HORA = Mid((Now.TimeOfDay).ToString, 1, 5)
                                        MovAcompanhamento.NomeVended = NomeOperador
                                        MovAcompanhamento.OBS = NumeroRealChar
                                        If XEntrega.OBSCLI.IndexOf("Vem Buscar") >= 0 Or XEntrega.RETIRARBALCAO = "S" Then
                                            If NumeroRealChar.Length > 0 Then
                                                MovAcompanhamento.OBS = NumeroRealChar & "\Vem Buscar\"
                                            Else
                                                MovAcompanhamento.OBS = "Vem Buscar\"
                                            End If
                                        End If
                                        MovAcompanhamento.PROCESSADO = "N"
                                        MovAcompanhamento.CANCELA = ""
                                        MovAcompanhamento.CODOBS = ""
                                        MovAcompanhamento.COMBO = ""
                                        MovAcompanhamento.COZA = mCstr(Prodacomp.COZINHA)
                                        MovAcompanhamento.COZB = mCstr(Prodacomp.COZINHE)
                                        MovAcompanhamento.COZC = mCstr(Prodacomp.COZINHI)
                                        MovAcompanhamento.DEPART = mCstr(Prodacomp.DEPART)
                                        MovAcompanhamento.FISCAL = mCstr(Prodacomp.FISCAL)
                                        MovAcompanhamento.GRUPO = ""
                                        MovAcompanhamento.IMPRA = mCstr(Prodacomp.IMPRESSO)
                                        MovAcompanhamento.IMPRB = mCstr(Prodacomp.IMPRESSE)
                                        MovAcompanhamento.IMPRC = mCstr(Prodacomp.IMPRESSI)
                                        MovAcompanhamento.IMPRESSE = "X"
                                        MovAcompanhamento.IMPRESSO = "X"
                                        MovAcompanhamento.IMPRESSI = "X"
                                        MovAcompanhamento.impresseWinVideo = "X"
                                        MovAcompanhamento.impressoWinVideo = "X"
                                        MovAcompanhamento.MAIOR = Prodacomp.Maior
                                        If MovAcompanhamento.MAIOR = "S" And (MovAcompanhamento.QUANT >= 1 Or MovAcompanhamento.QUANT = 0) Then
                                            MovAcompanhamento.MAIOR = "N"
                                        End If
                                        MovAcompanhamento.MAQUINO = VMaquina
                                        MovAcompanhamento.NOMEPROD = mCstr(Prodacomp.NOME)
                                        MovAcompanhamento.TIPO = "0"

                                        MovAcompanhamento.WINVIDEO = ""
                                        MovAcompanhamento.DESCRITIVO = Prodacomp.NOME

                                        MovAcompanhamento.INDICEAGRU = Chr(Letra)


                                        MovAcompanhamento.VALOBS = 0

                                        TMoventra.Add(MovAcompanhamento)


                                    End If

                                Next
                            Next
                        End If

                    End If

                Next


            Next


        Catch ex As Exception

        End Try
    End Function

End Class
End Namespace
