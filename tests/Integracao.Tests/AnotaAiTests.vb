' Anota Aí on its stand-in (stubs/platforms/AnotaAi.vb), behind the licence check: polling,
' saved-file import, cancel, dispatch, finish and counter pickups.
<Collection("Programa")>
Public Class AnotaAiTests

    Private Const Base As String = "https://api-parceiros.anota.ai"
    Private Const Mesa As Integer = 9102

    Private Shared Function Pedido(Id As String, Optional Tipo As String = "DELIVERY") As Object
        Return New With {.id = Id, .check = 0, .salesChannel = "ANOTAAI", .createdAt = Now.ToString("yyyy-MM-ddTHH:mm:ss"), .type = Tipo,
            .customer = New With {.id = "aa" & Id, .name = "Lia Reis", .phone = "11966665555"},
            .deliveryAddress = New With {.formattedAddress = "Rua Quatro, 40", .neighborhood = "Centro", .city = "São Paulo", .state = "SP", .postalCode = "01000-000"},
            .items = {New With {.id = "1", .name = "X-BURGUER", .quantity = "1", .price = "25.90", .total = "25.90", .externalId = "1", .subItems = New Object() {}}},
            .payments = {New With {.name = "Dinheiro", .code = "money", .externalId = "", .changeFor = "0", .prepaid = False}},
            .discounts = New Object() {}, .deliveryFee = "5.00", .total = "30.90", .observation = "",
            .pdv = If(Tipo = "LOCAL", New With {.table = Mesa.ToString}, Nothing)}
    End Function

    ' The stand-in with a store, the table's card open in the point of sale, the window set up.
    Private Shared Function Prepara(Aprovacao As String, ParamArray Pedidos() As Object) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.token = "aa-token"})
        If Pedidos.Length > 0 Then Plataformas.Stub("POST", Base & "/_stub/orders", Pedidos)
        Programa.Executa("Delete From Cartao Where Cartao=@p0", ColocaEspaco(Mesa.ToString, 4))
        Programa.Executa("Delete From Termin1 Where Mesa=@p0", Mesa)
        Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Codloja, Comissao, Conta, Item) Values (@p0, 'U', 1, 2300, 'S', '', 10)", ColocaEspaco(Mesa.ToString, 4))
        Return Plataformas.Principal("E"c, "AnotaAiToken", "aa-token", "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    Private Shared Function NaPlataforma(Id As String) As Newtonsoft.Json.Linq.JToken
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders").Single(Function(O) CStr(O("id")) = Id)
    End Function

    Private Shared Function Chamadas(Id As String) As String()
        Return NaPlataforma(Id)("calls").Select(Function(C) CStr(C)).ToArray
    End Function

    ' The poll: the ping list, each order's detail, a delivery into Entrega and a table's order into
    ' Termin1, both accepted; or both rejected with cancel (the ledger row turns C). A second poll
    ' finds nothing new.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsDeliveryAndTableOrders(Aprovacao As String, Aceitar As Boolean)
        Dim D = Plataformas.Novo, T = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, Pedido(D), Pedido(T, "LOCAL"))
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Principal.ProcuraPedidosPendentesAnotaAi("")

        Assert.Equal(If(Aceitar, "T", "C"), Entregas.Situacao("T", D))
        Assert.Equal(If(Aceitar, "N 1", " 0"), Entregas.Estado(D))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Termin1 Where IdLanctoAppIntegracao=@p0 And Prod=1 And Tipo='C'", T)))
        Assert.Equal(If(Aceitar, {"accept"}, {"cancel"}), Chamadas(D))
        Assert.Equal(If(Aceitar, {"accept"}, {"cancel"}), Chamadas(T))
        Assert.Equal(2, Plataformas.Chamadas(Base, "/ping/get/").Count)
        Principal.Dispose()
    End Sub

    ' A subitem without a code, taken 3 times on an item sent at zero, is charged 3 times.
    <Fact>
    Public Sub UncodedSubitemTakenThreeTimes_IsChargedThreeTimes()
        Dim D = Plataformas.Novo
        Dim P = JObject.FromObject(Pedido(D))
        P("items")(0)("price") = "0" : P("items")(0)("total") = "0"
        P("items")(0)("subItems") = JArray.FromObject({New With {.id = "2", .name = "BACON", .quantity = "3", .price = "2.00", .total = "6.00", .externalId = ""}})
        Dim Principal = Prepara("S", P)
        Principal.ProcuraPedidosPendentesAnotaAi("")

        Assert.Equal(6.0, CDbl(Programa.Valor("Select Sum(M.Valor) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0", D)), 2)
        Principal.Dispose()
    End Sub

    ' With the start date set to yesterday, an order placed today is imported, not rejected.
    <Fact>
    Public Sub StartDateYesterday_OrderOfTodayIsImported()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.DataNeemo.Text = Now.AddDays(-1).ToShortDateString
        Principal.ProcuraPedidosPendentesAnotaAi("")

        Assert.Equal("T", Entregas.Situacao("T", D))
        Assert.Equal("N 1", Entregas.Estado(D))
        Principal.Dispose()
    End Sub

    ' The poll: an order cancelled on the platform (check 6) is cancelled in the database and
    ' acknowledged with finalize.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & D & "/status", New With {.check = "6"})
        Principal.ProcuraPedidosPendentesAnotaAi("")

        Assert.Equal("C", Entregas.Situacao("T", D))
        Assert.Equal("C 0", Entregas.Estado(D))
        Assert.Equal({"accept", "finalize"}, Chamadas(D))
        Assert.True(CBool(NaPlataforma(D)("seen")))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("N", Pedido(D))
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Bancada.ImportaArquivo(Principal, "AnotaAi", Application.StartupPath & "/AnotaAi/" & D & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='AnotaAi' And NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason sends cancel with the reason.
    <Fact>
    Public Sub Cancel_SendsCancel()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal({"accept", "cancel"}, Chamadas(D))
        Assert.Equal("Cliente desistiu do pedido", CStr(Plataformas.Stub("GET", Base & "/_stub/calls?path=/order/cancel/")(0)("body")))
        Assert.Equal("C", Entregas.Situacao("T", D))
        Assert.Equal("C 0", Entregas.Estado(D))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends ready, "Finalizar" sends finalize.
    <Fact>
    Public Sub DispatchThenFinish_SendReadyAndFinalize()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", Entregas.Situacao("T", D))
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", Entregas.Situacao("T", D))
        Assert.Equal({"accept", "ready", "finalize"}, Chamadas(D))
        Principal.Dispose()
    End Sub

    ' "Retirar" marks a counter pickup collected: ready on the platform, ledger E.
    <Fact>
    Public Sub Pickup_SendsReady()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D, "TAKE"))
        Principal.ProcuraPedidosPendentesAnotaAi("")
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Principal.Button19.PerformClick()

        Assert.Equal("E", Entregas.Situacao("T", D))
        Assert.Equal({"accept", "ready"}, Chamadas(D))
        Principal.Dispose()
    End Sub

End Class
