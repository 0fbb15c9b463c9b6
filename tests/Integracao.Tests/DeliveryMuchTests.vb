' Delivery Much polling (password-grant JWT, company read from it, store online), cancel, dispatch,
' courier logistics, delivery times, saved-file import and exit, behind the licence check, on the
' stand-in stubs/platforms/DeliveryMuch.vb.
<Collection("Programa")>
Public Class DeliveryMuchTests

    Private Const Api = "https://api.deliverymuch.com.br"
    Private Const Host = "api.deliverymuch.com.br"

    Private Function Pedido(Produto As String) As String
        Return "{'consumer':{'id':'DMC1','name':'Davi Reis','phone':'11955554444'},'delivery_form':{'method':'DELIVERY','address':{'street':'Rua C','number':'30','district':'Vila'," &
            "'city':'Sao Paulo','state_acronym':'SP','postal_code':'01000-000'}},'payment':{'subtotal':65.9,'delivery':6,'total':71.9,'change':0,'payment_form':{'method':'Dinheiro'}}," &
            "'products':[{'id_erp':'2','name':'PIZZA MUSSARELA','description':'Grande','quantity':1,'total_price':49.9},{'id_erp':'','name':'" & Produto & "','description':'500 ml','quantity':2,'total_price':16}]}"
    End Function

    Private Function Poe(Optional Produto As String = "REFRIGERANTE LATA") As String
        Return Plataformas.Stub("POST", Api & "/_stub/orders?company=DM-CO1", JToken.Parse(Pedido(Produto)))(0)("id").ToString
    End Function

    ' A PIZZA GRANDE (total as JSON text) of the given items put in on the platform; 9331 is a
    ' PIZZAS flavour of the catalogue.
    Private Function PoePizza(Total As String, Itens As String) As String
        Programa.Executa("Insert Into Produto (Codigo, Nome, PVenda, Finalidade, CodLoja, Vinculado) Select 9331, 'SABOR', 49.9, 'VENDA/PRODUÇAO', 2300, 'PIZZAS' Where Not Exists (Select 1 From Produto Where Codigo=9331)")
        Dim Pizza = JObject.Parse(Pedido(""))
        Pizza("products") = JArray.Parse("[{'id_erp':'','name':'PIZZA GRANDE','description':'Grande','quantity':1,'total_price':" & Total & ",'groups':[{'subgroups':[{'name':'Sabores','items':[" & Itens & "]}]}]}]")
        Return Plataformas.Stub("POST", Api & "/_stub/orders?company=DM-CO1", Pizza)(0)("id").ToString
    End Function

    Private Function Abre(Optional Automatica As String = "S") As Form1
        Plataformas.Stub("POST", "https://auth.deliverymuch.com.br/_stub/credentials", JToken.Parse("{'clientId':'DMID','clientSecret':'DMSEC','username':'loja@dm','password':'dm1','companies':['DM-CO1']}"))
        ApiPlataforma.Configura("DeliveryMuchClientID", "DMID", "DeliveryMuchClientSecret", "DMSEC", "DeliveryMuchUserName", "loja@dm", "DeliveryMuchPassword", "dm1",
                                "AprovacaoAutomaticaIntegracaoIFoodAPI", Automatica)
        Plataformas.Stub("DELETE", Api & "/_stub/calls")
        VLojaDeliveryMuchAberta = False
        Return ApiPlataforma.Principal(11, "B")
    End Function

    ' The company read from the token is put online; an opened order's unknown product is inserted
    ' into Produto, the order received, then accepted (by the operator or automatically) or
    ' rejected and cancelled on the platform.
    <Theory>
    <InlineData("N", True)>
    <InlineData("S", True)>
    <InlineData("N", False)>
    Public Sub OpenedOrderIsAcceptedOrRejected(Automatica As String, Aceitar As Boolean)
        Dim Produto = "SUCO " & Now.Ticks Mod 1000000
        Dim Frm = Abre(Automatica)
        Dim Id = Poe(Produto)
        Programa.AceitarPedido = Aceitar
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Programa.AceitarPedido = True

        Assert.Single(Plataformas.Registros(Host, "/companies/DM-CO1/online", "PATCH"))
        Assert.Single(Plataformas.Registros(Host, "/orders/" & Id & If(Aceitar, "/accept", "/cancel"), "PATCH"))
        Assert.Equal(If(Aceitar, "T", "R"), Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", Id))
        Assert.Equal(8D, CDec(Programa.Valor("Select PVenda From Produto Where Nome=@p0", Produto)))
        Frm.Dispose()
    End Sub

    ' The second pass of a poll reads CANCELED orders: one cancelled on the platform is cancelled
    ' in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatformIsCancelledInTheDatabase()
        Dim Frm = Abre()
        Dim Id = Poe()
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Plataformas.Stub("POST", Api & "/_stub/orders/" & Id & "/cancel")
        Frm.ProcuraPedidosPendentesDeliveryMuch("")

        Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", Id))
        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='M'", "DM" & Id))
        Frm.Dispose()
    End Sub

    ' A pizza whose group lists an observation before the flavour keeps the observation, with its
    ' catalogue description, on the flavour's line (ObsLancada of that Moventra row).
    <Fact>
    Public Sub ObservationListedBeforeTheFlavourIsKeptOnItsLine()
        Programa.Executa("Insert Into ObsLancada (CodObs, Descricao, idmoventra) Select 77000001, 'BORDA CATUPIRY', 0 Where Not Exists (Select 1 From ObsLancada Where CodObs=77000001)")
        Dim Frm = Abre()
        Dim Id = PoePizza("49.9", "{'id_erp':'O77000001','name':'Borda Catupiry','quantity':1,'price':0},{'id_erp':'9331','name':'Calabresa','quantity':1,'price':49.9}")
        Frm.ProcuraPedidosPendentesDeliveryMuch("")

        Assert.Equal("BORDA CATUPIRY", CStr(Programa.Valor("Select O.Descricao From ObsLancada O Join Moventra M On M.IdMoventra=O.idmoventra Join Entrega E On E.IdEntrega=M.Id_Entrega " &
                                            "Where E.NumeroPedidoDelivery=@p0 And E.Delivery='M' And M.Produto=9331", "DM" & Id)))
        Frm.Dispose()
    End Sub

    ' A pizza of three "1/3" flavours (and a crust) makes a whole: the first third is 0.334.
    <Fact>
    Public Sub ThreeThirdsMakeAWholePizza()
        Programa.Executa("Insert Into Produto (Codigo, Nome, PVenda, Finalidade, CodLoja) Select 9332, 'BORDA', 5, 'VENDA/PRODUÇAO', 2300 Where Not Exists (Select 1 From Produto Where Codigo=9332)")
        Dim Frm = Abre()
        Dim Id = PoePizza("54.9", "{'id_erp':'9331','name':'1/3 Calabresa','quantity':1,'price':16.6},{'id_erp':'9331','name':'1/3 Mussarela','quantity':1,'price':16.6}," &
                         "{'id_erp':'9331','name':'1/3 Atum','quantity':1,'price':16.7},{'id_erp':'9332','name':'Borda','quantity':1,'price':5}")
        Frm.ProcuraPedidosPendentesDeliveryMuch("")

        Assert.Equal(1D, Math.Round(CDec(Programa.Valor("Select Sum(M.Quant) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And E.Delivery='M' And M.Produto=9331", "DM" & Id)), 3))
        Frm.Dispose()
    End Sub

    ' A product sent without a description is imported with the rest of the order.
    <Fact>
    Public Sub ProductWithoutDescriptionIsImported()
        Dim Frm = Abre()
        Dim Id = Plataformas.Stub("POST", Api & "/_stub/orders?company=DM-CO1", JToken.Parse(Pedido("REFRIGERANTE LATA").Replace("'description':'500 ml',", "")))(0)("id").ToString
        Frm.ProcuraPedidosPendentesDeliveryMuch("")

        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", Id))
        Frm.Dispose()
    End Sub

    ' Cancel and dispatch with a courier: PATCH cancel / ready, then the database.
    <Theory>
    <InlineData("Cancelar")>
    <InlineData("Expedir")>
    Public Sub CancelAndDispatchButtonsCallThePlatform(Acao As String)
        Dim Frm = Abre()
        Dim Id = Poe()
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Programa.Senha = "123" : Programa.Resposta = "Cliente desistiu do pedido"
        Frm.ComboEntregador.SelectedIndex = 0
        Plataformas.Linha(Frm, Id, True, "Integrada")
        ApiPlataforma.Pressiona(Frm, If(Acao = "Cancelar", Frm.Button6, Frm.Button7))

        Assert.Single(Plataformas.Registros(Host, "/orders/" & Id & If(Acao = "Cancelar", "/cancel", "/ready"), "PATCH"))
        Assert.Equal(If(Acao = "Cancelar", "C", "E"), Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", Id))
        Assert.Equal(If(Acao = "Cancelar", "C", "N"), Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='M'", "DM" & Id))
        Frm.Dispose()
    End Sub

    ' "Requisitar Logística" posts the delivery as an offline order of the open company and
    ' records the request ('L'); "Cancelar Logística" cancels that request and marks it, not the order, 'X'.
    <Fact>
    Public Sub LogisticsRequestPostsAnOfflineOrder()
        Dim Frm = Abre()
        Dim Id = Poe()
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Frm.TxTempoEntrega.Text = "40"
        Dim Linha = Plataformas.Linha(Frm, Id, True, "Integrada")
        ApiPlataforma.Pressiona(Frm, Frm.Button10)

        Dim IdEntrega = CLng(Linha.Cells(3).Value)
        Assert.Contains("""estimated_time"":40", Plataformas.Registros(Host, "/companies/DM-CO1/offline-orders", "POST").Last()("body").ToString)
        Assert.Equal("L", Programa.Valor("Select Situacao From IFood Where IdEntrega=@p0 And App='M' And Situacao='L'", IdEntrega))
        Assert.True(Programa.Viu("Operação Efetuada Com Sucesso"))

        Plataformas.Linha(Frm, Id, True, "Logistica")
        ApiPlataforma.Pressiona(Frm, Frm.Button11)
        Assert.Equal("CANCELED", CStr(Plataformas.Stub("GET", Api & "/_stub/state")("offlineOrders").Last()("status")))
        Assert.Equal("X", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", CStr(IdEntrega)))
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='M'", Id))
        Frm.Dispose()
    End Sub

    ' "Tempo Entrega" sends the delivery and pickup times to the company.
    <Fact>
    Public Sub DeliveryTimeButtonPatchesTheCompany()
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Frm.ComboBox1.Text = "Delivery Much"
        Frm.TxTempoEntrega.Text = "45" : Frm.TxTempoRetirada.Text = "20"
        ApiPlataforma.Pressiona(Frm, Frm.Button12)

        Assert.Equal("{""delivery_time"":45,""pickup_time"":20}", Plataformas.Registros(Host, "/companies/DM-CO1", "PATCH").Last()("body").ToString)
        Assert.True(Programa.Viu("Operação Efetuada Com Sucesso"))
        Frm.Dispose()
    End Sub

    ' A saved order list is imported as Delivery Much deliveries, with no platform call.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        Dim Id = CStr(Now.Ticks Mod 1000000000)
        Dim Lista = Newtonsoft.Json.Linq.JObject.Parse("{'total':1,'docs':[" & Pedido("REFRIGERANTE LATA").Replace("{'consumer'", "{'id':'" & Id & "','code':'DMM" & Id & "','created_at':'2026-01-01T12:00:00Z','consumer'") & "]}")
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesDeliveryMuch(ApiPlataforma.Arquivo("DeliveryMuch", "Ped" & Id & ".Json", Lista.ToString(Newtonsoft.Json.Formatting.None)))

        Assert.Equal("S", Programa.Valor("Select IntegracaoManual From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='M'", "DMM" & Id))
        Assert.Empty(Plataformas.Registros(Host, Id, "PATCH"))
        Frm.Dispose()
    End Sub

    ' "Sair" with the operator's password sets the open store offline before the exit.
    <Fact>
    Public Sub ExitSetsTheStoreOffline()
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesDeliveryMuch("")
        Assert.True(VLojaDeliveryMuchAberta)
        Programa.Senha = "123"
        Frm.Button2.PerformClick()
        Programa.Espera(200)

        Assert.False(VLojaDeliveryMuchAberta)
        Assert.False(Plataformas.Stub("GET", Api & "/_stub/state")("companies").Single(Function(C) C("id").ToString = "DM-CO1").Value(Of Boolean)("is_online"))
        Assert.Single(Plataformas.Registros(Host, "/companies/DM-CO1/offline", "PATCH"))
    End Sub

End Class
