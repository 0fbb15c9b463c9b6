' Converts orders from the delivery platform into this system's delivery records, and stores
' integration settings in the Config table. TratarJSon rewrites the variable "opcao_..." keys in
' the raw order JSON to the fixed names opcao_A to opcao_F, which match the opcao_A to opcao_E
' properties read later from lista0. RetornaEntregaMeuCardapio then takes one deserialized Pedido
' and works in order: it fills the caller's Entrega, resolves or creates the Clientes record, and
' expands the items into ItemPadrao entries whose MovEntra rows come back through a ByRef list.
' GravaCodigoUltimoPedido and GravaDadosIntegracao each open their own connection and run one
' UPDATE on Config with no filter.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports RestSharp

Namespace MeuCardapio
Public Class Funcoes
    ''' <summary>
    ''' The parsed JSON is used only to collect key names. The replacements run on the raw text, so
    ''' a key is renamed wherever that exact quoted text occurs. Without a type argument
    ''' DeserializeObject yields a JToken, and the loop visits its top-level children. The ToString
    ''' text of each child is cut at "{" and then at ":", so each key ends up at the end of some
    ''' piece.
    ''' </summary>
    Function TratarJSon(ArqJSon As String) As String
        Dim TrechosParaReplace As New List(Of String)
        ' Line breaks are removed only for parsing; the text that gets rewritten and returned is
        ' the original ArqJSon, line breaks included.
        Dim TodosDados = JsonConvert.DeserializeObject(ArqJSon.Replace(vbCrLf, ""))
        For Each r In TodosDados
            Dim TraDados() = Split(r.ToString(), "{")
            For I = 0 To TraDados.Length - 1
                Dim TraDados2() = Split(TraDados(I), ":")
                For a=0 To TraDados2.Length-1
                    Dim DadoAtual = TraDados2(a)
                    ' IndexOf must be above 0, so the marker has to be preceded by at least one
                    ' character, normally the opening quote of the key.
                    If DadoAtual.Trim.Replace(vbCrLf, "").IndexOf("opcao_") > 0 Then
                        ' Mid is 1-based and IndexOf is 0-based, so the cut starts one character
                        ' before "opcao_", normally on the quote, which the Replace then strips.
                        ' Example: a piece made of a line break, two spaces and "opcao_77" has the
                        ' marker at index 5; Mid from position 5 starts on the quote and leaves
                        ' opcao_77.
                        Dim TextoASerSubstituido = Mid(DadoAtual, DadoAtual.IndexOf("opcao_")).Replace("""", "")
                        TrechosParaReplace.Add(TextoASerSubstituido.Trim)
                    End If
                Next
            Next
        Next
        If TrechosParaReplace IsNot Nothing
            If TrechosParaReplace.Count > 0
                ' Keys are renamed in the order they were found: the first becomes opcao_A, the
                ' second opcao_B, and so on up to the sixth as opcao_F; later keys stay as they
                ' were. Example: collected [opcao_77, opcao_80] turns "opcao_77" into "opcao_A"
                ' and "opcao_80" into "opcao_B".
                Dim TotItemAtual As Integer = 1
                For Each d In TrechosParaReplace
                    If TotItemAtual=1 Then
                        ' The match includes the surrounding quotes, so renaming a key such as
                        ' opcao_7 leaves a longer key like opcao_77 untouched.
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_A""")
                    End If
                    If TotItemAtual=2 Then
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_B""")
                    End If
                    If TotItemAtual=3 Then
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_C""")
                    End If
                    If TotItemAtual=4 Then
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_D""")
                    End If
                    If TotItemAtual=5 Then
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_E""")
                    End If
                    If TotItemAtual=6 Then
                        ArqJSon = ArqJSon.Replace("""" & d & """", """opcao_F""")
                    End If
                    TotItemAtual+=1
                Next
            End If
        End If
        ' When no keys were collected, the input comes back unchanged.
        Return ArqJSon
    End Function
    ''' <summary>
    ''' Fills the ByRef outputs in three ordered phases. First the header and payment fields go on
    ''' XEntrega. Then the customer lookup or insert sets XEntrega.CLIENTE. Last, item expansion
    ''' fills TMoventra, and it needs that client code. XCliente is replaced by the lookup result,
    ''' so the caller sees the stored or newly filled customer.
    ''' </summary>
    Function RetornaEntregaMeuCardapio(XPedido As Pedido, ByRef XEntrega As Entrega, ByRef TMoventra As List(Of MovEntra), ByRef XCliente As Clientes)
        Try
            ' Fixed markers for records created by this integration; the same platform string is
            ' passed to PegaCodigoFinalizadora in the payment loop.
            XEntrega.Aplicacao = "I"
            XEntrega.Plataforma = "Meu Cardapio"
            XEntrega.TipoDelivery = ""
            XEntrega.NumeroPedidoDelivery = XPedido.codigo
            ' The table name is copied only when TemNumeroESomenteNumero accepts it and
            ' RetornaSomenteNumero leaves at least one character; otherwise Mesa keeps its
            ' incoming value.
            If XPedido.mesa IsNot Nothing
                If TemNumeroESomenteNumero(mCstr(XPedido.mesa.nome))
                    If RetornaSomenteNumero(mCstr(XPedido.mesa.nome)).Length>0
                        XEntrega.Mesa = XPedido.mesa.nome
                    End if
                End if
            End If
            ' The phone fills both CELULAR and FONE, and the name fills both Nome and NOMCLIENTE.
            ' IdClienteIntegracao is the key used further down to find the customer.
            If XPedido.cliente IsNot Nothing
                XEntrega.cpf = mCstr(XPedido.cliente.cpf)
                XEntrega.CELULAR = mCstr(XPedido.cliente.telefone)
                XEntrega.FONE = mCstr(XPedido.cliente.telefone)
                XEntrega.Nome = mCstr(XPedido.cliente.nome)
                XEntrega.NOMCLIENTE = mCstr(XPedido.cliente.nome)
                XEntrega.IdClienteIntegracao = mCstr(XPedido.cliente.id)
            End If
            If XPedido.endereco IsNot Nothing
                XEntrega.BAIRRO = mCstr(XPedido.endereco.bairro)
                ' A missing city or state object falls back to the company's own city and UF from
                ' Module1.
                If XPedido.endereco.cidade IsNot Nothing
                    XEntrega.Cidade = mCstr(XPedido.endereco.cidade.nome)
                Else
                    XEntrega.Cidade = Module1.CIDADEEMPRESA
                End If
                ' Endereco is built as description, street, comma, number. Example: descricao
                ' "Casa", logradouro "Rua A", numero "10" gives "Casa Rua A, 10"; the same
                ' descricao also goes to Reference.
                XEntrega.Endereco = mCstr(XPedido.endereco.descricao) & " " & mCstr(XPedido.endereco.logradouro) & ", " & mCstr(XPedido.endereco.numero)
                XEntrega.Complement = mCstr(XPedido.endereco.complemento)
                XEntrega.Reference = mCstr(XPedido.endereco.descricao)
                XEntrega.CEP = mCstr(XPedido.endereco.cep)
                If XPedido.endereco.estado IsNot Nothing
                    XEntrega.UF = mCstr(XPedido.endereco.estado.sigla)
                Else
                    XEntrega.UF = Module1.UFEMPRESA
                End If
                ' Blank text and the literal "undefined,undefined" are rejected, and
                ' LocalizacaoLatLong, Latitude and Longitude stay unset for them.
                If XPedido.endereco.localizacao IsNot Nothing AndAlso mCstr(XPedido.endereco.localizacao).Trim.Length > 0 AndAlso mCstr(XPedido.endereco.localizacao).Trim <> "undefined,undefined"
                    XEntrega.LocalizacaoLatLong = mCstr(XPedido.endereco.localizacao)
                    If mCstr(XPedido.endereco.localizacao).Trim.IndexOf(",") >= 0
                        ' TIndice advances only on non-empty pieces, so the first two non-empty
                        ' comma-separated parts become Latitude and Longitude and any further
                        ' parts are ignored. Example: "-23.55,-46.63" gives Latitude "-23.55" and
                        ' Longitude "-46.63". Pieces are stored without trimming.
                        Dim TIndice As Integer = 1
                        Dim TraPos() = Split(XPedido.endereco.localizacao, ",")
                        If TraPos.Count > 0
                            For Each p In TraPos
                                If TIndice=1 And p.Trim.Length > 0
                                    XEntrega.Latitude = p
                                    TIndice+=1
                                ElseIf TIndice = 2 And p.Trim.Length > 0
                                    XEntrega.Longitude = p
                                    TIndice+=1
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' Status flags start as not settled, not dispatched, not on credit and not printed,
            ' and DATAENTREGA gets the same instant as DATAC.
            XEntrega.BAIXA = "N"
            XEntrega.DATAC = Now()
            XEntrega.DATAENTREGA = XEntrega.DATAC
            XEntrega.EMPRESA = "W"
            XEntrega.Expedido = "N"
            XEntrega.FIADO = "N"
            XEntrega.formacliente = ""
            XEntrega.FUNCIONAP = ""
            XEntrega.FUNCIONARI = Module1.Operador
            ' TimeSpan text starts with hh:mm:ss, so the first five characters keep hours and
            ' minutes; 14:05:33.12 becomes "14:05".
            XEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
            XEntrega.IdCartaoTicket = ""
            XEntrega.IMPRESSO = "N"
            XEntrega.KM = 0
            Dim Forma As String = ""
            Dim FormaCartao As String = ""
            Dim Ok As String = False
            XEntrega.OBS = ""
            XEntrega.PorcentTaxa = 0
            ' Pickup is chosen when formaDeEntrega is RETIRAR in any case, when retirar reads
            ' TRUE, or when formaDeEntrega is blank. Only then is "\Vem Buscar" appended to OBS,
            ' which was just reset to empty.
            If mCstr(XPedido.formaDeEntrega).ToUpper = "RETIRAR" Or mCstr(XPedido.retirar).Trim.ToUpper = "TRUE" Or mCstr(XPedido.formaDeEntrega).Trim.Length = 0 Then
                XEntrega.RETIRARBALCAO = "S"
                XEntrega.OBS = XEntrega.OBS & "\Vem Buscar"
            Else
                XEntrega.RETIRARBALCAO = "N"
            End If
            XEntrega.SitCancela = ""
            ' Money fields go through RetornaValorFormatado before mCdec; every price in this
            ' method is converted the same way.
            XEntrega.SUBTOTAL = mCdec(RetornaValorFormatado(XPedido.subvalor, False))
            XEntrega.TARIFA = mCdec(RetornaValorFormatado(XPedido.taxaEntrega, False))
            XEntrega.TIPO = "0"
            XEntrega.DESCONTO = mCdec(RetornaValorFormatado(XPedido.desconto, False))
            XEntrega.TOTAL = mCdec(RetornaValorFormatado(XPedido.total, False))
            ' SITUACAOPGTO records online prepayment; the payment loop also checks foiPagoOnline
            ' before taking change.
            If XPedido.foiPagoOnline = True
                XEntrega.SITUACAOPGTO = "S"
            Else
                XEntrega.SITUACAOPGTO = "N"
            End If
            XEntrega.FORMA = ""

            ' Each payment overwrites FORMA, so the last payment that reaches an assignment sets
            ' it. FORMACARTAO instead concatenates the card code of every such payment.
            If XPedido.pagamentos IsNot Nothing
                For Each pg In XPedido.pagamentos
                    ' TROCO is taken only once, from the first payment that asks for change with a
                    ' positive trocoPara, and only for orders not paid online.
                    If pg.levarTroco.ToUpper = "TRUE" And mCdec(RetornaValorFormatado(pg.trocoPara, False)) > 0 And XEntrega.TROCO=0 And XPedido.foiPagoOnline.ToUpper<>"TRUE"
                        XEntrega.TROCO = mCdec(RetornaValorFormatado(pg.trocoPara, False))
                    End If
                    ' The amount passed is the change value once TROCO is set, otherwise this
                    ' payment's own valor.
                    Forma = PegaCodigoFinalizadora(mCstr(pg.formaDePagamento), FormaCartao, "Meu Cardapio", IIf(XEntrega.TROCO>0,XEntrega.TROCO,CDbl(RetornaValorFormatado(pg.valor,False))), 0, Ok, "", "", "", False)
                    If XEntrega.TROCO > 0 Then
                        ' FORMA is the payment code followed by the amount right-aligned in 8
                        ' characters, with no digit grouping; a 5-character amount gets three
                        ' leading spaces. With change set, the amount shown is the change value,
                        ' not the total.
                        XEntrega.FORMA = Forma & Right(Space(6) & FormatNumber(XEntrega.TROCO, 2, , , TriState.False).Trim, 8)
                        XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & FormaCartao
                    Else
                        ' Without change the order total is shown, and a zero total leaves FORMA
                        ' untouched for this payment.
                        If XEntrega.TOTAL > 0
                            XEntrega.FORMA = Forma & Right(Space(6) & FormatNumber(XEntrega.TOTAL, 2, , , TriState.False).Trim, 8)
                            XEntrega.FORMACARTAO = XEntrega.FORMACARTAO & FormaCartao
                        End If
                    End If
                Next
            End If

            ' With no payment written, FORMA falls back to code 01 with the order total, and
            ' FORMACARTAO to 000.
            If XEntrega.FORMA.Trim.Length = 0 Then
                XEntrega.FORMA = "01" & Right(Space(6) & FormatNumber(XEntrega.TOTAL, 2, , , TriState.False).Trim, 8)
                XEntrega.FORMACARTAO = "000"
            End If
            If XPedido.cliente IsNot Nothing
            ' The customer is looked up only by the platform's client id; a CODIGO of 0 on the
            ' result is treated as not found.
            XCliente = XCliente.RetornaCliente(0, 0, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", XPedido.cliente.id, "", "", "", "", "")
            If mCint(XCliente.CODIGO, 0) = 0
                ' The new customer is built from the delivery fields filled above, so those
                ' assignments must stay before this block. NUMERO stays blank because the number
                ' is already part of ENDER.
                XCliente.BAIRRO = XEntrega.BAIRRO
                XCliente.CELULAR = XEntrega.CELULAR
                XCliente.CEP = mCstr(XEntrega.CEP)
                XCliente.CIDADE = XEntrega.Cidade
                XCliente.CPF = XEntrega.cpf
                XCliente.EMAIL = mCstr(XEntrega.EMAIL)
                XCliente.ENDER = XEntrega.Endereco
                XCliente.ENDERENT = XEntrega.Endereco & " - " & XEntrega.Complement
                XCliente.NUMERO = ""
                XCliente.ESTADO = mCstr(XEntrega.UF)
                XCliente.FIDELIZACAO = 0
                XCliente.FIDELIZADO = "N"
                XCliente.IdClienteMeuCardapio = XEntrega.IdClienteIntegracao
                XCliente.FONE = XEntrega.FONE
                XCliente.NOME = XEntrega.NOMCLIENTE
                XCliente.OBSCLI = ""
                XCliente.RG = ""
                XCliente.SITUACAO = "A"
                Dim cod As Long = XCliente.InsereCliente(XCliente, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "",
            "", "", XEntrega.IdClienteIntegracao, "", "", "", "")
                ' A code of 0 or less from InsereCliente leaves XEntrega.CLIENTE as it was.
                If cod > 0
                    XEntrega.CLIENTE = cod
                End If
            Else
                XEntrega.CLIENTE = XCliente.CODIGO
                ' For a known customer, the stored CPF replaces the one sent with the order.
                XEntrega.cpf = XCliente.CPF
            End If
            End If
            ' tlabel starts at the code of "@", one below "A", so the first unit generated is
            ' labelled A, the second B, and so on across the whole order. A main item and all its
            ' sub-items share one label.
            Dim tlabel = Asc("@")
            Dim IdvinculoItem As Integer = 0
            ' Contador is never reset, so sub-item numbers run through the whole order instead of
            ' restarting per item.
            Dim Contador = 1
            Dim TListaItens = New List(Of ItemPadrao)
            For Each r In XPedido.itens
                ' Each unit of qtde becomes its own ItemPadrao with Quantidade 1 and its own
                ' IdVinculo. Example: qtde 2 of one product gives two main items labelled A and B
                ' with IdVinculo 1 and 2. A fractional qtde such as 2.5 runs the loop for I = 1
                ' and 2 only.
                Dim VezesGerar = mCdec(r.qtde)
                For I = 1 To VezesGerar
                    Dim TListaSubItens = New List(Of SubItemPadrao)
                    tlabel += 1
                    ' r.IndiceAgru is overwritten for each unit and ends up holding the last
                    ' unit's label.
                    r.IndiceAgru = Chr(tlabel)
                    IdvinculoItem += 1
                    Dim EncontrouCodPdvNoItenPrincipal As Boolean = False
                    Dim ItemPrincipal = New ItemPadrao
                    ' CodigoPDV keeps only what RetornaSomenteNumero returns. ValorTotal equals
                    ' the unit price because Quantidade is 1.
                    ItemPrincipal.CodigoPDV = RetornaSomenteNumero(mCstr(r.codigoPDV))
                    ItemPrincipal.PrecoUnitario = mCdec(RetornaValorFormatado(r.valor, False))
                    ItemPrincipal.Quantidade = 1
                    ItemPrincipal.ValorTotal = mCdec(RetornaValorFormatado(r.valor, False))
                    ItemPrincipal.IdVinculo = IdvinculoItem
                    ItemPrincipal.Nome = mCstr(r.nome)
                    ItemPrincipal.Obs = mCstr(r.observacao)
                    ItemPrincipal.IndiceAgru = Chr(tlabel)
                    ' A usable code on the main item blocks the product-level sub-item below, so
                    ' the product is not sent twice.
                    If TemNumeroESomenteNumero(mCstr(r.codigoPDV)) And RetornaSomenteNumero(mCstr(r.codigoPDV)).Length > 0 Then
                        EncontrouCodPdvNoItenPrincipal = True
                    End If
                    If r.produto IsNot Nothing
                        ' A pizza product never becomes a sub-item here; its content comes from
                        ' the flavors.
                        If TemNumeroESomenteNumero(mCstr(r.produto.codigoPdv)) And mCstr(r.produto.tipo).Trim.ToUpper<>"PIZZA" And RetornaSomenteNumero(mCstr(r.produto.codigoPdv)).Length>0 And EncontrouCodPdvNoItenPrincipal=False
                            Dim ItemdaPrincipal As New SubItemPadrao
                            ItemdaPrincipal.Contador = Contador
                            ItemdaPrincipal.CodigoPDV = mCstr(r.produto.codigoPdv)
                            ItemdaPrincipal.PrecoUnitario = mCdec(RetornaValorFormatado(r.produto.preco, False))
                            ' Sub-items carry quantity 1, like the main item they belong to.
                            ItemdaPrincipal.Quantidade = 1
                            ItemdaPrincipal.ValorTotal = mCdec(RetornaValorFormatado(r.produto.preco, False))
                            ItemdaPrincipal.IdVinculo = IdvinculoItem
                            ItemdaPrincipal.Nome = mCstr(r.produto.nome)
                            ItemdaPrincipal.Descricao = mCstr(r.produto.descricao)
                            ItemdaPrincipal.Vinculo = mCstr(r.produto.tipo.ToUpper)
                            ItemdaPrincipal.IndiceAgru = Chr(tlabel)
                            TListaSubItens.Add(ItemdaPrincipal)
                            Contador += 1
                        End If

                        ' For non-pizza products, every size with a numeric code is added as a
                        ' sub-item, whichever size was ordered.
                        If r.produto.tamanhos IsNot Nothing AndAlso mCstr(r.produto.tipo).Trim.ToUpper <> "PIZZA"
                            If r.produto.tamanhos.Count > 0
                                For Each p In r.produto.tamanhos
                                    If TemNumeroESomenteNumero(mCstr(p.codigoPdv)) And RetornaSomenteNumero(mCstr(p.codigoPdv)).Length > 0
                                        Dim ItemdaPrincipalTamanho As New SubItemPadrao
                                        ItemdaPrincipalTamanho.Contador = Contador
                                        ItemdaPrincipalTamanho.CodigoPDV = mCstr(p.codigoPdv)
                                        ItemdaPrincipalTamanho.PrecoUnitario = mCdec(RetornaValorFormatado(p.preco, False))
                                        ItemdaPrincipalTamanho.Quantidade = 1
                                        ItemdaPrincipalTamanho.ValorTotal = mCdec(RetornaValorFormatado(p.preco, False))
                                        ItemdaPrincipalTamanho.IdVinculo = IdvinculoItem
                                        ItemdaPrincipalTamanho.Nome = mCstr(p.descricao)
                                        ItemdaPrincipalTamanho.Descricao = mCstr(p.descricao)
                                        ItemdaPrincipalTamanho.IndiceAgru = Chr(tlabel)
                                        TListaSubItens.Add(ItemdaPrincipalTamanho)
                                        Contador += 1
                                    End If
                                Next
                            End If
                        End If
                    End If
                    If r.Sabores IsNot Nothing
                        If r.Sabores.Count > 0
                            ' qtdeSabores stays 0 for non-pizza items, so NumeroSaboresPizza and
                            ' QtdeSabores are set only on pizza entries. Example: a pizza with two
                            ' flavors marks each flavor sub-item with 2.
                            Dim qtdeSabores As Integer = 0
                            If r.produto IsNot Nothing AndAlso mCstr(r.produto.tipo).Trim.ToUpper = "PIZZA"
                                qtdeSabores = r.Sabores.Count
                            End If
                            For Each s In r.Sabores
                                Dim EncontrouCodPdvNoSabor As Boolean = False
                                If s.Produto IsNot Nothing
                                    ' Any non-empty flavor code creates the sub-item, but
                                    ' EncontrouCodPdvNoSabor is set only when digits remain after
                                    ' RetornaSomenteNumero.
                                    If mCstr(s.Produto.codigoPdv).Length > 0
                                        Dim SubItem = New SubItemPadrao
                                        SubItem.Contador = Contador
                                        SubItem.CodigoPDV = RetornaSomenteNumero(mCstr(s.Produto.codigoPdv))
                                        If SubItem.CodigoPDV.Trim.Length > 0
                                            EncontrouCodPdvNoSabor = True
                                        End If
                                        SubItem.PrecoUnitario = mCdec(RetornaValorFormatado(s.Produto.preco, False))

                                        SubItem.Quantidade = 1

                                        SubItem.ValorTotal = mCdec(RetornaValorFormatado(s.Produto.preco, False))
                                        SubItem.IdVinculo = IdvinculoItem
                                        SubItem.Nome = mCstr(s.Produto.nome)
                                        SubItem.Descricao = mCstr(s.Produto.descricao)
                                        SubItem.Vinculo = mCstr(s.Produto.tipo).ToUpper
                                        SubItem.IndiceAgru = Chr(tlabel)
                                        If qtdeSabores > 0 Then
                                            SubItem.NumeroSaboresPizza = qtdeSabores
                                            SubItem.QtdeSabores = qtdeSabores
                                        End If
                                        TListaSubItens.Add(SubItem)
                                        Contador += 1
                                    End If

                                    ' The pizza check uses the main product's type, not the
                                    ' flavor's. This skips the size list for pizzas, and for the
                                    ' rest adds only the size equal to produtoTamanho, when the
                                    ' flavor produced a numeric code.
                                    If s.Produto.tamanhos IsNot Nothing AndAlso (r.produto Is Nothing OrElse mCstr(r.produto.tipo).Trim.ToUpper <> "PIZZA")
                                        If s.Produto.tamanhos.Count > 0
                                            For Each p In s.Produto.tamanhos
                                                If TemNumeroESomenteNumero(mCstr(p.codigoPdv)) And mCstr(p.codigoPdv).Trim.Length>0 And EncontrouCodPdvNoSabor AndAlso s.produtoTamanho IsNot Nothing AndAlso mCstr(s.produtoTamanho.codigoPdv).Trim = mCstr(p.codigoPdv).Trim
                                                    Dim SubItemdaPrincipalTamanho As New SubItemPadrao
                                                    SubItemdaPrincipalTamanho.Contador = Contador
                                                    SubItemdaPrincipalTamanho.CodigoPDV = mCstr(p.codigoPdv)
                                                    SubItemdaPrincipalTamanho.PrecoUnitario = mCdec(RetornaValorFormatado(p.preco, False))
                                                    SubItemdaPrincipalTamanho.Quantidade = 1
                                                    SubItemdaPrincipalTamanho.ValorTotal = mCdec(RetornaValorFormatado(p.preco, False))
                                                    SubItemdaPrincipalTamanho.IdVinculo = IdvinculoItem
                                                    SubItemdaPrincipalTamanho.Nome = p.descricao
                                                    SubItemdaPrincipalTamanho.Descricao = p.descricao
                                                    SubItemdaPrincipalTamanho.IndiceAgru = Chr(tlabel)
                                                    If qtdeSabores>0
                                                        SubItemdaPrincipalTamanho.NumeroSaboresPizza = qtdeSabores
                                                        SubItemdaPrincipalTamanho.QtdeSabores = qtdeSabores
                                                    End If
                                                    TListaSubItens.Add(SubItemdaPrincipalTamanho)
                                                    Contador += 1
                                                End If
                                            Next
                                        End If
                                    End If

                                End If
                                ' When the flavor gave no numeric code, including when s.Produto
                                ' is missing, the chosen produtoTamanho is added instead, with its
                                ' code as received.
                                If s.produtoTamanho IsNot Nothing And Not EncontrouCodPdvNoSabor
                                    Dim SubItemSaborTamanho = New SubItemPadrao
                                    SubItemSaborTamanho.Contador = Contador
                                    SubItemSaborTamanho.CodigoPDV = mCstr(s.produtoTamanho.codigoPdv)
                                    SubItemSaborTamanho.PrecoUnitario = mCdec(RetornaValorFormatado(s.produtoTamanho.preco, False))
                                    SubItemSaborTamanho.Quantidade = 1
                                    SubItemSaborTamanho.ValorTotal = mCdec(RetornaValorFormatado(s.produtoTamanho.preco, False))
                                    SubItemSaborTamanho.IdVinculo = IdvinculoItem
                                    SubItemSaborTamanho.Nome = s.produtoTamanho.descricao
                                    SubItemSaborTamanho.Descricao = s.produtoTamanho.descricao
                                    SubItemSaborTamanho.IndiceAgru = Chr(tlabel)
                                    If qtdeSabores > 0
                                        SubItemSaborTamanho.NumeroSaboresPizza = qtdeSabores
                                        SubItemSaborTamanho.QtdeSabores = qtdeSabores
                                    End If
                                    TListaSubItens.Add(SubItemSaborTamanho)
                                    Contador += 1
                                End If
                            Next
                        End If
                    End If
                    ' The fixed fields campo0 to campo2 use quantity 1, and their unit
                    ' value doubles as the total. The lista0 options below use their own qtde and
                    ' valorTotal instead.
                    If r.adicionais IsNot Nothing
                        ' campo0, campo1 and campo2 are each added on their own when present, in
                        ' that order, and that order sets their Contador sequence.
                        If r.adicionais.campo0 IsNot Nothing
                            Dim SubItemAdicional0 = New SubItemPadrao
                            SubItemAdicional0.Contador = Contador
                            SubItemAdicional0.CodigoPDV = mCstr(r.adicionais.campo0.codigoPdv)
                            SubItemAdicional0.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.campo0.valor, False))
                            SubItemAdicional0.Quantidade = 1
                            SubItemAdicional0.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.campo0.valor, False))
                            SubItemAdicional0.IdVinculo = IdvinculoItem
                            SubItemAdicional0.Nome = r.adicionais.campo0.nome
                            SubItemAdicional0.Descricao = r.adicionais.campo0.descricao
                            SubItemAdicional0.IndiceAgru = Chr(tlabel)
                            TListaSubItens.Add(SubItemAdicional0)
                            Contador += 1
                        End If

                        If r.adicionais.campo1 IsNot Nothing
                            Dim SubItemAdicional1 = New SubItemPadrao
                            SubItemAdicional1.Contador = Contador
                            SubItemAdicional1.CodigoPDV = mCstr(r.adicionais.campo1.codigoPdv)
                            SubItemAdicional1.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.campo1.valor, False))
                            SubItemAdicional1.Quantidade = 1
                            SubItemAdicional1.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.campo1.valor, False))
                            SubItemAdicional1.IdVinculo = IdvinculoItem
                            SubItemAdicional1.Nome = r.adicionais.campo1.nome
                            SubItemAdicional1.Descricao = r.adicionais.campo1.descricao
                            SubItemAdicional1.IndiceAgru = Chr(tlabel)
                            TListaSubItens.Add(SubItemAdicional1)
                            Contador += 1
                        End If

                        If r.adicionais.campo2 IsNot Nothing
                            Dim SubItemAdicional2 = New SubItemPadrao
                            SubItemAdicional2.Contador = Contador
                            SubItemAdicional2.CodigoPDV = mCstr(r.adicionais.campo2.codigoPdv)
                            SubItemAdicional2.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.campo2.valor, False))
                            SubItemAdicional2.Quantidade = 1
                            SubItemAdicional2.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.campo2.valor, False))
                            SubItemAdicional2.IdVinculo = IdvinculoItem
                            SubItemAdicional2.Nome = r.adicionais.campo2.nome
                            SubItemAdicional2.Descricao = r.adicionais.campo2.descricao
                            SubItemAdicional2.IndiceAgru = Chr(tlabel)
                            TListaSubItens.Add(SubItemAdicional2)
                            Contador += 1
                        End If

                        ' The fixed names opcao_A to opcao_E match the keys TratarJSon writes.
                        ' Each option is skipped when it or its inner opcao object is missing.
                        If r.adicionais.lista0 IsNot Nothing
                            If r.adicionais.lista0.opcao_A IsNot Nothing
                                If r.adicionais.lista0.opcao_A.opcao IsNot Nothing
                                    Dim SubItemAdicionalA = New SubItemPadrao
                                    SubItemAdicionalA.Contador = Contador
                                    SubItemAdicionalA.CodigoPDV = mCstr(r.adicionais.lista0.opcao_A.opcao.codigoPdv)
                                    SubItemAdicionalA.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_A.opcao.valor, False))
                                    ' Quantity and total come from the option itself. Example:
                                    ' qtde 2 with valorTotal 6 is stored as Quantidade 2 and
                                    ' ValorTotal 6, beside the unit valor.
                                    SubItemAdicionalA.Quantidade = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_A.qtde, False))
                                    SubItemAdicionalA.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_A.valorTotal, False))
                                    SubItemAdicionalA.IdVinculo = IdvinculoItem
                                    SubItemAdicionalA.Nome = r.adicionais.lista0.opcao_A.opcao.nome
                                    SubItemAdicionalA.Descricao = r.adicionais.lista0.opcao_A.opcao.descricao
                                    SubItemAdicionalA.IndiceAgru = Chr(tlabel)
                                    TListaSubItens.Add(SubItemAdicionalA)
                                    Contador += 1
                                End If
                            End If
                            If r.adicionais.lista0.opcao_B IsNot Nothing
                                If r.adicionais.lista0.opcao_B.opcao IsNot Nothing
                                    Dim SubItemAdicionalB = New SubItemPadrao
                                    SubItemAdicionalB.Contador = Contador
                                    SubItemAdicionalB.CodigoPDV = mCstr(r.adicionais.lista0.opcao_B.opcao.codigoPdv)
                                    SubItemAdicionalB.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_B.opcao.valor, False))
                                    SubItemAdicionalB.Quantidade = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_B.qtde, False))
                                    SubItemAdicionalB.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_B.valorTotal, False))
                                    SubItemAdicionalB.IdVinculo = IdvinculoItem
                                    SubItemAdicionalB.Nome = r.adicionais.lista0.opcao_B.opcao.nome
                                    SubItemAdicionalB.Descricao = r.adicionais.lista0.opcao_B.opcao.descricao
                                    SubItemAdicionalB.IndiceAgru = Chr(tlabel)
                                    TListaSubItens.Add(SubItemAdicionalB)
                                    Contador += 1
                                End If
                            End If
                            If r.adicionais.lista0.opcao_C IsNot Nothing
                                If r.adicionais.lista0.opcao_C.opcao IsNot Nothing
                                    Dim SubItemAdicionalC = New SubItemPadrao
                                    SubItemAdicionalC.Contador = Contador
                                    SubItemAdicionalC.CodigoPDV = mCstr(r.adicionais.lista0.opcao_C.opcao.codigoPdv)
                                    SubItemAdicionalC.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_C.opcao.valor, False))
                                    SubItemAdicionalC.Quantidade = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_C.qtde, False))
                                    SubItemAdicionalC.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_C.valorTotal, False))
                                    SubItemAdicionalC.IdVinculo = IdvinculoItem
                                    SubItemAdicionalC.Nome = r.adicionais.lista0.opcao_C.opcao.nome
                                    SubItemAdicionalC.Descricao = r.adicionais.lista0.opcao_C.opcao.descricao
                                    SubItemAdicionalC.IndiceAgru = Chr(tlabel)
                                    TListaSubItens.Add(SubItemAdicionalC)
                                    Contador += 1
                                End If
                            End If
                            If r.adicionais.lista0.opcao_D IsNot Nothing
                                If r.adicionais.lista0.opcao_D.opcao IsNot Nothing
                                    Dim SubItemAdicionalD = New SubItemPadrao
                                    SubItemAdicionalD.Contador = Contador
                                    SubItemAdicionalD.CodigoPDV = mCstr(r.adicionais.lista0.opcao_D.opcao.codigoPdv)
                                    SubItemAdicionalD.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_D.opcao.valor, False))
                                    SubItemAdicionalD.Quantidade = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_D.qtde, False))
                                    SubItemAdicionalD.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_D.valorTotal, False))
                                    SubItemAdicionalD.IdVinculo = IdvinculoItem
                                    SubItemAdicionalD.Nome = r.adicionais.lista0.opcao_D.opcao.nome
                                    SubItemAdicionalD.Descricao = r.adicionais.lista0.opcao_D.opcao.descricao
                                    SubItemAdicionalD.IndiceAgru = Chr(tlabel)
                                    TListaSubItens.Add(SubItemAdicionalD)
                                    Contador += 1
                                End If
                            End If
                            If r.adicionais.lista0.opcao_E IsNot Nothing
                                If r.adicionais.lista0.opcao_E.opcao IsNot Nothing
                                    Dim SubItemAdicionalE = New SubItemPadrao
                                    SubItemAdicionalE.Contador = Contador
                                    SubItemAdicionalE.CodigoPDV = mCstr(r.adicionais.lista0.opcao_E.opcao.codigoPdv)
                                    SubItemAdicionalE.PrecoUnitario = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_E.opcao.valor, False))
                                    SubItemAdicionalE.Quantidade = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_E.qtde, False))
                                    SubItemAdicionalE.ValorTotal = mCdec(RetornaValorFormatado(r.adicionais.lista0.opcao_E.valorTotal, False))
                                    SubItemAdicionalE.IdVinculo = IdvinculoItem
                                    SubItemAdicionalE.Nome = r.adicionais.lista0.opcao_E.opcao.nome
                                    SubItemAdicionalE.Descricao = r.adicionais.lista0.opcao_E.opcao.descricao
                                    SubItemAdicionalE.IndiceAgru = Chr(tlabel)
                                    TListaSubItens.Add(SubItemAdicionalE)
                                    Contador += 1
                                End If
                            End If
                        End If
                    End If
                    ' ListaSubItens is assigned only when at least one sub-item was produced.
                    If TListaSubItens IsNot Nothing AndAlso TListaSubItens.Count > 0
                        ItemPrincipal.ListaSubItens = TListaSubItens
                    End If
                    TListaItens.Add(ItemPrincipal)
                Next
            Next
            ' Alignment runs over the complete list before MovEntra rows are generated. The
            ' generation uses XEntrega.CLIENTE, which the customer step above has already set.
            Dim tt As New ItemPadrao
            tt.AlinhaRegistrosItensPadrao(TListaItens, "MeuCardapio", False)
            TMoventra = tt.GeraRegistrosMoventra(TListaItens, XEntrega.CLIENTE, True)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Stores Codigo as the number of the last processed order. The UPDATE has no WHERE clause, so
    ''' every Config row is set, and True means at least one row changed.
    ''' </summary>
    Function GravaCodigoUltimoPedido(Codigo As Integer) As Boolean
        Dim Comm As New SqlCommand
        Try
            Comm.Connection = New SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()
            Comm.CommandText = "Update Config Set NumeroUltimoPedidoMeuCardapio=@NumeroUltimoPedidoMeuCardapio"
            Comm.Parameters.Clear()
            ' The integer goes in as a VarChar parameter, so it is stored as text.
            Comm.Parameters.Add("@NumeroUltimoPedidoMeuCardapio", SqlDbType.VarChar).Value = Codigo
            If Comm.ExecuteNonQuery>0
                Return true
            Else
                Return False
            End If
        Catch ex As Exception
            ' Errors are rethrown as a plain Exception that carries only the message, so the
            ' original exception type does not reach the caller.
            Throw New Exception(ex.Message)
        Finally
            ' Close runs on success and on failure; each call creates its own connection and
            ' shares it with nothing else.
            Comm.Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Saves the trimmed client id and secret for the integration into every Config row. It returns
    ''' True when the UPDATE changed at least one row.
    ''' </summary>
    Function GravaDadosIntegracao(VClientId As String, VClientSecret As String) As Boolean
        Dim Comm As New SqlCommand
        Try
            Comm.Connection = New SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()
            Comm.CommandText = "Update Config Set client_idMeuCardapio=@client_idMeuCardapio,client_secretMeuCardapio=@client_secretMeuCardapio"
            Comm.Parameters.Clear()
            ' Trim on a Nothing argument throws inside the Try, so the error comes out through the
            ' same rethrow.
            Comm.Parameters.Add("@client_idMeuCardapio", SqlDbType.VarChar).Value = VClientId.Trim
            Comm.Parameters.Add("@client_secretMeuCardapio", SqlDbType.VarChar).Value = VClientSecret.Trim
            If Comm.ExecuteNonQuery>0
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            Comm.Connection.Close()
        End Try
    End Function
End Class
End Namespace
