' Rappi (polling, saved-file import, cancel and dispatch) on its stand-in (stubs/platforms/Rappi.vb),
' production and development hosts, behind the licence check.
<Collection("Programa")>
Public Class RappiTests

    Private Const Auth As String = "https://rests-integrations.auth0.com", Api As String = "https://services.rappi.com.br"
    Private Const AuthDev As String = "https://rests-integrations-dev.auth0.com", ApiDev As String = "https://microservices.dev.rappi.com"

    Private Shared Function Pedido(Id As String, Optional Metodo As String = "delivery", Optional Nome As String = "X-BURGUER") As Object
        Return New With {.order_detail = New With {.order_id = Id, .created_at = Now.ToString("yyyy-MM-dd HH:mm:ss"), .delivery_method = Metodo, .payment_method = "cash",
                .billing_information = New With {.address = "Rua Cinco, 50", .name = "Ivo Melo", .phone = "11955554444"},
                .totals = New With {.total_products_without_discount = "25.90", .total_other_discounts = "0", .total_order = "30.90", .total_to_pay = "30.90",
                    .charges = New With {.shipping = "5.00", .service_fee = "5.00"}},
                .items = {New With {.sku = "1", .id = "1", .name = Nome, .type = "PRODUCT", .unit_price_with_discount = "25.90", .unit_price_without_discount = "25.90", .quantity = "1", .subitems = New Object() {}}}},
            .customer = New With {.first_name = "Ivo", .last_name = "Melo", .phone_number = "11955554444"},
            .store = New With {.internal_id = "700", .external_id = "loja10", .name = "Loja"}}
    End Function

    ' A client and its store registered in the environment, the orders put in, the window set up.
    Private Shared Function Prepara(Aprovacao As String, Producao As Boolean, ParamArray Ids() As String) As Form1
        Dim A = If(Producao, Auth, AuthDev), B = If(Producao, Api, ApiDev)
        Plataformas.Stub("DELETE", A & "/_stub")
        Plataformas.Stub("POST", A & "/_stub/credentials", New With {.client_id = "rp10", .client_secret = "seg10", .audience = "https://int-public-api", .store_id = "700"})
        For Each Id In Ids
            Plataformas.Stub("POST", B & "/_stub/orders", Pedido(Id))
        Next
        Dim Principal = Plataformas.Principal("F"c, "RappiClienteId", "rp10", "RappiClientSecret", "seg10", "RappiAudience", "https://int-public-api", "RappiStoreID", "700",
                                              "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
        Principal.ComboBox2.Text = If(Producao, "Produçao", "Desenvolve")
        Return Principal
    End Function

    Private Shared Function Estado(Id As String, Optional Producao As Boolean = True) As String
        Return CStr(Plataformas.Stub("GET", If(Producao, Api, ApiDev) & "/_stub/state")("orders").Single(Function(O) CStr(O("order_id")) = Id)("state"))
    End Function

    ' The poll on production: one token for both polls, the orders, each taken, or rejected (the
    ' ledger row turns C); a taken order is no longer listed.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_TakesOrRejectsOrders(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, True, A, B)
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesRappi("")
        Principal.ProcuraPedidosPendentesRappi("")

        Assert.Equal(1, Plataformas.Chamadas(Auth, "/oauth/token").Count)
        For Each Id In {A, B}
            Assert.Equal(If(Aceitar, "T", "C"), Entregas.Situacao("X", Id))
            Assert.Equal(If(Aceitar, "N 1", " 0"), Entregas.Estado(Id))
            Assert.Equal(If(Aceitar, "TAKEN", "REJECTED"), Estado(Id))
        Next
        Principal.Dispose()
    End Sub

    ' The poll on development: an order cancelled on the platform (a CANCEL_BY_USER event) is cancelled
    ' in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", False, A)
        Principal.ProcuraPedidosPendentesRappi("")
        Plataformas.Stub("POST", ApiDev & "/_stub/orders/" & A & "/events", New With {.[event] = "CANCEL_BY_USER"})
        Principal.ProcuraPedidosPendentesRappi("")

        Assert.Equal("C", Entregas.Situacao("X", A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Assert.Equal(1, Plataformas.Chamadas(AuthDev, "/oauth/token").Count)
        Principal.Dispose()
    End Sub

    ' A pickup order is stored as a pickup, and an item whose name starts with a count ("1 X-Burguer")
    ' is one unit.
    <Fact>
    Public Sub PickupOrder_KeepsThePickupFlagAndTheItemsQuantity()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", True)
        Plataformas.Stub("POST", Api & "/_stub/orders", Pedido(A, "pickup", "1 X-Burguer"))
        Principal.ProcuraPedidosPendentesRappi("")

        Assert.Equal("S", CStr(Programa.Valor("Select RetirarBalcao From Entrega Where NumeroPedidoDelivery=@p0", A)))
        Assert.Equal(1D, CDec(Programa.Valor("Select Sum(M.Quant) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", True, A)
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesRappi("")
        Bancada.ImportaArquivo(Principal, "Rappi", Application.StartupPath & "/Rappi/" & A & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='Rappi' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason rejects the taken order.
    <Fact>
    Public Sub Cancel_SendsReject()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", True, A)
        Principal.ProcuraPedidosPendentesRappi("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal("REJECTED", Estado(A))
        Assert.Equal("C", Entregas.Situacao("X", A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends ready-for-pickup (Rappi has no finish call).
    <Fact>
    Public Sub Dispatch_SendsReadyForPickup()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", True, A)
        Principal.ProcuraPedidosPendentesRappi("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()

        Assert.Equal("E", Entregas.Situacao("X", A))
        Assert.Equal("READY_FOR_PICKUP", Estado(A))
        Principal.Dispose()
    End Sub

End Class
