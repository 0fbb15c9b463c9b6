''' <summary>
''' Holds one line item (a main entry with optional sub-items and extra observation entries) and
''' turns a list of such lines into MovEntra movement records. AlinhaRegistrosItensPadrao runs first
''' and works in place on the shared ItemPadrao and SubItemPadrao objects. In a fixed order of
''' passes it normalizes codes, fills missing prices, detects pizzas and applies fraction prefixes,
''' spreads parent values onto coded sub-items, and sets the Maior price flag. GeraRegistrosMoventra
''' then reads the aligned list, looks codes up through ProdutoTaltatix and Observac, and emits one
''' movement per catalog product found, routing free-text notes onto movements by IndiceAgru. Later
''' passes rely on values written by earlier ones, so the pass order in each method must be kept.
''' Both methods also read Operador, NomeOperador, VMaquina and VCodLoja, which are defined outside
''' this class.
''' </summary>
Public Class ItemPadrao
    ''' <summary>
    ''' After alignment this holds one of these: a code accepted by TemNumeroESomenteNumero, a code
    ''' accepted by TemNumeroESomenteLetraO, the digits left from a P-form code, "0", or an empty
    ''' string. Later passes treat "0" and empty alike as having no catalog product.
    ''' </summary>
    Public Property CodigoPDV As String
    Public Property Nome As String
    Public Property Descricao As String
    Public Property Obs As String
    ''' <summary>
    ''' PrecoUnitario, Quantidade and ValorTotal are kept so that ValorTotal equals PrecoUnitario
    ''' times Quantidade wherever a pass recomputes them. A Quantidade of zero is turned into 1 when
    ''' a price has to be derived from it.
    ''' </summary>
    Public Property PrecoUnitario As Double
    Public Property Quantidade As Double
    Public Property ValorTotal As Double
    ''' <summary>
    ''' GeraRegistrosMoventra gathers free-text observations under each IndiceAgru value and appends
    ''' them to movements that carry the same value, so equal values tie lines together.
    ''' </summary>
    Public Property IndiceAgru As String
    Public Property IdVinculo As Integer
    ''' <summary>
    ''' Values above 1, together with a product whose Vinculo is PIZZAS, mark a pizza. On sub-items,
    ''' the values 2 to 5 pick the 1/2 to 1/5 fraction prefix.
    ''' </summary>
    Public Property QtdeSabores As Integer
    Public Property Vinculo As String
    Public Property NumeroSaboresPizza As Integer = 0
    ''' <summary>
    ''' Set by the pizza pass when the looked-up product's Vinculo, trimmed and upper-cased, is
    ''' PIZZAS. The whole-pizza split counts sub-items that carry this flag.
    ''' </summary>
    Public Property EhPizza As Boolean = False
    ''' <summary>
    ''' GeraRegistrosMoventra uses the code 99999999 only when this is True, and the normal product
    ''' path requires it to be False.
    ''' </summary>
    Public Property CodigoPdvIncorreto As Boolean = False
    ''' <summary>
    ''' Set during alignment when the product's Maior is "S" and the quantity is strictly between 0
    ''' and 1. The pass for one platform and store then raises grouped fractions to their highest
    ''' unit price.
    ''' </summary>
    Public Property CobrarPrecoDaMaior As Boolean = False
    Public Property CodigoPdvDeObservacao As Boolean = False
    ''' <summary>
    ''' May be Nothing. Each pass that walks it tests for Nothing first.
    ''' </summary>
    Public ListaSubItens As List(Of SubItemPadrao)
    ''' <summary>
    ''' Alignment leaves these entries untouched. GeraRegistrosMoventra turns each entry whose code
    ''' finds a catalog product into an extra movement.
    ''' </summary>
    Public RelacaoObsLancada As List(Of SubItemPadrao)
    Public Property IsTotem As Boolean = False
    Public Property DisplayId As String = ""

    ''' <summary>
    ''' Rewrites the list's items in place through a chain of passes, each reading what the previous
    ''' one wrote. Plataforma is used only to enable the grouped highest-price pass.
    ''' NaoCobrarPrecoDaMaior suppresses setting the CobrarPrecoDaMaior flag.
    ''' </summary>
    Public Function AlinhaRegistrosItensPadrao(ByRef RelacaoItensPadrao As List(Of ItemPadrao), Optional Plataforma As String = "", Optional ByVal NaoCobrarPrecoDaMaior As Boolean = False)
        Try

            ' Pass 1: a sub-item with an empty code that still carries value hands that value to
            ' its parent and is zeroed. For example, a parent priced 30 with a sub "Borda" coded
            ' "" and priced 5 ends at 35, and the sub ends at 0. This runs before code
            ' normalization, so a sub whose code is blanked only in the next pass keeps its value
            ' here; the zero-code pass further down handles those.
            For Each reg In RelacaoItensPadrao
                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        If regSub.CodigoPDV.Trim.Length = 0 And (mCdec(regSub.PrecoUnitario) > 0 Or mCdec(regSub.ValorTotal) > 0) Then
                            reg.PrecoUnitario += regSub.PrecoUnitario
                            reg.ValorTotal += regSub.ValorTotal
                            regSub.PrecoUnitario = 0
                            regSub.ValorTotal = 0
                        End If
                    Next
                End If
            Next

            ' Pass 2: normalizes codes on items and sub-items. Codes that pass the numeric test or
            ' the O-form test are kept as written. P-form codes are reduced to
            ' RetornaSomenteNumero. Everything else becomes empty, so later lookups skip it.
            For Each reg In RelacaoItensPadrao
                'trata CodigoPDV correto
                If TemNumeroESomenteNumero(mCstr(reg.CodigoPDV)) And RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0 Then
                    ' Accepted by the numeric test; the assignment leaves the value unchanged.
                    reg.CodigoPDV = reg.CodigoPDV
                ElseIf TemNumeroESomenteLetraO(mCstr(reg.CodigoPDV)) And RetornaSomenteNumeroLetraO(mCstr(reg.CodigoPDV)).Length > 0 Then
                    reg.CodigoPDV = reg.CodigoPDV
                ElseIf TemNumeroESomenteLetraP(mCstr(reg.CodigoPDV)) And RetornaSomenteNumeroLetraP(mCstr(reg.CodigoPDV)).Length > 0 Then
                    ' From here on a P-form code is looked up like a plain catalog code, because
                    ' only its digits remain.
                    reg.CodigoPDV = RetornaSomenteNumero(reg.CodigoPDV)
                Else
                    reg.CodigoPDV = "" 'codigo inexistente, não tratar
                End If

                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        'trata CodigoPDV correto
                        If TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) And RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0 Then
                            regSub.CodigoPDV = regSub.CodigoPDV
                        ElseIf TemNumeroESomenteLetraO(mCstr(regSub.CodigoPDV)) And RetornaSomenteNumeroLetraO(mCstr(regSub.CodigoPDV)).Length > 0 Then
                            regSub.CodigoPDV = regSub.CodigoPDV
                        ElseIf TemNumeroESomenteLetraP(mCstr(regSub.CodigoPDV)) And RetornaSomenteNumeroLetraP(mCstr(regSub.CodigoPDV)).Length > 0 Then
                            regSub.CodigoPDV = RetornaSomenteNumero(regSub.CodigoPDV)
                        Else
                            regSub.CodigoPDV = "" 'codigo inexistente, não tratar
                        End If
                    Next
                End If
            Next

            ' Pass 3: fills a missing total or unit price from the other one. Lines where both are
            ' zero or both are set are left alone.
            For Each reg In RelacaoItensPadrao
                If reg.PrecoUnitario > 0 And reg.ValorTotal = 0 Then
                    If reg.Quantidade = 0 Then
                        reg.Quantidade = 1
                    End If
                    ' For example, price 12, quantity 0 and total 0 become quantity 1 and total
                    ' 12.
                    reg.ValorTotal = reg.PrecoUnitario * reg.Quantidade
                ElseIf reg.PrecoUnitario = 0 And reg.ValorTotal > 0 Then
                    If reg.Quantidade > 0 Then
                        reg.PrecoUnitario = reg.ValorTotal / reg.Quantidade
                    Else
                        reg.Quantidade = 1
                        reg.PrecoUnitario = reg.ValorTotal
                    End If
                End If

                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        If regSub.PrecoUnitario > 0 And regSub.ValorTotal = 0 Then
                            If regSub.Quantidade = 0 Then
                                regSub.Quantidade = 1
                            End If
                            regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                        ElseIf regSub.PrecoUnitario = 0 And regSub.ValorTotal > 0 Then
                            If regSub.Quantidade > 0 Then
                                regSub.PrecoUnitario = regSub.ValorTotal / regSub.Quantidade
                            Else
                                regSub.Quantidade = 1
                                regSub.PrecoUnitario = regSub.ValorTotal
                            End If
                        End If
                    Next
                End If
            Next

            ' Pass 4: the first three characters of the trimmed name decide the quantity. For
            ' example, "1/3 Calabresa" priced 45 gets quantity 0.333 and total 14.985. Only a
            ' leading prefix counts, so "Meia 1/2" is not matched.
            For Each reg In RelacaoItensPadrao
                ' The inequality test skips lines already at that quantity, so their ValorTotal is
                ' not recomputed here.
                If Mid(mCstr(reg.Nome).Trim, 1, 3) = "1/2" And reg.Quantidade <> 0.5 Then
                    reg.Quantidade = 0.5
                    reg.ValorTotal = reg.PrecoUnitario * reg.Quantidade
                ElseIf Mid(mCstr(reg.Nome).Trim, 1, 3) = "1/3" And reg.Quantidade <> 0.333 Then
                    reg.Quantidade = 0.333
                    reg.ValorTotal = reg.PrecoUnitario * reg.Quantidade
                ElseIf Mid(mCstr(reg.Nome).Trim, 1, 3) = "1/4" And reg.Quantidade <> 0.25 Then
                    reg.Quantidade = 0.25
                    reg.ValorTotal = reg.PrecoUnitario * reg.Quantidade
                ElseIf Mid(mCstr(reg.Nome).Trim, 1, 3) = "1/5" And reg.Quantidade <> 0.2 Then
                    reg.Quantidade = 0.2
                    reg.ValorTotal = reg.PrecoUnitario * reg.Quantidade
                End If

                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        If Mid(mCstr(regSub.Nome).Trim, 1, 3) = "1/2" And regSub.Quantidade <> 0.5 Then
                            regSub.Quantidade = 0.5
                            regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                        ElseIf Mid(mCstr(regSub.Nome).Trim, 1, 3) = "1/3" And regSub.Quantidade <> 0.333 Then
                            regSub.Quantidade = 0.333
                            regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                        ElseIf Mid(mCstr(regSub.Nome).Trim, 1, 3) = "1/4" And regSub.Quantidade <> 0.25 Then
                            regSub.Quantidade = 0.25
                            regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                        ElseIf Mid(mCstr(regSub.Nome).Trim, 1, 3) = "1/5" And regSub.Quantidade <> 0.2 Then
                            regSub.Quantidade = 0.2
                            regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                        End If
                    Next
                End If
            Next

            'coloca o nome das pizzas com a fração padrão correta 1/2, 1/3... 1/5 
            For Each reg In RelacaoItensPadrao
                ' The pizza count is reset for each main item and covers the item and its
                ' sub-items. A sub that gets a fraction prefix adds the fraction on top of the 1
                ' it already added. For example, two 2-flavor subs give 1 + 0.5 + 1 + 0.5 = 3.
                Dim QtdePizzas As Double = 0
                Dim Produto As New ProdutoTaltatix
                ' The product is looked up only for codes passing the numeric test. Otherwise
                ' Produto stays a fresh ProdutoTaltatix, and its Vinculo and CODIGO are whatever
                ' the constructor leaves.
                If TemNumeroESomenteNumero(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0 Then
                    Produto = Produto.RetornaProduto(reg.CodigoPDV, 1, reg.Nome, reg.PrecoUnitario, "", Produto, False, False)
                ElseIf Not (TemNumeroESomenteLetraO(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0) And Not (TemNumeroESomenteLetraP(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0) Then
                    reg.CodigoPDV = "0" 'codigo inexistente, não tratar
                End If
                ' The first condition also requires more than one flavor and a found product. The
                ' second accepts any PIZZAS link. Either way, EhPizza is set and the count rises
                ' by 1.
                If (mCint(reg.QtdeSabores, 0) > 1) AndAlso TemNumeroESomenteNumero(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0 AndAlso Produto.CODIGO > 0 AndAlso mCstr(Produto.Vinculo).Trim.ToUpper = "PIZZAS" Then
                    reg.EhPizza = True
                    QtdePizzas += 1
                ElseIf mCstr(Produto.Vinculo).Trim.ToUpper = "PIZZAS" Then
                    reg.EhPizza = True
                    QtdePizzas += 1
                Else
                    ' A code whose product was not found, and which is neither O-form nor P-form,
                    ' is cleared. A "0" set just above can therefore become empty again.
                    If mCint(Produto.CODIGO, 0) = "0" And Not (TemNumeroESomenteLetraO(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0) And Not (TemNumeroESomenteLetraP(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0) Then
                        'codigo nao encontrado
                        reg.CodigoPDV = ""
                    End If
                End If

                ' For sub-items, numeric and P-form codes are looked up by their digits only.
                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        Dim PizzaSub As New ProdutoTaltatix
                        If (TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) Then
                            PizzaSub = PizzaSub.RetornaProduto(RetornaSomenteNumero(regSub.CodigoPDV), 1, regSub.Nome, regSub.PrecoUnitario, "", PizzaSub, False, False)
                        End If
                        ' Only a pizza sub with more than one flavor reaches the fraction
                        ' branches; a PIZZAS sub without that condition counts as a whole pizza.
                        If (mCint(regSub.QtdeSabores, 0) > 1) AndAlso TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0 AndAlso PizzaSub.CODIGO > 0 AndAlso mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" Then
                            regSub.EhPizza = True
                            QtdePizzas += 1
                            ' For example, a sub with QtdeSabores 2 priced 60 whose product allows
                            ' VendaFracaoMeio becomes "1/2 <name>" with quantity 0.5 and total 30.
                            ' The name check stops a second prefix. Because And does not
                            ' short-circuit, VendaFracaoMeio is called whenever this ElseIf is
                            ' reached.
                            If mCint(regSub.QtdeSabores, 0) = 2 AndAlso mCstr(regSub.Nome).IndexOf("1/2") < 0 And PizzaSub.VendaFracaoMeio() Then
                                regSub.Nome = "1/2 " & mCstr(regSub.Nome)
                                regSub.Quantidade = 0.5
                                regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                QtdePizzas += 0.5
                            ElseIf mCint(regSub.QtdeSabores, 0) = 3 AndAlso mCstr(regSub.Nome).IndexOf("1/3") < 0 And PizzaSub.VendaFracaoTerco() Then
                                regSub.Nome = "1/3 " & mCstr(regSub.Nome)
                                regSub.Quantidade = 0.333
                                QtdePizzas += 0.333
                                regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                            ElseIf mCint(regSub.QtdeSabores, 0) = 4 AndAlso mCstr(regSub.Nome).IndexOf("1/4") < 0 And PizzaSub.VendaFracaoQuarto() Then
                                regSub.Nome = "1/4 " & mCstr(regSub.Nome)
                                regSub.Quantidade = 0.25
                                QtdePizzas += 0.25
                                regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                            ElseIf mCint(regSub.QtdeSabores, 0) = 5 AndAlso mCstr(regSub.Nome).IndexOf("1/5") < 0 And PizzaSub.VendaFracaoQuinto() Then
                                regSub.Nome = "1/5 " & mCstr(regSub.Nome)
                                regSub.Quantidade = 0.2
                                QtdePizzas += 0.2
                                regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                            End If
                        ElseIf mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" Then
                            QtdePizzas += 1
                            regSub.EhPizza = True
                        Else
                            ' A sub whose product was not found, and which is neither O-form nor
                            ' P-form, has its code cleared.
                            If mCint(PizzaSub.CODIGO, 0) = 0 And Not (TemNumeroESomenteLetraO(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) And Not (TemNumeroESomenteLetraP(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) > 0 Then
                                'codigo nao encontrado
                                regSub.CodigoPDV = ""
                            End If
                        End If
                    Next

                    ' Whole-pizza split: it runs only when the count exceeds 1, more than one sub
                    ' is a pizza, and no sub name already holds a fraction marker.
                    If QtdePizzas > 1 Then 'tratamento para 1/2, 1/3, 1/4, 1/5 e inteiro
                        ' The count must then equal exactly 2, 3, 4 or 5 to choose a fraction. For
                        ' example, a non-pizza main item with two pizza subs gives 2, so both
                        ' become "1/2" with quantity 0.5. A pizza main item with two pizza subs
                        ' gives 3, so both become thirds. A count that is not a whole number
                        ' matches no branch.
                        If reg.ListaSubItens.Where(Function(e) e.EhPizza).Count > 1 AndAlso reg.ListaSubItens.Where(Function(e) e.Nome.IndexOf("1/2") >= 0).Count <= 0 AndAlso reg.ListaSubItens.Where(Function(e) e.Nome.IndexOf("1/3") >= 0).Count <= 0 AndAlso reg.ListaSubItens.Where(Function(e) e.Nome.IndexOf("1/4") >= 0).Count <= 0 AndAlso reg.ListaSubItens.Where(Function(e) e.Nome.IndexOf("1/5") >= 0).Count <= 0 Then
                            For Each regSub In reg.ListaSubItens
                                If regSub.EhPizza Then
                                    Dim PizzaSub As New ProdutoTaltatix
                                    ' The product is fetched again because the PizzaSub from the
                                    ' previous loop is out of scope.
                                    If (TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) Or (TemNumeroESomenteLetraP(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0) Then
                                        PizzaSub = PizzaSub.RetornaProduto(RetornaSomenteNumero(regSub.CodigoPDV), 1, regSub.Nome, regSub.PrecoUnitario, "", PizzaSub, False, False)
                                    End If
                                    ' Only Nome and Quantidade change in this split; ValorTotal
                                    ' keeps the value it had before.
                                    If QtdePizzas = 2 AndAlso mCstr(regSub.Nome).IndexOf("1/2") < 0 AndAlso mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" AndAlso PizzaSub.VendaFracaoMeio() Then
                                        regSub.Nome = "1/2 " & mCstr(regSub.Nome)
                                        regSub.Quantidade = 0.5
                                    ElseIf QtdePizzas = 3 AndAlso mCstr(regSub.Nome).IndexOf("1/3") < 0 AndAlso mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" AndAlso PizzaSub.VendaFracaoTerco() Then
                                        regSub.Nome = "1/3 " & mCstr(regSub.Nome)
                                        regSub.Quantidade = 0.333
                                    ElseIf QtdePizzas = 4 AndAlso mCstr(regSub.Nome).IndexOf("1/4") < 0 AndAlso mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" AndAlso PizzaSub.VendaFracaoQuarto() Then
                                        regSub.Nome = "1/4 " & mCstr(regSub.Nome)
                                        regSub.Quantidade = 0.25
                                    ElseIf QtdePizzas = 5 AndAlso mCstr(regSub.Nome).IndexOf("1/5") < 0 AndAlso mCstr(PizzaSub.Vinculo).Trim.ToUpper = "PIZZAS" AndAlso PizzaSub.VendaFracaoQuinto() Then
                                        regSub.Nome = "1/5 " & mCstr(regSub.Nome)
                                        regSub.Quantidade = 0.2
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' Pass 6: a parent that has value but no numeric catalog code shares its unit price
            ' among its coded sub-items. The divisor counts subs by RetornaSomenteNumero alone,
            ' while the loop also requires TemNumeroESomenteNumero. The parent's own values are
            ' not reduced here.
            For Each reg In RelacaoItensPadrao
                If mCdec(reg.ValorTotal) > 0 And (Not TemNumeroESomenteNumero(mCstr(reg.CodigoPDV)) OrElse RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length = 0) AndAlso reg.ListaSubItens IsNot Nothing Then
                    Dim QtdeItensComCodigoPDV As Integer = (From x In reg.ListaSubItens Where RetornaSomenteNumero(mCstr(x.CodigoPDV)).Length > 0).ToList.Count
                    For Each regSub In reg.ListaSubItens
                        Dim ProdutoSub As New ProdutoTaltatix
                        If TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0 Then
                            ' The sum is recomputed for each sub, so shares stop once the sub
                            ' totals reach the parent total. For example, with a parent total of
                            ' 40 and two coded subs at price 0 and quantity 1, the first gets 20
                            ' (sum 20 < 40) and the second gets 20 (sum 40).
                            If reg.ListaSubItens.Sum(Function(e) mCdec(e.ValorTotal)) < mCdec(reg.ValorTotal) Then
                                ProdutoSub = ProdutoSub.RetornaProduto(regSub.CodigoPDV, 1, regSub.Nome, regSub.PrecoUnitario, "", ProdutoSub, False, False)
                                If ProdutoSub.CODIGO > 0 And regSub.Quantidade > 0 And regSub.Quantidade < 1 Then
                                    ' For a fractional quantity, the share is spread over that
                                    ' quantity. For example, with a parent price of 40, two coded
                                    ' subs, and a sub price of 0 with quantity 0.5, the result is
                                    ' (0 + 20) / 0.5 = 40 per unit and 20 in total.
                                    regSub.PrecoUnitario = (regSub.PrecoUnitario + reg.PrecoUnitario / QtdeItensComCodigoPDV) / regSub.Quantidade
                                    regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                ElseIf ProdutoSub.CODIGO > 0 And regSub.Quantidade >= 1 Then
                                    If QtdeItensComCodigoPDV > 0 Then
                                        ' For a whole quantity, the share is added to the unit
                                        ' price as is, and the total is recomputed from it.
                                        regSub.PrecoUnitario = regSub.PrecoUnitario + (reg.PrecoUnitario / QtdeItensComCodigoPDV)
                                        regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    Else
                                        regSub.PrecoUnitario = regSub.PrecoUnitario + (reg.PrecoUnitario)
                                        regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    End If
                                Else
                                    ' This branch is reached when the product was not found or the
                                    ' quantity is not positive, and it applies the same additive
                                    ' share.
                                    If QtdeItensComCodigoPDV > 0 Then
                                        regSub.PrecoUnitario = regSub.PrecoUnitario + (reg.PrecoUnitario / QtdeItensComCodigoPDV)
                                        regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    Else
                                        regSub.PrecoUnitario = regSub.PrecoUnitario + (reg.PrecoUnitario)
                                        regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            ' Pass 7: sets CobrarPrecoDaMaior on main items and sub-items whose found product has
            ' Maior "S" and whose quantity is strictly between 0 and 1. For example, quantity 0.5
            ' is flagged and quantity 1 is not. Lines already flagged are skipped.
            ' NaoCobrarPrecoDaMaior blocks the flag everywhere.
            For Each reg In RelacaoItensPadrao
                Dim ProdutoSub As New ProdutoTaltatix

                If TemNumeroESomenteNumero(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0 Then
                    ProdutoSub = ProdutoSub.RetornaProduto(reg.CodigoPDV, 1, reg.Nome, reg.PrecoUnitario, "", ProdutoSub, False, False)
                    If ProdutoSub.CODIGO > 0 AndAlso mCstr(ProdutoSub.Maior) = "S" AndAlso mCdec(reg.Quantidade) > 0 AndAlso mCdec(reg.Quantidade) < 1 AndAlso Not mBool(reg.CobrarPrecoDaMaior) And Not NaoCobrarPrecoDaMaior Then
                        reg.CobrarPrecoDaMaior = True
                    End If
                End If

                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        Dim ProdutoSubSub As New ProdutoTaltatix
                        If TemNumeroESomenteNumero(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regSub.CodigoPDV)).Length > 0 Then
                            ProdutoSubSub = ProdutoSubSub.RetornaProduto(regSub.CodigoPDV, 1, regSub.Nome, regSub.PrecoUnitario, "", ProdutoSubSub, False, False)
                            If ProdutoSubSub.CODIGO > 0 And ProdutoSubSub.Maior = "S" And regSub.Quantidade > 0 And regSub.Quantidade < 1 And Not regSub.CobrarPrecoDaMaior And Not NaoCobrarPrecoDaMaior Then
                                regSub.CobrarPrecoDaMaior = True
                            End If
                        End If
                    Next
                End If
            Next

            ' Pass 8 runs only for the single Plataforma value and VCodLoja value tested here.
            ' Flagged fractional subs are grouped in list order, and a group closes once their
            ' quantities reach 0.96. Two halves (1.0) or three thirds at 0.333 (0.999) therefore
            ' each close a group. Every member of a closed group gets the group's highest unit
            ' price.
            If Plataforma = "MeuCardapio" And VCodLoja = 2121 Then
                ' Matching is by Contador and the list is cleared per item, so prices from one
                ' item never reach another item's subs. Within an item, subs that share a Contador
                ' all receive the price.
                Dim RelacaoMaiores As New List(Of CobrarPrecoDaMaior)

                For Each reg In RelacaoItensPadrao
                    If reg.ListaSubItens IsNot Nothing Then
                        Dim ValorMaior As Double = 0
                        Dim QtdeSomada As Double = 0
                        Dim RelacaoContadorComQtdeMenor = New List(Of Integer)
                        For Each regSub In reg.ListaSubItens
                            ' mCint of the code must exceed zero, so a "0" code never joins a
                            ' group.
                            If TemNumeroESomenteNumero(regSub.CodigoPDV) AndAlso RetornaSomenteNumero(regSub.CodigoPDV).Length > 0 AndAlso mCint(regSub.CodigoPDV, 0) > 0 AndAlso mBool(regSub.CobrarPrecoDaMaior) AndAlso regSub.Quantidade > 0 AndAlso regSub.Quantidade < 1 Then
                                If regSub.PrecoUnitario > ValorMaior Then
                                    ValorMaior = regSub.PrecoUnitario
                                End If
                                RelacaoContadorComQtdeMenor.Add(regSub.Contador)
                                QtdeSomada += regSub.Quantidade
                                ' For example, halves priced 50 and 60 close a group at quantity
                                ' 1.0, and both become 60 with a total of 30 each. Subs left in a
                                ' group that never reaches 0.96 keep their own price.
                                If QtdeSomada >= 0.96 Then
                                    For Each regContador In RelacaoContadorComQtdeMenor
                                        Dim ItemMaior = New CobrarPrecoDaMaior
                                        ItemMaior.Contador = regContador
                                        ItemMaior.CobrarPrecoDaMaior = True
                                        ItemMaior.PrecoMaior = ValorMaior
                                        RelacaoMaiores.Add(ItemMaior)
                                    Next
                                    RelacaoContadorComQtdeMenor.Clear()
                                    QtdeSomada = 0
                                    ValorMaior = 0
                                End If
                            End If
                        Next

                        ' Each closed group's price is written onto every sub with a matching
                        ' Contador, and the total is recomputed.
                        If RelacaoMaiores.Count > 0 Then
                            For Each itemMaior In RelacaoMaiores
                                For Each regSub In reg.ListaSubItens
                                    If itemMaior.Contador = regSub.Contador Then
                                        regSub.PrecoUnitario = itemMaior.PrecoMaior
                                        regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    End If
                                Next
                            Next
                        End If
                        RelacaoMaiores.Clear()
                    End If
                Next
            End If

            ' Pass 9: sub-items coded "0" or empty are emptied. Their value is spread over the
            ' coded subs, and their names and notes become text copied to those subs' Obs. The
            ' count takes subs passing TemNumeroESomenteNumero, excluding "0".
            For Each reg In RelacaoItensPadrao
                If reg.ListaSubItens IsNot Nothing Then
                    Dim QtdeDos5ItensComCodigo As Integer = (From x In reg.ListaSubItens Where TemNumeroESomenteNumero(x.CodigoPDV) And x.CodigoPDV <> "0").Count
                    Dim ValorASerSomado As Double = 0
                    Dim ObsParaSerColocadaNosProdutosComCodigo As String = ""

                    For Each regSub In reg.ListaSubItens
                        If regSub.CodigoPDV.Trim() = "0" Or regSub.CodigoPDV.Trim() = "" Then
                            If QtdeDos5ItensComCodigo > 0 Then
                                ' Each uncoded sub adds its total divided by the coded count. For
                                ' example, with two coded subs and an uncoded "Bacon" at 6, the
                                ' amount is 3, and each coded sub later gets +3, so 6 is spread in
                                ' all.
                                ValorASerSomado += mCdec(regSub.ValorTotal) / QtdeDos5ItensComCodigo
                            End If
                            ' When this flag is set, the parent also receives the sub's value
                            ' before zeroing. The share above was already taken, so the value
                            ' lands both on the parent and across the coded subs.
                            If regSub.AdicionarValorDoSubItemNoItemQuandoZerarOSubItem Then
                                reg.ValorTotal += mCdec(regSub.ValorTotal)
                                reg.PrecoUnitario += mCdec(regSub.PrecoUnitario)
                            End If
                            regSub.ValorTotal = "0"
                            regSub.PrecoUnitario = "0"
                            ' Names are joined with a backslash and notes follow after a space.
                            ' For example, "Bacon" and "Cebola" give "Bacon\Cebola".
                            If mCstr(regSub.Nome).Trim.Length > 0 Then
                                If ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                    ObsParaSerColocadaNosProdutosComCodigo += "\" & regSub.Nome
                                Else
                                    ObsParaSerColocadaNosProdutosComCodigo = regSub.Nome
                                End If
                            End If
                            If mCstr(regSub.Obs).Trim.Length > 0 Then
                                If ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                    ObsParaSerColocadaNosProdutosComCodigo += " " & regSub.Obs
                                Else
                                    ObsParaSerColocadaNosProdutosComCodigo = regSub.Obs
                                End If
                            End If
                        End If
                    Next

                    ' When the uncoded subs carried no value, nothing moves and the collected text
                    ' is not copied either.
                    If ValorASerSomado > 0 Then
                        If QtdeDos5ItensComCodigo > 0 Then
                            For Each regSub In reg.ListaSubItens
                                If TemNumeroESomenteNumero(regSub.CodigoPDV) And regSub.CodigoPDV <> "0" Then
                                    ' For a positive quantity, the unit price is rebuilt from the
                                    ' new total. For example, quantity 0.5 with total 15 + 3 = 18
                                    ' gives 36. For a non-positive quantity, the quantity becomes
                                    ' 1 and the unit price is left as it was.
                                    If regSub.Quantidade > 0 And regSub.Quantidade < 1 Then
                                        regSub.ValorTotal += ValorASerSomado
                                        regSub.PrecoUnitario = regSub.ValorTotal / regSub.Quantidade
                                    ElseIf regSub.Quantidade > 0 Then
                                        regSub.ValorTotal += ValorASerSomado
                                        regSub.PrecoUnitario = regSub.ValorTotal / regSub.Quantidade
                                    Else
                                        regSub.ValorTotal += ValorASerSomado
                                        regSub.Quantidade = 1
                                    End If
                                    ' The IndexOf test stops the same text from being appended
                                    ' twice. Because IndexOf of an empty string returns 0, empty
                                    ' text is never appended.
                                    If mCstr(regSub.Obs).IndexOf(ObsParaSerColocadaNosProdutosComCodigo) = -1 Then
                                        If mCstr(regSub.Obs).Trim.Length > 0 And ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                            regSub.Obs += "\" & ObsParaSerColocadaNosProdutosComCodigo
                                        ElseIf ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                            regSub.Obs = ObsParaSerColocadaNosProdutosComCodigo
                                        End If
                                    End If
                                ElseIf regSub.CodigoPDV = "0" Or regSub.CodigoPDV = "" Then
                                    regSub.CodigoPDV = ""
                                    regSub.ValorTotal = 0
                                    regSub.PrecoUnitario = 0
                                End If
                            Next
                        Else
                            reg.ValorTotal += ValorASerSomado
                            reg.PrecoUnitario = reg.ValorTotal / reg.Quantidade
                            If reg.Obs.IndexOf(ObsParaSerColocadaNosProdutosComCodigo) = -1 Then
                                If reg.Obs.Trim.Length > 0 And ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                    reg.Obs += "\" & ObsParaSerColocadaNosProdutosComCodigo
                                ElseIf ObsParaSerColocadaNosProdutosComCodigo.Trim.Length > 0 Then
                                    reg.Obs = ObsParaSerColocadaNosProdutosComCodigo
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            Dim ContAdor As Integer = 0
            For Each reg In RelacaoItensPadrao
                ContAdor += 1

                Dim ValorASerSomado As Double = 0
                Dim ObsLancada As New Observac

                If reg.ListaSubItens IsNot Nothing Then
                    For Each regSub In reg.ListaSubItens
                        'faz a somatoria de observacoes lancadas para abater da datacao
                        If TemNumeroESomenteLetraO(mCstr(regSub.CodigoPDV)) AndAlso RetornaSomenteNumeroLetraO(mCstr(regSub.CodigoPDV)).Length > 0 AndAlso ObsLancada.RetornaObservacao(RetornaSomenteNumero(mCstr(regSub.CodigoPDV))).CODIGO > 0 Then
                            ValorASerSomado += mCdec(regSub.ValorTotal)
                        End If
                    Next
                End If
            Next

            ' Pass 11: a parent with no code ("" or "0") and positive value, whose coded subs
            ' total zero, has its value spread in proportion to quantity. For example, a parent at
            ' 30 with subs of quantity 1 and 2 gives a sum of 3 and a unit price of 10, so the
            ' totals are 10 and 20, and the parent is zeroed. Here "coded" means only non-blank
            ' and not "0", so O-form subs are included.
            For Each reg In RelacaoItensPadrao
                If (mCstr(reg.CodigoPDV).Trim.Length = 0 Or mCstr(reg.CodigoPDV) = "0") AndAlso mCdec(reg.ValorTotal) > 0 AndAlso reg.ListaSubItens IsNot Nothing AndAlso reg.ListaSubItens.Count > 0 Then
                    If mCdec((From e In reg.ListaSubItens Where (mCstr(e.CodigoPDV).Trim.Length > 0 And mCstr(e.CodigoPDV) <> "0")).Sum(Function(x) mCdec(x.ValorTotal))) = 0 Then
                        Dim QtdeItensOrdemOP = (From e In reg.ListaSubItens Where (mCstr(e.CodigoPDV).Trim.Length > 0 And mCstr(e.CodigoPDV) <> "0")).Sum(Function(x) x.Quantidade)
                        ' A zero quantity sum moves nothing, which also avoids dividing by zero.
                        If QtdeItensOrdemOP > 0 Then
                            Dim ValorLancadoEDiferenteDe0 As Boolean = False
                            For Each regSub In reg.ListaSubItens
                                If mCstr(regSub.CodigoPDV).Trim.Length > 0 And mCstr(regSub.CodigoPDV) <> "0" Then
                                    regSub.PrecoUnitario = mCdec(reg.ValorTotal) / QtdeItensOrdemOP
                                    regSub.ValorTotal = regSub.PrecoUnitario * regSub.Quantidade
                                    ValorLancadoEDiferenteDe0 = True
                                End If
                            Next
                            ' The parent is zeroed only when at least one sub received the value.
                            If ValorLancadoEDiferenteDe0 Then
                                reg.ValorTotal = 0
                                reg.PrecoUnitario = 0
                            End If
                        End If
                    End If
                End If
            Next

            ' Pass 12: when exactly three coded subs sit at 0.333, the first one becomes 0.334, so
            ' the thirds sum to 1.000 instead of 0.999. ValorTotal is not recomputed, and Exit For
            ' limits the change to one sub.
            For Each reg In RelacaoItensPadrao
                If reg.ListaSubItens IsNot Nothing Then
                    If mCint((From e In reg.ListaSubItens Where (mCstr(e.CodigoPDV).Trim.Length > 0 And mCstr(e.CodigoPDV) <> "0" And mCdec(e.Quantidade) = 0.333)).ToList.Count, 0) = 3 Then
                        For Each regsub In reg.ListaSubItens
                            If mCstr(regsub.CodigoPDV).Trim.Length > 0 And mCstr(regsub.CodigoPDV) <> "0" And mCdec(regsub.Quantidade) = 0.333 Then
                                regsub.Quantidade = 0.334
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any failure in the passes is rethrown as a new Exception that carries only the
            ' original message.
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The list is passed ByVal, but its items are objects, so changes made here (spread sub
    ''' values, Processado flags) are visible to the caller. Movements are returned in emission
    ''' order. Each item's main movement comes first, followed by its sub-item and RelacaoObsLancada
    ''' movements.
    ''' </summary>
    Public Function GeraRegistrosMoventra(ByVal RelacaoItensPadrao As List(Of ItemPadrao), ByVal Cliente As Long, Optional ByVal PegarNomeProdutoTaltatix As Boolean = False) As List(Of MovEntra)
        Try
            ' Only main-item movements increase Contador. Sub and RelacaoObsLancada movements
            ' reuse the current value, so they share the main item's NUMERO. For an item with no
            ' main movement, they get the last number used, or 0 if there is none yet.
            Dim Contador = 0
            Dim RelacaoMovEntra = New List(Of MovEntra)
            ' This list spans the whole call, and its text is applied to the movements only after
            ' every item is processed.
            Dim RelacaoIndiceAgruComAsObsBaixadas = New List(Of IndiceAgruObs)
            Dim IndiceBuscado As Integer

            ' Pre-pass: items with IndiceAgru whose code has no digits, or whose code is 99999999,
            ' contribute Obs followed by Nome, joined by a backslash. Text for the same IndiceAgru
            ' accumulates. For example, "sem gelo" plus Nome "Aviso" gives "sem gelo\Aviso", and a
            ' later "Extra" gives "sem gelo\Aviso\Extra".
            For Each reg In RelacaoItensPadrao
                Dim ObsCorrente As String = ""
                If mCstr(reg.IndiceAgru).Trim.Length > 0 And (RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length = 0 Or mCstr(reg.CodigoPDV) = "99999999") Then
                    If mCstr(reg.Obs).Trim.Length > 0 Then
                        ObsCorrente = reg.Obs
                    End If
                    If mCstr(reg.Nome).Trim.Length > 0 Then 'itens sem código e com obs não entra aqui, só uma observação
                        If ObsCorrente.Trim.Length > 0 Then
                            ObsCorrente = ObsCorrente & "\" & reg.Nome
                        Else
                            ObsCorrente = reg.Nome
                        End If
                    End If
                    IndiceBuscado = RelacaoIndiceAgruComAsObsBaixadas.FindIndex(Function(e) e.IndiceAgru = reg.IndiceAgru)
                    If IndiceBuscado = -1 Then
                        RelacaoIndiceAgruComAsObsBaixadas.Add(New IndiceAgruObs With {.IndiceAgru = reg.IndiceAgru, .Obs = ObsCorrente})
                    Else
                        If mCstr(RelacaoIndiceAgruComAsObsBaixadas(IndiceBuscado).Obs).Trim.Length > 0 Then 'não baixará os itens com obscodigo
                            RelacaoIndiceAgruComAsObsBaixadas(IndiceBuscado).Obs &= "\" & ObsCorrente
                        Else
                            RelacaoIndiceAgruComAsObsBaixadas(IndiceBuscado).Obs = ObsCorrente
                        End If
                    End If
                End If
            Next

            For Each reg In RelacaoItensPadrao
                Dim ObsCorrente As String = ""
                Dim ObsItensSemCodigo As String = ""
                ' Holds the IndiceAgru of every movement emitted for this item. It decides which
                ' movement receives the item's observation entries.
                Dim RelacaoIndiceBaixado As New List(Of String)
                Dim RelacaoObsLancada = New List(Of Observac)
                Dim ProdutoPrincipal As New ProdutoTaltatix
                Dim ObsLancada As New Observac
                Dim RelacaoIndiceAgru = New List(Of IndiceAgruObs)

                ' The normal path needs digits in the code, a code other than 99999999,
                ' CodigoPdvIncorreto False, and a found product. AndAlso means the lookup runs
                ' only when the cheaper tests pass. The fields below are read from
                ' ProdutoPrincipal, the object handed into the lookup.
                If RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length > 0 AndAlso mCstr(reg.CodigoPDV) <> "99999999" AndAlso Not reg.CodigoPdvIncorreto AndAlso ProdutoPrincipal.RetornaProduto(reg.CodigoPDV, 1, reg.Nome, reg.PrecoUnitario, "", ProdutoPrincipal, False, False).CODIGO > 0 Then
                    Contador += 1
                    Dim MovCorrente = New MovEntra
                    MovCorrente.idvinculo = reg.IdVinculo
                    MovCorrente.NUMERO = Contador
                    ' Both values pass through RetornaValorFormatado and mCdec before dividing.
                    ' For example, total 25 with quantity 2 gives VALOR 12.5. If either value is
                    ' not positive, PrecoUnitario is used instead.
                    If mCdec(RetornaValorFormatado(reg.Quantidade, False)) > 0 And mCdec(RetornaValorFormatado(reg.ValorTotal, False)) > 0 Then
                        MovCorrente.VALOR = mCdec(RetornaValorFormatado(reg.ValorTotal, False)) / mCdec(RetornaValorFormatado(reg.Quantidade, False))
                    Else
                        MovCorrente.VALOR = mCdec(RetornaValorFormatado(reg.PrecoUnitario, False))
                    End If
                    MovCorrente.VALORREAL = MovCorrente.VALOR
                    MovCorrente.PRODUTO = ProdutoPrincipal.CODIGO
                    MovCorrente.QUANT = mCdec(reg.Quantidade)
                    MovCorrente.Aplicacao = "I"
                    MovCorrente.CLIENTE = Cliente
                    ' DATAC is the short date plus up to eight characters of the short time. HORA
                    ' is the first five characters of TimeOfDay, such as "14:07". Now is read
                    ' separately for each field.
                    MovCorrente.DATAC = Now().ToShortDateString & " " & Mid(Now().ToShortTimeString, 1, 8)
                    MovCorrente.EMPRESA = "1"
                    MovCorrente.FUNCIONAR = Operador
                    MovCorrente.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)
                    MovCorrente.NomeVended = NomeOperador
                    MovCorrente.OBS = reg.Obs

                    MovCorrente.PROCESSADO = "N"
                    MovCorrente.CANCELA = ""
                    MovCorrente.CODOBS = ""
                    MovCorrente.COMBO = ""
                    MovCorrente.COZA = mCstr(ProdutoPrincipal.COZINHA)
                    MovCorrente.Comissao = mCstr(ProdutoPrincipal.COMISSAO)
                    MovCorrente.COZB = mCstr(ProdutoPrincipal.COZINHE)
                    MovCorrente.COZC = mCstr(ProdutoPrincipal.COZINHI)
                    MovCorrente.DEPART = mCstr(ProdutoPrincipal.DEPART)
                    MovCorrente.FISCAL = mCstr(ProdutoPrincipal.FISCAL)
                    MovCorrente.GRUPO = ""
                    ' IMPRA, IMPRB and IMPRC copy the product's IMPRESSO, IMPRESSE and IMPRESSI.
                    ' The movement's own IMPRESSE and IMPRESSO fields are given the literal "X".
                    MovCorrente.IMPRA = mCstr(ProdutoPrincipal.IMPRESSO)
                    MovCorrente.IMPRB = mCstr(ProdutoPrincipal.IMPRESSE)
                    MovCorrente.IMPRC = mCstr(ProdutoPrincipal.IMPRESSI)
                    MovCorrente.IMPRESSE = "X"
                    MovCorrente.IMPRESSO = "X"
                    MovCorrente.impresseWinVideo = "X"
                    MovCorrente.impressoWinVideo = "X"
                    MovCorrente.MAIOR = ProdutoPrincipal.Maior
                    MovCorrente.MAQUINO = VMaquina
                    ' By default the line's own name is kept. Passing True uses the catalog
                    ' product's name instead.
                    If PegarNomeProdutoTaltatix = False Then
                        MovCorrente.NOMEPROD = reg.Nome
                    Else
                        MovCorrente.NOMEPROD = ProdutoPrincipal.NOME
                    End If
                    MovCorrente.TIPO = "0"
                    MovCorrente.WINVIDEO = ""
                    MovCorrente.DESCRITIVO = ""
                    MovCorrente.INDICEAGRU = reg.IndiceAgru
                    ' Recording the index here lets this item's observation entries find this
                    ' movement later.
                    RelacaoIndiceBaixado.Add(reg.IndiceAgru)

                    RelacaoMovEntra.Add(MovCorrente)
                ElseIf mCstr(reg.CodigoPDV) = "99999999" AndAlso reg.CodigoPdvIncorreto AndAlso ProdutoPrincipal.RetornaProduto(reg.CodigoPDV, 1, reg.Nome, reg.PrecoUnitario, "", ProdutoPrincipal, False, False).CODIGO > 0 Then
                    Contador += 1
                    Dim MovCorrente = New MovEntra
                    MovCorrente.idvinculo = reg.IdVinculo
                    MovCorrente.NUMERO = Contador
                    ' The division happens whenever the quantity is positive, even with a zero
                    ' total. For example, total 0 with quantity 2 gives VALOR 0, where the normal
                    ' path would fall back to PrecoUnitario.
                    If mCdec(RetornaValorFormatado(reg.Quantidade, False)) > 0 Then
                        MovCorrente.VALOR = mCdec(RetornaValorFormatado(reg.ValorTotal, False)) / mCdec(RetornaValorFormatado(reg.Quantidade, False))
                    Else
                        MovCorrente.VALOR = mCdec(RetornaValorFormatado(reg.PrecoUnitario, False))
                    End If
                    MovCorrente.VALORREAL = MovCorrente.VALOR
                    MovCorrente.PRODUTO = ProdutoPrincipal.CODIGO
                    MovCorrente.QUANT = mCdec(reg.Quantidade)
                    MovCorrente.Aplicacao = "I"
                    MovCorrente.CLIENTE = Cliente
                    MovCorrente.DATAC = Now().ToShortDateString & " " & Mid(Now().ToShortTimeString, 1, 8)
                    MovCorrente.EMPRESA = "1"
                    MovCorrente.FUNCIONAR = Operador
                    MovCorrente.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)
                    MovCorrente.NomeVended = NomeOperador
                    MovCorrente.OBS = reg.Obs
                    MovCorrente.PROCESSADO = "N"
                    MovCorrente.CANCELA = ""
                    MovCorrente.CODOBS = ""
                    MovCorrente.COMBO = ""
                    MovCorrente.COZA = mCstr(ProdutoPrincipal.COZINHA)
                    MovCorrente.Comissao = mCstr(ProdutoPrincipal.COMISSAO)
                    MovCorrente.COZB = mCstr(ProdutoPrincipal.COZINHE)
                    MovCorrente.COZC = mCstr(ProdutoPrincipal.COZINHI)
                    MovCorrente.DEPART = mCstr(ProdutoPrincipal.DEPART)
                    MovCorrente.FISCAL = mCstr(ProdutoPrincipal.FISCAL)
                    MovCorrente.GRUPO = ""
                    MovCorrente.IMPRA = mCstr(ProdutoPrincipal.IMPRESSO)
                    MovCorrente.IMPRB = mCstr(ProdutoPrincipal.IMPRESSE)
                    MovCorrente.IMPRC = mCstr(ProdutoPrincipal.IMPRESSI)
                    MovCorrente.IMPRESSE = "X"
                    MovCorrente.IMPRESSO = "X"
                    MovCorrente.impresseWinVideo = "X"
                    MovCorrente.impressoWinVideo = "X"
                    MovCorrente.MAIOR = ProdutoPrincipal.Maior
                    MovCorrente.MAQUINO = VMaquina
                    If PegarNomeProdutoTaltatix = False Then
                        MovCorrente.NOMEPROD = reg.Nome
                    Else
                        MovCorrente.NOMEPROD = ProdutoPrincipal.NOME
                    End If
                    MovCorrente.TIPO = "0"
                    MovCorrente.WINVIDEO = ""
                    MovCorrente.DESCRITIVO = ""
                    MovCorrente.INDICEAGRU = reg.IndiceAgru
                    RelacaoIndiceBaixado.Add(reg.IndiceAgru)

                    RelacaoMovEntra.Add(MovCorrente)
                ElseIf TemNumeroESomenteLetraO(mCstr(reg.CodigoPDV)) AndAlso RetornaSomenteNumeroLetraO(mCstr(reg.CodigoPDV)).Length > 0 AndAlso ObsLancada.RetornaObservacao(RetornaSomenteNumero(reg.CodigoPDV)).CODIGO > 0 Then
                    ' The loop runs over a Double quantity. A quantity of 2 adds two observations,
                    ' each carrying ValorTotal divided by the quantity; a quantity below 1 adds none.
                    For item = 1 To reg.Quantidade
                        Dim NovaObsLancada As New Observac
                        ' Entries are attached later only to a movement whose IndiceAgru was
                        ' recorded for this item. An item in this branch records no index of its
                        ' own, so its entries attach only if its sub-items or RelacaoObsLancada
                        ' emitted movements.
                        NovaObsLancada.CODIGO = RetornaSomenteNumero(reg.CodigoPDV)
                        NovaObsLancada.DESCRICAO = reg.Nome
                        NovaObsLancada.VALOR = mCdec(reg.ValorTotal) / mCdec(reg.Quantidade)
                        RelacaoObsLancada.Add(NovaObsLancada)
                    Next
                ElseIf RetornaSomenteNumero(mCstr(reg.CodigoPDV)).Length = 0 AndAlso mCdec(reg.ValorTotal) > 0 AndAlso reg.ListaSubItens IsNot Nothing Then
                    ' An uncoded parent with value, whose subs total zero, is split evenly per
                    ' found sub rather than by quantity. For example, 30 over two subs gives 15
                    ' each, and a sub with quantity 0.5 gets a unit price of 30. The parent is
                    ' then zeroed.
                    If reg.ListaSubItens.Sum(Function(x) x.ValorTotal) = 0 Then
                        ' The count and the loop both call RetornaProduto and reuse
                        ' ProdutoPrincipal as the lookup object.
                        Dim QtdeItensComCodigoPDV As Integer = (From x In reg.ListaSubItens Where RetornaSomenteNumero(mCstr(x.CodigoPDV).Trim).Length > 0 AndAlso ProdutoPrincipal.RetornaProduto(x.CodigoPDV, 1, x.Nome, x.PrecoUnitario, "", ProdutoPrincipal, False, False).CODIGO > 0).Count
                        If QtdeItensComCodigoPDV > 0 Then
                            For Each regSub In reg.ListaSubItens
                                If RetornaSomenteNumero(mCstr(regSub.CodigoPDV).Trim).Length > 0 AndAlso ProdutoPrincipal.RetornaProduto(regSub.CodigoPDV, 1, regSub.Nome, regSub.PrecoUnitario, "", ProdutoPrincipal, False, False).CODIGO > 0 Then
                                    regSub.ValorTotal = mCdec(reg.ValorTotal) / QtdeItensComCodigoPDV
                                    regSub.PrecoUnitario = regSub.ValorTotal / mCdec(regSub.Quantidade)
                                End If
                            Next
                            reg.PrecoUnitario = 0
                            reg.ValorTotal = 0
                        End If
                    End If
                End If
                ' Subs with no digits under either helper are marked Processado and folded into
                ' note text. A quantity above 1 is appended, as in "Gelo (2)". Names are joined
                ' with a backslash and notes follow after a space.
                If reg.ListaSubItens IsNot Nothing Then
                    For Each regsub In reg.ListaSubItens
                        If RetornaSomenteNumero(mCstr(regsub.CodigoPDV)).Length = 0 AndAlso RetornaSomenteNumeroLetraO(mCstr(regsub.CodigoPDV)).Length = 0 Then
                            'produtos sem codigo
                            regsub.Processado = True
                            If mCstr(regsub.Nome).Trim.Length > 0 Then 'itens sem código e com obs não entra aqui, só uma observação
                                If ObsItensSemCodigo.Trim.Length > 0 Then
                                    ObsItensSemCodigo = ObsItensSemCodigo & "\" & regsub.Nome & IIf(regsub.Quantidade > 1, " (" & regsub.Quantidade.ToString.Trim & ")", "")
                                Else
                                    ObsItensSemCodigo = regsub.Nome & IIf(regsub.Quantidade > 1, " (" & regsub.Quantidade.ToString.Trim & ")", "")
                                End If
                            End If
                            If mCstr(regsub.Obs).Trim.Length > 0 Then
                                If ObsItensSemCodigo.Trim.Length > 0 Then
                                    ObsItensSemCodigo += " " & regsub.Obs
                                Else
                                    ObsItensSemCodigo = regsub.Obs
                                End If
                            End If
                            ' A new IndiceAgru entry takes the whole text gathered so far for this
                            ' item, including text from other indices. An existing non-empty entry
                            ' gets only this sub's name and note. An existing empty entry is
                            ' replaced by the gathered text.
                            If mCstr(regsub.IndiceAgru).Trim.Length > 0 Then 'pega observações dos itens sem codigo para associar com o  indiceagru
                                IndiceBuscado = RelacaoIndiceAgru.FindIndex(Function(e) e.IndiceAgru = regsub.IndiceAgru)
                                If IndiceBuscado = -1 Then
                                    RelacaoIndiceAgru.Add(New IndiceAgruObs With {.IndiceAgru = regsub.IndiceAgru, .Obs = ObsItensSemCodigo})
                                Else
                                    If mCstr(RelacaoIndiceAgru(IndiceBuscado).Obs).Trim.Length > 0 Then 'não baixará os itens com obscodigo
                                        If mCstr(regsub.Nome).Trim.Length > 0 Then
                                            If RelacaoIndiceAgru(IndiceBuscado).Obs.Trim.Length > 0 Then
                                                RelacaoIndiceAgru(IndiceBuscado).Obs += "\" & regsub.Nome & IIf(regsub.Quantidade > 1, " (" & regsub.Quantidade.ToString.Trim & ")", "")
                                            Else
                                                RelacaoIndiceAgru(IndiceBuscado).Obs = regsub.Nome & IIf(regsub.Quantidade > 1, " (" & regsub.Quantidade.ToString.Trim & ")", "")
                                            End If
                                        End If
                                        If mCstr(regsub.Obs).Trim.Length > 0 Then
                                            If RelacaoIndiceAgru(IndiceBuscado).Obs.Trim.Length > 0 Then
                                                RelacaoIndiceAgru(IndiceBuscado).Obs += " " & regsub.Obs
                                            Else
                                                RelacaoIndiceAgru(IndiceBuscado).Obs = regsub.Obs
                                            End If
                                        End If
                                    Else
                                        RelacaoIndiceAgru(IndiceBuscado).Obs = ObsItensSemCodigo
                                    End If
                                End If
                            End If
                        End If
                    Next
                    For Each regsub In reg.ListaSubItens
                        Dim ProdutoSub As New ProdutoTaltatix
                        Dim ObsLancadaSub As New Observac
                        ' A coded sub is emitted when it is numeric, its product is found (this
                        ' lookup passes True as the seventh argument, unlike the others), and it
                        ' is not Processado.
                        If (TemNumeroESomenteNumero(mCstr(regsub.CodigoPDV)) AndAlso RetornaSomenteNumero(mCstr(regsub.CodigoPDV)).Length > 0) AndAlso ProdutoSub.RetornaProduto(regsub.CodigoPDV, 1, regsub.Nome, regsub.PrecoUnitario, "", ProdutoSub, True, False).CODIGO > 0 AndAlso Not regsub.Processado Then
                            Dim MovCorrenteSub = New MovEntra
                            MovCorrenteSub.idvinculo = regsub.IdVinculo
                            ' NUMERO is not incremented, so the sub shares its parent's movement
                            ' number.
                            MovCorrenteSub.NUMERO = Contador
                            If mCdec(RetornaValorFormatado(regsub.Quantidade, False)) > 0 Then
                                MovCorrenteSub.VALOR = mCdec(RetornaValorFormatado(regsub.ValorTotal, False)) / mCdec(RetornaValorFormatado(regsub.Quantidade, False))
                            Else
                                MovCorrenteSub.VALOR = mCdec(RetornaValorFormatado(regsub.PrecoUnitario, False))
                            End If
                            MovCorrenteSub.VALORREAL = MovCorrenteSub.VALOR
                            MovCorrenteSub.PRODUTO = ProdutoSub.CODIGO
                            MovCorrenteSub.QUANT = mCdec(regsub.Quantidade)
                            MovCorrenteSub.Aplicacao = "I"
                            MovCorrenteSub.CLIENTE = Cliente
                            MovCorrenteSub.DATAC = Now().ToShortDateString & " " & Mid(Now().ToShortTimeString, 1, 8)
                            MovCorrenteSub.EMPRESA = "1"
                            MovCorrenteSub.FUNCIONAR = Operador
                            MovCorrenteSub.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)
                            MovCorrenteSub.NomeVended = NomeOperador
                            MovCorrenteSub.OBS = ""
                            If ObsCorrente.Trim.Length > 0 Then
                                MovCorrenteSub.OBS = ObsCorrente.Trim
                            End If
                            ' The note for the sub's IndiceAgru comes first, and the sub's own Obs
                            ' follows after a space. For example, "Gelo (2)" and "bem passado"
                            ' give "Gelo (2) bem passado".
                            If mCstr(regsub.IndiceAgru).Trim.Length > 0 Then ' tratar item que é complementar e possui obs da principal separada por virgula
                                If Not RelacaoIndiceAgru Is Nothing AndAlso RelacaoIndiceAgru.Count > 0 Then
                                    IndiceBuscado = RelacaoIndiceAgru.FindIndex(Function(e) e.IndiceAgru = regsub.IndiceAgru)
                                    If IndiceBuscado >= 0 Then
                                        If mCstr(MovCorrenteSub.OBS).Trim.Length > 0 Then
                                            MovCorrenteSub.OBS += "\" & RelacaoIndiceAgru(IndiceBuscado).Obs
                                        Else
                                            MovCorrenteSub.OBS = RelacaoIndiceAgru(IndiceBuscado).Obs
                                        End If
                                    End If
                                End If
                            End If

                            If mCstr(regsub.Obs).Trim.Length > 0 Then
                                If mCstr(MovCorrenteSub.OBS).Trim.Length > 0 Then
                                    MovCorrenteSub.OBS += " " & regsub.Obs
                                Else
                                    MovCorrenteSub.OBS = regsub.Obs
                                End If
                            End If
                            MovCorrenteSub.PROCESSADO = "N"
                            MovCorrenteSub.CANCELA = ""
                            MovCorrenteSub.CODOBS = ""
                            MovCorrenteSub.COMBO = ""
                            MovCorrenteSub.COZA = mCstr(ProdutoSub.COZINHA)
                            MovCorrenteSub.Comissao = mCstr(ProdutoSub.COMISSAO)
                            MovCorrenteSub.COZB = mCstr(ProdutoSub.COZINHE)
                            MovCorrenteSub.COZC = mCstr(ProdutoSub.COZINHI)
                            MovCorrenteSub.DEPART = mCstr(ProdutoSub.DEPART)
                            MovCorrenteSub.FISCAL = mCstr(ProdutoSub.FISCAL)
                            MovCorrenteSub.GRUPO = ""
                            MovCorrenteSub.IMPRA = mCstr(ProdutoSub.IMPRESSO)
                            MovCorrenteSub.IMPRB = mCstr(ProdutoSub.IMPRESSE)
                            MovCorrenteSub.IMPRC = mCstr(ProdutoSub.IMPRESSI)
                            MovCorrenteSub.IMPRESSE = "X"
                            MovCorrenteSub.IMPRESSO = "X"
                            MovCorrenteSub.impresseWinVideo = "X"
                            MovCorrenteSub.impressoWinVideo = "X"
                            MovCorrenteSub.MAIOR = ProdutoSub.Maior
                            MovCorrenteSub.MAQUINO = VMaquina
                            If PegarNomeProdutoTaltatix = False Then
                                MovCorrenteSub.NOMEPROD = regsub.Nome
                            Else
                                MovCorrenteSub.NOMEPROD = ProdutoSub.NOME
                            End If
                            MovCorrenteSub.TIPO = "0"
                            MovCorrenteSub.WINVIDEO = ""
                            MovCorrenteSub.DESCRITIVO = ""
                            MovCorrenteSub.INDICEAGRU = regsub.IndiceAgru
                            RelacaoIndiceBaixado.Add(regsub.IndiceAgru)

                            RelacaoMovEntra.Add(MovCorrenteSub)
                        ElseIf TemNumeroESomenteLetraO(mCstr(regsub.CodigoPDV)) AndAlso RetornaSomenteNumeroLetraO(mCstr(regsub.CodigoPDV)).Length > 0 AndAlso ObsLancadaSub.RetornaObservacao(regsub.CodigoPDV.ToUpper.Replace("O", "")).CODIGO > 0 AndAlso Not regsub.Processado Then
                            Dim NovaObsLancada As New Observac
                            NovaObsLancada.CODIGO = RetornaSomenteNumero(regsub.CodigoPDV.ToUpper.Replace("O", ""))
                            NovaObsLancada.DESCRICAO = regsub.Nome
                            NovaObsLancada.VALOR = mCdec(regsub.ValorTotal)

                            RelacaoObsLancada.Add(NovaObsLancada)

                        End If
                    Next
                End If
                ' Each extra entry whose code finds a product becomes its own movement, sharing
                ' the current NUMERO. Its own Obs is joined with a backslash here.
                If reg.RelacaoObsLancada IsNot Nothing Then
                    For Each ObsItem In reg.RelacaoObsLancada
                        Dim ProdutoSub2 As New ProdutoTaltatix

                        If RetornaSomenteNumero(mCstr(ObsItem.CodigoPDV)).Length > 0 AndAlso ProdutoSub2.RetornaProduto(ObsItem.CodigoPDV, 1, ObsItem.Nome, ObsItem.PrecoUnitario, "", ProdutoSub2, False, False).CODIGO > 0 Then
                            Dim MovCorrenteSub = New MovEntra
                            MovCorrenteSub.idvinculo = ObsItem.IdVinculo
                            MovCorrenteSub.NUMERO = Contador
                            If mCdec(RetornaValorFormatado(ObsItem.Quantidade, False)) > 0 Then
                                MovCorrenteSub.VALOR = mCdec(RetornaValorFormatado(ObsItem.ValorTotal, False)) / mCdec(RetornaValorFormatado(ObsItem.Quantidade, False))
                            Else
                                MovCorrenteSub.VALOR = mCdec(RetornaValorFormatado(ObsItem.PrecoUnitario, False))
                            End If
                            MovCorrenteSub.VALORREAL = MovCorrenteSub.VALOR
                            MovCorrenteSub.PRODUTO = ProdutoSub2.CODIGO
                            MovCorrenteSub.QUANT = mCdec(ObsItem.Quantidade)
                            MovCorrenteSub.Aplicacao = "I"
                            MovCorrenteSub.CLIENTE = Cliente
                            MovCorrenteSub.DATAC = Now().ToShortDateString & " " & Mid(Now().ToShortTimeString, 1, 8)
                            MovCorrenteSub.EMPRESA = "1"
                            MovCorrenteSub.FUNCIONAR = Operador
                            MovCorrenteSub.HORA = Mid(Now().TimeOfDay.ToString, 1, 5)
                            MovCorrenteSub.NomeVended = NomeOperador
                            If ObsCorrente.Trim.Length > 0 Then
                                MovCorrenteSub.OBS = ObsCorrente.Trim
                            End If
                            If mCstr(ObsItem.Obs).Trim.Length > 0 Then
                                If mCstr(MovCorrenteSub.OBS).Trim.Length > 0 Then
                                    MovCorrenteSub.OBS += "\" & ObsItem.Obs
                                Else
                                    MovCorrenteSub.OBS = ObsItem.Obs
                                End If
                            End If
                            MovCorrenteSub.PROCESSADO = "N"
                            MovCorrenteSub.CANCELA = ""
                            MovCorrenteSub.CODOBS = ""
                            MovCorrenteSub.COMBO = ""
                            MovCorrenteSub.COZA = mCstr(ProdutoSub2.COZINHA)
                            MovCorrenteSub.Comissao = mCstr(ProdutoSub2.COMISSAO)
                            MovCorrenteSub.COZB = mCstr(ProdutoSub2.COZINHE)
                            MovCorrenteSub.COZC = mCstr(ProdutoSub2.COZINHI)
                            MovCorrenteSub.DEPART = mCstr(ProdutoSub2.DEPART)
                            MovCorrenteSub.FISCAL = mCstr(ProdutoSub2.FISCAL)
                            MovCorrenteSub.GRUPO = ""
                            MovCorrenteSub.IMPRA = mCstr(ProdutoSub2.IMPRESSO)
                            MovCorrenteSub.IMPRB = mCstr(ProdutoSub2.IMPRESSE)
                            MovCorrenteSub.IMPRC = mCstr(ProdutoSub2.IMPRESSI)
                            MovCorrenteSub.IMPRESSE = "X"
                            MovCorrenteSub.IMPRESSO = "X"
                            MovCorrenteSub.impresseWinVideo = "X"
                            MovCorrenteSub.impressoWinVideo = "X"
                            MovCorrenteSub.MAIOR = ProdutoSub2.Maior
                            MovCorrenteSub.MAQUINO = VMaquina
                            If PegarNomeProdutoTaltatix = False Then
                                MovCorrenteSub.NOMEPROD = ObsItem.Nome
                            Else
                                MovCorrenteSub.NOMEPROD = ProdutoSub2.NOME
                            End If
                            MovCorrenteSub.TIPO = "0"
                            MovCorrenteSub.WINVIDEO = ""
                            MovCorrenteSub.DESCRITIVO = ""
                            MovCorrenteSub.INDICEAGRU = ObsItem.IndiceAgru
                            RelacaoIndiceBaixado.Add(ObsItem.IndiceAgru)

                            RelacaoMovEntra.Add(MovCorrenteSub)
                        End If
                    Next
                End If
                ' Each observation entry goes to the first movement in the whole result list, in
                ' order and across all items so far, whose trimmed INDICEAGRU matches one recorded
                ' for this item. Exit For limits each entry to one movement. An O-form main item
                ' with quantity 2 yields two entries, each with Quantidade 1.
                If RelacaoObsLancada IsNot Nothing And RelacaoIndiceBaixado IsNot Nothing Then
                    For Each regObs In RelacaoObsLancada
                        For Each regMov In RelacaoMovEntra
                            If (From e In RelacaoIndiceBaixado Where e.Trim = regMov.INDICEAGRU.Trim).Count > 0 Then
                                Dim ObsLancadaMov = New ObsLancada
                                ObsLancadaMov.CodObs = regObs.CODIGO
                                ObsLancadaMov.CodProduto = regObs.PRODUTO
                                ObsLancadaMov.Descricao = regObs.DESCRICAO
                                ObsLancadaMov.Valor = regObs.VALOR
                                ObsLancadaMov.Quantidade = 1
                                regMov.ListaObsLancada.Add(ObsLancadaMov)
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' This item's index notes are appended to every movement so far with the same
                ' IndiceAgru that does not already contain the text. Movements of earlier items
                ' with that index receive them too.
                If RelacaoIndiceAgru IsNot Nothing AndAlso RelacaoIndiceAgru.Count > 0 Then 'tratar observacao não disponíve quando cardapio digital e tem baixar no pdv sem lancar
                    For Each regIndiceObs In RelacaoIndiceAgru
                        If mCstr(regIndiceObs.IndiceAgru).Trim.Length > 0 And mCstr(regIndiceObs.Obs).Trim.Length > 0 Then
                            For Each regMov In RelacaoMovEntra
                                If regMov.INDICEAGRU.Trim.Length > 0 AndAlso regMov.INDICEAGRU = regIndiceObs.IndiceAgru And mCstr(regMov.OBS).IndexOf(regIndiceObs.Obs) < 0 Then
                                    If mCstr(regMov.OBS).Trim.Length > 0 Then
                                        regMov.OBS += "\" & regIndiceObs.Obs
                                    Else
                                        regMov.OBS = mCstr(regIndiceObs.Obs)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' The pre-pass text is appended to every movement with the same IndiceAgru without a
            ' containment check, so it can sit beside text added in the loop above.
            If RelacaoIndiceAgruComAsObsBaixadas IsNot Nothing AndAlso RelacaoIndiceAgruComAsObsBaixadas.Count > 0 Then
                For Each regIndiceObs In RelacaoIndiceAgruComAsObsBaixadas
                    If mCstr(regIndiceObs.IndiceAgru).Trim.Length > 0 And mCstr(regIndiceObs.Obs).Trim.Length > 0 Then
                        For Each regMov In RelacaoMovEntra
                            If mCstr(regMov.INDICEAGRU).Trim.Length > 0 AndAlso regMov.INDICEAGRU = regIndiceObs.IndiceAgru Then
                                If mCstr(regMov.OBS).Trim.Length > 0 Then
                                    regMov.OBS += "\" & regIndiceObs.Obs
                                Else
                                    regMov.OBS = mCstr(regIndiceObs.Obs)
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Return RelacaoMovEntra
        Catch ex As Exception
            ' Any failure is rethrown as a new Exception that carries only the original message.
            Throw New Exception(ex.Message)
        End Try
    End Function
End Class
