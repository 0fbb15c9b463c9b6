' UaiRango polling (two establishments), cancel, dispatch, counter pickup, saved-file import, the
' store list and store linking, behind the licence check, on the stand-in stubs/platforms/UaiRango.vb.
<Collection("Programa")>
Public Class UaiRangoTests

    Private Const Host = "https://www.uairango.com"

    Private Function Pedido(Tipo As String) As String
        ' JToken.Parse accepts these single-quoted strings, and the data field is the current
        ' time, so the order always falls on today; the total 55.90 is the product's 49.90 plus
        ' the 6.00 delivery fee.
        Return "{'data':'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "','tipo_entrega':'" & Tipo & "','categoria_pagamento':'Pagamento na entrega','forma_pagamento':'Dinheiro'," &
            "'troco':'0','valor_total':'55.90','taxa_entrega':'6.00','desconto':'0','observacao':'sem cebola','produtos':[{'codigo':'2','produto':'PIZZA MUSSARELA','valor':'49.90','quantidade':'1'}]," &
            "'usuario':{'id':'UR1','nome':'Caio Souza','tel1':'11977776666'},'endereco':{'rua':'Rua B','num':'20','bairro':'Centro','cidade':'Sao Paulo','uf':'SP'}}"
    End Function

    Private Function Poe(Estabelecimento As String, Optional Tipo As String = "delivery") As String
        ' The stub's reply is an array; cod_pedido of its first element is the code every later
        ' lookup (IdDelivery, NumeroPedidoDelivery, the /confirma/ path) uses.
        Return Plataformas.Stub("POST", Host & "/_stub/orders?estabelecimento=" & Estabelecimento, JToken.Parse(Pedido(Tipo)))(0)("cod_pedido").ToString
    End Function

    Private Function Abre(Optional Automatica As String = "S") As Form1
        ' Three establishments exist on the account, but only 811 and 812 are written into the
        ' configuration below.
        Plataformas.Stub("POST", Host & "/_stub/credentials", JToken.Parse("{'token':'UR-CONTA','establishments':[{'id_estabelecimento':'811','nome':'Loja Centro','token':'UR-TE1'}," &
                            "{'id_estabelecimento':'812','nome':'Loja Bairro','token':'UR-TE2'},{'id_estabelecimento':'813','nome':'Loja Nova','token':'UR-TE3'}]}"))
        ' Arguments go in name/value pairs; the iFood-named approval key also decides automatic
        ' acceptance for these orders, which the theory below varies.
        ApiPlataforma.Configura("TokenUaiRango", "UR-CONTA", "TokenEstabelecimentoUaiRango", "UR-TE1", "IdEstabelecimentoUaiRango", "811",
                                "TokenEstabelecimento1UaiRango", "UR-TE2", "IdEstabelecimento1UaiRango", "812", "AprovacaoAutomaticaIntegracaoIFoodAPI", Automatica)
        Return ApiPlataforma.Principal(10, "A")
    End Function

    Private Function Situacao(Cod As String) As Object
        ' UaiRango orders are keyed by IdDelivery with App 'R' here, matching Delivery 'R' in
        ' Entrega.
        Return Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='R'", Cod)
    End Function

    ' The poll of both establishments: accepted (by the operator or automatically) the order is
    ' inserted and confirmed; rejected it is recorded 'R' and cancelled on the platform, so the
    ' next poll does not bring it back.
    <Theory>
    <InlineData("N", True)>
    <InlineData("S", True)>
    <InlineData("N", False)>
    Public Sub PendingOrdersAreAcceptedOrRejected(Automatica As String, Aceitar As Boolean)
        Dim Frm = Abre(Automatica)
        Dim Cods = {Poe("811"), Poe("812")}
        ' Reset to True right after polling, so later tests in the shared collection do not
        ' inherit a rejection.
        Programa.AceitarPedido = Aceitar
        Frm.ProcuraPedidosPendentesUaiRango("")
        ' The second poll is the point of the test: Assert.Single on the confirm or cancel call
        ' and the Entrega count below show that a handled order is not taken up again.
        Frm.ProcuraPedidosPendentesUaiRango("")
        Programa.AceitarPedido = True

        For Each Cod In Cods
            ' For ("N", False): the operator refuses, so the ledger holds 'R', there is one
            ' /cancela/ call and no Entrega row.
            Assert.Equal(If(Aceitar, "T", "R"), Situacao(Cod))
            Assert.Single(Plataformas.Registros("www.uairango.com", If(Aceitar, "/confirma/", "/cancela/") & Cod, "POST"))
            Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='R'", Cod)))
        Next
        Frm.Dispose()
    End Sub

    <Fact>
    Public Sub OrderCancelledOnThePlatformIsCancelledInTheDatabase()
        Dim Frm = Abre()
        Dim Cod = Poe("811")
        Frm.ProcuraPedidosPendentesUaiRango("")
        ' The status changes on the platform only after the order was integrated; the second poll
        ' is the one that must notice the cancellation.
        Plataformas.Stub("POST", Host & "/_stub/orders/" & Cod & "/status", JToken.Parse("{'status':'cancelado'}"))
        Frm.ProcuraPedidosPendentesUaiRango("")

        Assert.Equal("C", Situacao(Cod))
        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='R'", Cod))
        Frm.Dispose()
    End Sub

    ' The operator cancels an order of the second establishment.
    <Fact>
    Public Sub CancelButtonCancelsOnThePlatformAndInTheDatabase()
        Dim Frm = Abre()
        Dim Cod = Poe("812")
        Frm.ProcuraPedidosPendentesUaiRango("")
        ' Senha answers the permission prompt and Resposta the cancellation reason Button6 asks
        ' for; both are set before the press.
        Programa.Senha = "123" : Programa.Resposta = "Cliente desistiu do pedido"
        Plataformas.Linha(Frm, Cod, True, "Integrada")
        ApiPlataforma.Pressiona(Frm, Frm.Button6)

        Assert.Single(Plataformas.Registros("www.uairango.com", "/cancela/" & Cod, "POST"))
        Assert.Equal("C", Situacao(Cod))
        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='R'", Cod))
        Frm.Dispose()
    End Sub

    ' Dispatch with a courier and a counter pickup collected: the platform gets the dispatch notice.
    <Theory>
    <InlineData("delivery", "S")>
    <InlineData("retirada", "N")>
    Public Sub DispatchAndPickupNotifyThePlatform(Tipo As String, Expedido As String)
        Dim Frm = Abre()
        Dim Cod = Poe("811", Tipo)
        Frm.ProcuraPedidosPendentesUaiRango("")
        Plataformas.Linha(Frm, Cod, True, "Integrada")
        ' Both cases expect one /notifica/ call and Situacao 'E', but only the delivery, sent
        ' through Button7, is marked Expedido 'S'; the pickup, through Button19, stays 'N'.
        Frm.ComboEntregador.SelectedIndex = 0
        ApiPlataforma.Pressiona(Frm, If(Tipo = "delivery", Frm.Button7, Frm.Button19))

        Assert.Single(Plataformas.Registros("www.uairango.com", "/notifica/" & Cod, "POST"))
        Assert.Equal("E", Situacao(Cod))
        Assert.Equal(Expedido, Programa.Valor("Select Expedido From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='R'", Cod))
        Frm.Dispose()
    End Sub

    ' A pizza of six flavours stores each flavour with a sixth of the pizza.
    <Fact>
    Public Sub SixFlavourPizzaStoresASixthPerFlavour()
        For Codigo = 9311 To 9316
            ' The Where Not Exists guard makes reruns reuse products 9311 to 9316 rather than fail
            ' on duplicates.
            Programa.Executa("Insert Into Produto (Codigo, Nome, PVenda, Finalidade, CodLoja, Vinculado) Select @p0, 'SABOR', 49.9, 'VENDA/PRODUÇAO', 2300, 'PIZZAS' Where Not Exists (Select 1 From Produto Where Codigo=@p0)", Codigo)
        Next
        Dim Sabores = String.Join(",", Enumerable.Range(9311, 6).Select(Function(C) "{'codigo':'" & C & "','nome':'SABOR " & C & "','valor':'0'}"))
        Dim Frm = Abre()
        ' The text "'quantidade':'1'}" occurs once in Pedido, so the six flavours become
        ' adicionais of the single pizza.
        Dim Cod = Plataformas.Stub("POST", Host & "/_stub/orders?estabelecimento=811", JToken.Parse(Pedido("delivery").Replace("'quantidade':'1'}", "'quantidade':'1','adicionais':[" & Sabores & "]}")))(0)("cod_pedido").ToString
        Frm.ProcuraPedidosPendentesUaiRango("")

        Dim Linhas = "From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And E.Delivery='R'"
        Assert.Equal(6, CInt(Programa.Valor("Select Count(*) " & Linhas, Cod)))
        ' 1.002 is 6 × 0.167, so the sum checks that each flavour row carries a sixth rounded to
        ' three decimals, compared to three places.
        Assert.Equal(1.002, CDbl(Programa.Valor("Select Sum(M.Quant) " & Linhas, Cod)), 3)
        Frm.Dispose()
    End Sub

    ' The saved detail (a JSON string on the first line, as polling writes it) is imported.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        ' Ticks modulo 10^9 gives a code that earlier runs are unlikely to have used.
        Dim Cod = CStr(Now.Ticks Mod 1000000000)
        Dim Json = Newtonsoft.Json.Linq.JObject.Parse(Pedido("delivery").Replace("'data'", "'cod_pedido':'" & Cod & "','data'")).ToString(Newtonsoft.Json.Formatting.None)
        Dim Frm = Abre()
        ' SerializeObject on a string yields a quoted, escaped JSON string, the single-line form
        ' the polling writes; whatever Arquivo returns is the argument to the import.
        Frm.ProcuraPedidosPendentesUaiRango(ApiPlataforma.Arquivo("UaiRango", "Ped" & Cod & ".Json", Newtonsoft.Json.JsonConvert.SerializeObject(Json)))

        Assert.Equal("S", Programa.Valor("Select IntegracaoManual From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='R'", Cod))
        Frm.Dispose()
    End Sub

    ' "Exibir Lojas" lists the linked establishments.
    <Fact>
    Public Sub ShowStoresListsTheLinkedEstablishments()
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesUaiRango("")
        ' The combo names the platform that Button13 lists stores for.
        Frm.ComboBox3.Text = "UaiRango"
        ApiPlataforma.Pressiona(Frm, Frm.Button13)

        ' Column 2 holds each reply's text; the assertions look for lines in it rather than
        ' relying on row positions.
        Dim Linhas = Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(2).Value)).ToList
        Assert.Contains("IdLoja: 811  -  Nome Loja: Loja Centro", Linhas)
        Assert.Contains("IdLoja: 812  -  Nome Loja: Loja Bairro", Linhas)
        Frm.Dispose()
    End Sub

    ' A store is linked by the token typed in; linking it again is refused by the platform.
    <Fact>
    Public Sub LinkStoreByTokenLinksItOnce()
        Dim Frm = Abre()
        ' A second account token with establishment 821 replaces the one Abre set, so linking goes
        ' against the new account.
        Plataformas.Stub("POST", Host & "/_stub/credentials", JToken.Parse("{'token':'UR-CONTA2','establishments':[{'id_estabelecimento':'821','nome':'Loja Sul','token':'UR-TE21'}]}"))
        ApiPlataforma.Configura("TokenUaiRango", "UR-CONTA2")
        Frm.ComboBox4.Text = "UaiRango"
        For Vez = 1 To 2
            ' The token is typed again before each press; the first press links 821, and the
            ' second must be refused.
            Frm.TxToken.Text = "UR-TE21"
            ApiPlataforma.Pressiona(Frm, Frm.Button14)
        Next

        Dim Linhas = Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(2).Value)).ToList
        Assert.Contains("Sucesso: True - Mensagem: Estabelecimento vinculado. - id-Estabelecimento: 821", Linhas)
        ' The refused reply carries no establishment id, so the line ends right after the label.
        Assert.Contains("Sucesso: False - Mensagem: Token já cadastrada. - id-Estabelecimento: ", Linhas)
        Frm.Dispose()
    End Sub

End Class
