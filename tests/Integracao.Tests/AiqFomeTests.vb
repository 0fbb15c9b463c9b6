Imports Newtonsoft.Json.Linq

' aiqfome on its stand-in (stubs/platforms/AiqFome.vb), two accounts of one application, behind the
' licence check: polling, dispatch, the store list, closing the stores at exit and saved-file import.
<Collection("Programa")>
Public Class AiqFomeTests

    Private Const Base As String = "https://purple-box.aiqfome.com"

    Private Shared Function Pedido(Id As String, Optional Retirar As Boolean = False) As Object
        Return New With {.id = Id, .created_at = Now.ToString("yyyy-MM-dd HH:mm:ss"), .is_pickup = Retirar, .order_observations = "sem cebola",
            .items = {New With {.id = "1", .name = "X-BURGUER", .sku = "1", .unit_value = "25.90", .quantity = "2", .observations = "",
                .order_additional_items = {New With {.name = "REFRIGERANTE LATA", .value = "6.00", .sku = "3"}}}},
            .user = New With {.name = "Ana", .surname = "Souza", .email = "ana" & Id & "@exemplo.com", .phone_number = "4430000000", .mobile_phone = "44999990000",
                .address = New With {.street_name = "Rua das Flores", .number = "10", .complement = "", .reference = "", .neighborhood_name = "Centro",
                    .city_name = "Maringá", .state_uf = "PR", .phone = "4430000000", .mobile_phone = "44999990000"}},
            .payment_method = New With {.name = "Dinheiro", .subtotal = "57.80", .delivery_tax = "5.00", .total = "62.80", .change = "0", .coupon_value = "0", .pre_paid = False},
            .store = New With {.name = "Loja"}}
    End Function

    ' Both accounts registered (the second one's tokens last 60 s, so the next pass refreshes them),
    ' one order put in each store, and the main window set up for AiqFome.
    Private Shared Function Prepara(Aprovacao As String, ParamArray Ids() As String) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.client_id = "app10", .client_secret = "s10", .username = "loja10a", .password = "p1", .store_id = "1001"})
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.client_id = "app10", .client_secret = "s10", .username = "loja10b", .password = "p2", .store_id = "1002", .expires_in = 60})
        For I = 0 To Ids.Length - 1
            Plataformas.Stub("POST", Base & "/_stub/orders?store=100" & (1 + I Mod 2), Pedido(Ids(I)))
        Next
        VToken = New Global.Integracao.AiqFome.TokenResposta
        VToken1 = New Global.Integracao.AiqFome.TokenResposta
        VLojaAiqFomeAberta = False
        VLojaAiqFome1Aberta = False
        Return Plataformas.Principal("J"c, "ClientIDAiqFome", "app10", "ClientSecretAiqFome", "s10", "UserNameAiqFome", "loja10a", "PassWordAiqFome", "p1",
                                     "IdLojaAiqFome", "1001", "UserName1AiqFome", "loja10b", "PassWord1AiqFome", "p2", "IdLoja1AiqFome", "1002",
                                     "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    ' The poll: token, stores read and opened, orders and detail, accept (dialog or automatic) with
    ' mark-as-read, or reject; a second pass refreshes the second account's token and takes nothing again.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsOrdersOfBothAccounts(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, A, B)
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesAiqFome("")
        Principal.ProcuraPedidosPendentesAiqFome("")

        Dim Estado = Plataformas.Stub("GET", Base & "/_stub/state")
        Assert.All(Estado("stores"), Sub(L) Assert.Equal("OPEN", CStr(L("status"))))
        Dim Chamadas = Plataformas.Chamadas(Base)
        Assert.Equal(2, Chamadas.Where(Function(C) C = "POST /alfredo/auth/token").Count)
        Assert.Equal(1, Chamadas.Where(Function(C) C = "POST /alfredo/auth/token/refresh").Count)
        For Each Id In {A, B}
            Assert.Equal(If(Aceitar, "T", "R"), CStr(Programa.Valor("Select Situacao From IFood Where App='F' And IdDelivery=@p0", Id)))
            Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From IFood Where App='F' And IdDelivery=@p0", Id)))
            Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='AiqFome' And NumeroPedidoDelivery=@p0", Id)))
            Assert.Equal(Aceitar, CBool(Estado("orders").Single(Function(O) CStr(O("id")) = Id)("read")))
        Next
        If Aceitar Then Assert.Equal(4, CInt(Programa.Valor("Select Count(*) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' An order sent without payment_method is still imported and accepted.
    <Fact>
    Public Sub OrderWithoutPaymentMethod_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S")
        Dim SemPagamento = JObject.FromObject(Pedido(A))
        SemPagamento.Remove("payment_method")
        Plataformas.Stub("POST", Base & "/_stub/orders?store=1001", SemPagamento)
        Principal.ProcuraPedidosPendentesAiqFome("")

        Assert.Equal("T", Entregas.Situacao("F", A))
        Assert.Equal("N 4", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' The poll on the sandbox host ("Desenvolve", http on port 8889): an order cancelled on the platform
    ' comes back in orders with is_cancelled and is cancelled in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ComboBox2.Text = "Desenvolve"
        Principal.ProcuraPedidosPendentesAiqFome("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & A & "/cancel")
        Principal.ProcuraPedidosPendentesAiqFome("")

        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='F' And IdDelivery=@p0", A)))
        Assert.Equal("C", CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", A)))
        Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And IsNull(M.Cancela,'')<>'C'", A)))
        Assert.All(Plataformas.Stub("GET", Base & "/_stub/calls"), Sub(C) Assert.Equal("sandbox-raimundo.aiqfome.com:8889", CStr(C("headers")("Host"))))
        Principal.Dispose()
    End Sub

    ' Dispatching an order of each account marks it ready with that account's token.
    <Fact>
    Public Sub Dispatch_MarksReadyOnTheAccountOfTheOrder()
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara("S", A, B)
        Principal.ProcuraPedidosPendentesAiqFome("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Plataformas.Linha(Principal, B).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()

        Dim Estado = Plataformas.Stub("GET", Base & "/_stub/state")
        For Each Id In {A, B}
            Assert.True(CBool(Estado("orders").Single(Function(O) CStr(O("id")) = Id)("ready")))
            Assert.Equal("E", CStr(Programa.Valor("Select Situacao From IFood Where App='F' And IdDelivery=@p0", Id)))
            Assert.Equal("S", CStr(Programa.Valor("Select Expedido From Entrega Where NumeroPedidoDelivery=@p0", Id)))
        Next
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", A)
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesAiqFome("")
        Bancada.ImportaArquivo(Principal, "AiqFome", Application.StartupPath & "/AiqFome/Ped" & A & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='AiqFome' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Exibir Lojas" lists the stores of both accounts.
    <Fact>
    Public Sub ShowStores_ListsTheStoresOfBothAccounts()
        Dim Principal = Prepara("S")
        Principal.ComboBox3.Text = "AiqFome"
        Principal.Button13.PerformClick()

        Dim Linhas = Principal.DataGridRequisicao.Rows.Cast(Of DataGridViewRow).Select(Function(L) CStr(L.Cells(2).Value)).ToList
        Assert.Contains(Linhas, Function(L) L.StartsWith("IdLoja: 1001"))
        Assert.Contains(Linhas, Function(L) L.StartsWith("IdLoja: 1002"))
        Principal.Dispose()
    End Sub

    ' "Sair" with the operator's password closes the AiqFome and Americanas stores the polls opened.
    <Fact>
    Public Sub Exit_ClosesTheOpenStores()
        AmericanasTests.Prepara("S").Dispose()
        Dim Principal = Prepara("S")
        Principal.ProcuraPedidosPendentesAiqFome("")
        Principal.ProcuraPedidosPendentesAmericanas("")
        Programa.Senha = "123"
        Principal.Button2.PerformClick()

        Assert.Equal("CLOSED", CStr(Plataformas.Stub("GET", Base & "/_stub/state")("stores")(0)("status")))
        Assert.False(CBool(Plataformas.Stub("GET", AmericanasTests.Base & "/_stub/state")("stores")(0)("open")))
        Assert.Contains("POST /alfredo/store/close", Plataformas.Chamadas(Base))
        Assert.Contains("PUT /api/v2/stores/510/close", Plataformas.Chamadas(AmericanasTests.Base))
    End Sub

End Class
