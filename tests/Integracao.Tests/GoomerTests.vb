' Goomer on its stand-in (stubs/platforms/Goomer.vb), behind the licence check: polling, saved-file
' import, cancel, dispatch, finish and the table's pre-bill.
<Collection("Programa")>
Public Class GoomerTests

    ''' <summary>
    ''' Every stub setup, state read and call count in this class is keyed on this host.
    ''' </summary>
    Private Const Base As String = "https://api-integration.goomer.app"
    ''' <summary>
    ''' These card numbers are reset in Cartao and Termin1 by Prepara. Table orders carry Mesa and
    ''' tab orders carry Comanda.
    ''' </summary>
    Private Const Mesa As Integer = 92
    Private Const Comanda As Integer = 9103

    ''' <summary>
    ''' Money fields are strings with dot decimals: subtotal 25.90 plus deliveryFee 5.00 gives total
    ''' 30.90. table and tab are set only when the operation matches, and are null otherwise.
    ''' </summary>
    Private Shared Function Pedido(Id As String, Operacao As String) As Object
        Return New With {.id = Id, .orderNumber = Id, .operation = Operacao, .table = If(Operacao = "table", Mesa.ToString, Nothing),
            .tab = If(Operacao = "tab", Comanda.ToString, Nothing), .identifierCode = "G" & Id,
            .subtotal = "25.90", .discount = "0", .total = "30.90", .deliveryFee = "5.00", .serviceFee = "0",
            .address = New With {.zipCode = "30000-000", .street = "Rua Quatro", .streetNumber = "40", .complement = "", .neighborhood = "Centro", .city = "Belo Horizonte", .state = "MG"},
            .customer = New With {.phone = "31966665555", .name = "Eva Melo", .cpf = ""},
            .payments = {New With {.type = "money", .method = "offline", .value = "30.90"}}, .paymentChange = "0",
            .products = {New With {.name = "X-BURGUER", .type = "Default", .price = "25.90", .code = "1", .quantity = "1", .observations = {"bem passado"}}}}
    End Function

    ''' <summary>
    ''' Resets the stub, registers the credentials and posts the orders, if any are given. Both
    ''' cards are then rebuilt: their Termin1 rows are deleted and a fresh Cartao row is inserted
    ''' with Situac 'U' and Comissao 'S', so each test starts with empty tabs. The empty
    ''' RefreshTokenGoomer makes the first poll authorize.
    ''' </summary>
    Private Shared Function Prepara(Aprovacao As String, ParamArray Pedidos() As Object) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.clientId = "go10", .clientSecret = "sg10", .storeId = "610"})
        If Pedidos.Length > 0 Then Plataformas.Stub("POST", Base & "/_stub/orders", Pedidos)
        For Each Numero In {Mesa, Comanda}
            ' The card key is padded to four characters by ColocaEspaco, so deletes and inserts
            ' must pad it the same way.
            Programa.Executa("Delete From Cartao Where Cartao=@p0", ColocaEspaco(Numero.ToString, 4))
            Programa.Executa("Delete From Termin1 Where Mesa=@p0", Numero)
            Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Codloja, Comissao, Conta, Item) Values (@p0, 'U', 1, 2300, 'S', '', 10)", ColocaEspaco(Numero.ToString, 4))
        Next
        Return Plataformas.Principal("O"c, "ClientIdGoomer", "go10", "ClientSecretGoomer", "sg10", "StoreIdGoomer", "610", "RefreshTokenGoomer", "",
                                     "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    ''' <summary>
    ''' Single throws when the stub state holds no order, or more than one, with that id.
    ''' </summary>
    Private Shared Function Estado(Id As String) As Newtonsoft.Json.Linq.JToken
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders").Single(Function(O) CStr(O("id")) = Id)
    End Function

    ' The poll: authorize (refresh token kept in Config), new orders and details; a delivery preparing
    ' (dialog or automatic) or denied, a table's and a tab's orders into Termin1 and accepted. The
    ' program started again refreshes with the kept token.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsDeliveryTableAndTabOrders(Aprovacao As String, Aceitar As Boolean)
        ' One order of each operation is created, so a single poll covers delivery, table and tab.
        Dim D = Plataformas.Novo, T = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, Pedido(D, "delivery"), Pedido(T, "table"), Pedido(B, "tab"))
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesGoomer("")
        ' The first poll must have written a refresh token to Config.
        Assert.NotEqual("", CStr(Programa.Valor("Select RefreshTokenGoomer From Config")))
        Principal.Dispose()
        ' Reopening with only the code leaves the stored Config in place, so the second poll must
        ' refresh with the kept token.
        Principal = Plataformas.Principal("O"c)
        Principal.ProcuraPedidosPendentesGoomer("")

        ' There are exactly two auth calls, in order: an authorize, then a refresh.
        Assert.Equal({"POST /auth/v1/authorize", "POST /auth/v1/refresh"}, Plataformas.Chamadas(Base, "/auth/").ToArray)
        ' The Goomer ledger rows use App 'V'.
        Assert.Equal(If(Aceitar, "T", "R"), CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", D)))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='Goomer' And NumeroPedidoDelivery=@p0", D)))
        Assert.Equal(If(Aceitar, "preparing", "denied"), CStr(Estado(D)("status")))
        ' Table and tab orders go into Termin1 and are accepted on the platform whatever the
        ' operator answers. Only the delivery follows Aceitar.
        For Each Id In {T, B}
            ' Each order has one X-BURGUER of quantity 1, so it must yield exactly one Termin1 row
            ' with Prod 1 and Tipo 'C'.
            Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Termin1 Where IdLanctoAppIntegracao=@p0 And Prod=1 And Tipo='C'", Id)))
            Assert.Equal("T", CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", Id)))
            Assert.Equal("accepted", CStr(Estado(Id)("status")))
        Next
        Principal.Dispose()
    End Sub

    ' The poll: an order cancelled on the platform (list/cancelled) is cancelled in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D, "delivery"))
        Principal.ProcuraPedidosPendentesGoomer("")
        ' The cancel is made on the stub between the two polls. Only the second poll can see it.
        Plataformas.Stub("POST", Base & "/_stub/orders/" & D & "/cancel")
        Principal.ProcuraPedidosPendentesGoomer("")

        Assert.Equal("C", CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", D)))
        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order denied), its lines ended with CRLF as on Windows
    ' (the import takes the text before the first CRLF), is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("N", Pedido(D, "delivery"))
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesGoomer("")
        ' Delivery orders are saved as Ped_Delivery_<id>.Json in the Goomer folder under
        ' StartupPath.
        Dim Arquivo = Application.StartupPath & "/Goomer/Ped_Delivery_" & D & ".Json"
        ' The import keeps only the text before the first CRLF. Turning LF into CRLF checks that
        ' the JSON still parses when the file ends its lines that way.
        IO.File.WriteAllText(Arquivo, IO.File.ReadAllText(Arquivo).Replace(vbLf, vbCrLf))
        Bancada.ImportaArquivo(Principal, "Goomer", Arquivo)

        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='Goomer' And NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" sends cancel.
    <Fact>
    Public Sub Cancel_SendsCancel()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D, "delivery"))
        Principal.ProcuraPedidosPendentesGoomer("")
        ' Ticking cell 0 selects the order's row. Senha and Resposta answer the password prompt
        ' and the reason prompt that Cancelar raises.
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal("canceled", CStr(Estado(D)("status")))
        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", D)))
        Assert.Equal("C", CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends delivering, "Finalizar" sends finished.
    <Fact>
    Public Sub DispatchThenFinish_SendTheirStatuses()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D, "delivery"))
        Principal.ProcuraPedidosPendentesGoomer("")
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        ' The first courier in the list is chosen before Expedir (Button7).
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", D)))
        ' The row is ticked again before Finalizar (Button8) acts on it.
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", CStr(Programa.Valor("Select Situacao From IFood Where App='V' And IdDelivery=@p0", D)))
        Assert.Equal("finished", CStr(Estado(D)("status")))
        Principal.Dispose()
    End Sub

    ' "Enviar Pré-Conta" sends the table's bill with its items and service; a card without
    ' service (Comissao 'N') still sends its items and subtotal, with no service.
    <Theory>
    <InlineData("S", "2,59", "28,49")>
    <InlineData("N", "0", "25,9")>
    Public Sub PreBill_SendsTheTablesItems(Comissao As String, Servico As String, Total As String)
        ' With Comissao 'S' the service is 2,59, a tenth of the 25,9 subtotal, and 25,9 + 2,59 =
        ' 28,49. With 'N' the service is 0 and the total stays 25,9.
        Dim T = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(T, "table"))
        Programa.Executa("Update Cartao Set Comissao=@p0 Where Cartao=@p1", Comissao, ColocaEspaco(Mesa.ToString, 4))
        Principal.ProcuraPedidosPendentesGoomer("")
        ' The pre-bill targets the platform chosen in ComboBox4. Senha answers the prompt with the
        ' table number.
        Principal.ComboBox4.Text = "Goomer"
        Programa.Senha = Mesa.ToString
        Principal.Button18.PerformClick()

        ' The last bill posted to the stub is the one this click sent. Its amounts come back as
        ' strings with comma decimals.
        Dim Conta = Plataformas.Stub("GET", Base & "/_stub/state")("bills").Last
        Assert.Equal("CONSUMING", CStr(Conta("status")))
        Assert.Equal("1", CStr(Conta("products")(0)("code")))
        Assert.Equal("25,9", CStr(Conta("subtotal")))
        Assert.Equal(Servico, CStr(Conta("service")))
        Assert.Equal(Total, CStr(Conta("total")))
        Assert.True(Programa.Viu("Operação Efetuada Com Sucesso"))
        Principal.Dispose()
    End Sub

End Class
