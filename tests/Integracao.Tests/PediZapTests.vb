' PediZap (polling, saved-file import, cancel, dispatch and finish) on its stand-in
' (stubs/platforms/PediZap.vb), both accounts: Config.URL2RS and URL2RS1 pointed at its two hosts,
' behind the licence check.
<Collection("Programa")>
Public Class PediZapTests

    Private Const Base As String = "http://pedizap.stand-in", Base2 As String = "http://pedizap2.stand-in"

    Private Shared Function Pedido(Id As String, Optional Retirar As Boolean = False) As Object
        Return New With {.id = Id, .created = Now.ToString("yyyy-MM-dd HH:mm:ss"), .status = "2",
            .cadastro = New With {.id = "pz" & Id, .nome = "Rui Lima", .cpfcnpj = "", .fone = "", .celular = "11977776666", .email = ""},
            .end_entrega_endereco = "Rua Três", .end_entrega_numero = "30", .end_entrega_bairro = "Centro", .end_entrega_cidade = "São Paulo",
            .end_entrega_uf = "SP", .end_entrega_cep = "01000-000", .entrega_metodo = If(Retirar, "RETIRAR_LOJA", "ENTREGA"),
            .subtotal = "25.90", .entrega_valor = "5.00", .desconto = "0", .total = "30.90", .pagto_troco = "0",
            .pagto_metododesc = "Dinheiro", .pagto_bandeira = "", .pago = "N", .observacao = "",
            .itens = New With {.totalRegistros = 1, .item = {New With {.id = "1", .product_code = "1", .product_name = "X-BURGUER", .quantity = "1", .price = "25.90", .parent_id = "0", .obs = ""}}}}
    End Function

    ' Both accounts registered, one order put in each, the window set up for PediZap.
    Friend Shared Function Prepara(Aprovacao As String, ParamArray Ids() As String) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.token = "pz-um"})
        Plataformas.Stub("POST", Base2 & "/_stub/credentials", New With {.token = "pz-dois"})
        For I = 0 To Ids.Length - 1
            Plataformas.Stub("POST", If(I Mod 2 = 0, Base, Base2) & "/_stub/orders", Pedido(Ids(I)))
        Next
        Return Plataformas.Principal("D"c, "Token2RS", "pz-um", "URL2RS", Base, "Token2RS1", "pz-dois", "URL2RS1", Base2,
                                     "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    Private Shared Function Pedidos() As Newtonsoft.Json.Linq.JToken
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders")
    End Function

    Private Shared Function Situacao(Id As String) As String
        Return Entregas.Situacao("Z", Id)
    End Function

    ' The poll: new orders of both accounts, detail, accepted (dialog or automatic) with status 4 on the
    ' account's own host, or not accepted with status 3; then acknowledged with 6 as cancelled.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsOrdersOfBothAccounts(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, A, B)
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesPediZap("")
        Principal.ProcuraPedidosPendentesPediZap("")

        For Each Id In {A, B}
            Assert.Equal(If(Aceitar, "T", "R"), Situacao(Id))
            Assert.Equal(If(Aceitar, "N 1", " 0"), Entregas.Estado(Id))
            Dim P = Pedidos().Single(Function(O) CStr(O("id")) = Id)
            Assert.Equal(If(Aceitar, "4", "3"), CStr(P("status")))
            Assert.Equal(If(Aceitar, {"4"}, {"3", "6"}), P("statusCalls").Select(Function(S) CStr(S)).ToArray)
        Next
        Assert.Equal({Base, Base2}, Pedidos().Select(Function(O) "http://" & CStr(O("host"))).ToArray)
        Principal.Dispose()
    End Sub

    ' An accepted order the platform lists again as new (status 2) is confirmed again, not
    ' inserted a second time.
    <Fact>
    Public Sub AcceptedOrderListedAgainAsNew_IsNotInsertedTwice()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPediZap("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & A & "/status", New With {.status = "2"})
        Principal.ProcuraPedidosPendentesPediZap("")

        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='PediZap' And NumeroPedidoDelivery=@p0", A)))
        Assert.Equal({"4", "4"}, Pedidos()(0)("statusCalls").Select(Function(S) CStr(S)).ToArray)
        Principal.Dispose()
    End Sub

    ' With only the second account set up, its orders are imported and accepted on its host.
    <Fact>
    Public Sub OnlyTheSecondAccount_ItsOrderIsImported()
        Dim B = Plataformas.Novo
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base2 & "/_stub/credentials", New With {.token = "pz-dois"})
        Plataformas.Stub("POST", Base2 & "/_stub/orders", Pedido(B))
        Dim Principal = Plataformas.Principal("D"c, "Token2RS", "", "URL2RS", "", "Token2RS1", "pz-dois", "URL2RS1", Base2, "AprovacaoAutomaticaIntegracaoIFoodAPI", "S")
        Principal.ProcuraPedidosPendentesPediZap("")

        Assert.Equal("N 1", Entregas.Estado(B))
        Assert.Equal({"4"}, Pedidos()(0)("statusCalls").Select(Function(S) CStr(S)).ToArray)
        Principal.Dispose()
    End Sub

    ' The poll: an order cancelled on the platform (status 3) is cancelled in the database and
    ' acknowledged with 6.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPediZap("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & A & "/status", New With {.status = "3"})
        Principal.ProcuraPedidosPendentesPediZap("")

        Assert.Equal("C", Situacao(A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Assert.True(CBool(Pedidos()(0)("acknowledged")))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order not accepted) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", A)
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesPediZap("")
        Bancada.ImportaArquivo(Principal, "PediZap", Application.StartupPath & "/PediZap/" & A & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='PediZap' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason sends status 3.
    <Fact>
    Public Sub Cancel_SendsStatus3()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPediZap("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal("3", CStr(Pedidos()(0)("status")))
        Assert.Equal("C", Situacao(A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends 5, "Finalizar" sends 6.
    <Fact>
    Public Sub DispatchThenFinish_SendTheirStatuses()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPediZap("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", Situacao(A))
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", Situacao(A))
        Assert.Equal({"4", "5", "6"}, Pedidos()(0)("statusCalls").Select(Function(S) CStr(S)).ToArray)
        Principal.Dispose()
    End Sub

End Class
