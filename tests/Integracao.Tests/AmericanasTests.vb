' Americanas Delivery on its stand-in (stubs/platforms/Americanas.vb), behind the licence check:
' polling, saved-file import and counter pickups.
<Collection("Programa")>
Public Class AmericanasTests

    ''' <summary>
    ''' Friend so AiqFomeTests can reset this platform and read its state when it checks that exit
    ''' closes the store.
    ''' </summary>
    Friend Const Base As String = "https://merchant.api.packk.com.br"

    Private Shared Function Pedido(Id As String, Optional Retirar As Boolean = False) As Object
        ' Money fields are strings in cents ("2590" for 25.90). Retirar switches delivery_method
        ' to TAKEOUT, while type_order stays DELIVERY.
        Return New With {.id = Id, .amount = "2590", .tip = "0", .fee = "0", .delivery_fee = "500", .type_order = "DELIVERY",
            .delivery_method = If(Retirar, "TAKEOUT", "DELIVERY"), .payment_method = "DINHEIRO",
            .customer = New With {.name = "Davi Reis", .email = "davi" & Id & "@exemplo.com", .cpf = "", .phone = "21977776666"},
            .customer_address = New With {.street = "Rua Três", .number = "30", .complement = "", .neighborhood = "Centro", .city = "Rio de Janeiro", .state = "RJ", .zip_code = "20000-000"},
            .products = {New With {.id = "1", .name = "X-BURGUER", .description = "", .quantity = "1", .sku = "1", .price = "2590", .promotion_price = "0", .note = "", .inputs = New Object() {}}}}
    End Function

    ''' <summary>
    ''' Friend so the exit test in AiqFomeTests can set up Americanas too. The credentials posted to
    ''' the platform and the settings given to the window carry the same client, secret and store
    ''' 510.
    ''' </summary>
    Friend Shared Function Prepara(Aprovacao As String, ParamArray Pedidos() As Object) As Form1
        ' Clears the platform's stores and orders from earlier tests before new credentials are
        ' registered.
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.client_id = "am10", .client_secret = "sa10", .store_id = "510"})
        ' All orders go in one POST as an array. With no orders the call is skipped.
        If Pedidos.Length > 0 Then Plataformas.Stub("POST", Base & "/_stub/orders", Pedidos)
        ' The flag is shared across tests, so it is cleared here and the poll's store opening is
        ' then seen in the state's open field.
        VLojaAmericanasAberta = False
        ' Aprovacao fills the automatic-approval setting named for iFood, which these tests vary
        ' for Americanas as well.
        Return Plataformas.Principal("N"c, "Client_Id_Americanas", "am10", "Client_Secret_Americanas", "sa10", "Store_Id1_Americanas", "510",
                                     "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    ' The poll: token, store opened, orders and detail, approve (dialog or automatic) or cancel (the
    ' ledger row of a rejected order then turns C); the approved order leaves the list.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ApprovesOrCancels(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, Pedido(A))
        Programa.AceitarPedido = Aceitar
        ' The second poll must not take the order again. The single /oauth/token call checked
        ' below shows that the first pass's token is reused.
        Principal.ProcuraPedidosPendentesAmericanas("")
        Principal.ProcuraPedidosPendentesAmericanas("")

        Dim Estado = Plataformas.Stub("GET", Base & "/_stub/state")
        Assert.True(CBool(Estado("stores")(0)("open")))
        ' Platform status is A after approval and C after cancel. The IFood row (App 'S') turns T
        ' or C, and only an approved order gets an Entrega row.
        Assert.Equal(If(Aceitar, "A", "C"), CStr(Estado("orders")(0)("status")))
        Assert.Equal(If(Aceitar, "T", "C"), CStr(Programa.Valor("Select Situacao From IFood Where App='S' And IdDelivery=@p0", A)))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='Americanas' And NumeroPedidoDelivery=@p0", A)))
        Assert.Equal(1, Plataformas.Chamadas(Base, "/oauth/token").Count)
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", Pedido(A))
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesAmericanas("")
        ' The rejected order's file, named by its id under Americanas in the start-up path, is
        ' imported. The delivery it creates is marked IntegracaoManual S.
        Bancada.ImportaArquivo(Principal, "Americanas", Application.StartupPath & "/Americanas/" & A & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='Americanas' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Retirar" on a counter pickup sends ready.
    <Fact>
    Public Sub Pickup_SendsReady()
        Dim A = Plataformas.Novo
        ' Pedido(A, True) makes a TAKEOUT order, so Button19 acts on it. The platform status then
        ' turns D and the IFood row turns E.
        Dim Principal = Prepara("S", Pedido(A, True))
        Principal.ProcuraPedidosPendentesAmericanas("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.Button19.PerformClick()

        Assert.Equal("D", CStr(Plataformas.Stub("GET", Base & "/_stub/state")("orders")(0)("status")))
        Assert.Equal("E", CStr(Programa.Valor("Select Situacao From IFood Where App='S' And IdDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

End Class
