' Cardápio Web on its stand-in (stubs/platforms/CardapioWeb.vb), behind the licence check: polling,
' saved-file import, cancel, dispatch and finish.
<Collection("Programa")>
Public Class CardapioWebTests

    ''' <summary>
    ''' Base of the Cardápio Web stub. Its /_stub paths reset it, take the api key, add orders and
    ''' report state.
    ''' </summary>
    Private Const Base As String = "https://integracao.cardapioweb.com"

    ''' <summary>
    ''' One delivery order: a 25.90 item plus a 5.00 fee, 30.90 in cash. Opcoes, when given, become
    ''' the item's options; otherwise the options list is empty.
    ''' </summary>
    Private Shared Function Pedido(Id As String, Optional Opcoes As Object() = Nothing) As Object
        Return New With {.id = Id, .display_id = Id, .order_type = "delivery", .total = "30.90", .delivery_fee = "5.00", .additional_fee = "0",
            .customer = New With {.id = "cw" & Id, .name = "Gil Nunes", .phone = "41955554444"},
            .delivery_address = New With {.street = "Rua Cinco", .number = "50", .complement = "", .neighborhood = "Centro", .city = "Curitiba", .state = "PR", .postal_code = "80000-000"},
            .payments = {New With {.total = "30.90", .payment_type = "OFFLINE", .payment_method = "CASH"}}, .discounts = New Object() {},
            .items = {New With {.item_id = "1", .name = "X-BURGUER", .quantity = "1", .unit_price = "25.90", .total_price = "25.90", .external_code = "1", .observation = "", .options = If(Opcoes, New Object() {})}}}
    End Function

    ''' <summary>
    ''' Prepares the stub and opens the main window. It empties the stub, registers api key cw10 and
    ''' adds one order. It then opens Form1 under letter Q with TokenCardapioWeb set to that key and
    ''' the approval flag as given. After the reset, the stub's state holds only this order.
    ''' </summary>
    Private Shared Function Prepara(Aprovacao As String, Id As String, Optional Opcoes As Object() = Nothing) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.api_key = "cw10"})
        Plataformas.Stub("POST", Base & "/_stub/orders", Pedido(Id, Opcoes))
        Return Plataformas.Principal("Q"c, "TokenCardapioWeb", "cw10", "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    ''' <summary>
    ''' Status of the first order in the stub's state. Because of Prepara's reset, this is the order
    ''' under test whenever a test adds just one order.
    ''' </summary>
    Private Shared Function Status() As String
        Return CStr(Plataformas.Stub("GET", Base & "/_stub/state")("orders")(0)("status"))
    End Function

    ' The poll: orders and detail, confirm (dialog or automatic) or reject with a cancel (the ledger row,
    ' App 1, then turns C); the order is taken once.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ConfirmsOrCancels(Aprovacao As String, Aceitar As Boolean)
        ' A new id for this test's order, used as both id and display_id, so the queries find only
        ' its rows.
        Dim A = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, A)
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesCardapioWeb("")
        ' A second poll runs against the same state. The order must not be taken again, and the
        ' IFood count of 1 below checks that.
        Principal.ProcuraPedidosPendentesCardapioWeb("")

        Assert.Equal(If(Aceitar, "confirmed", "canceled"), Status)
        ' App '1' marks this platform in IFood. Situacao is T when the order is accepted and C
        ' when it is rejected.
        Assert.Equal(If(Aceitar, "T", "C"), CStr(Programa.Valor("Select Situacao From IFood Where App='1' And IdDelivery=@p0", A)))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='CardapioWeb' And NumeroPedidoDelivery=@p0", A)))
        ' There is one IFood row whether the order was accepted or rejected.
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From IFood Where IdDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' An option with no code, priced 2.00 and taken twice, adds 4.00 to its item's value.
    <Fact>
    Public Sub UncodedOptionTakenTwice_IsChargedTwice()
        Dim A = Plataformas.Novo
        ' An option with an empty external_code, quantity 2 at 2.00, under automatic approval.
        Dim Principal = Prepara("S", A, {New With {.option_id = "9", .external_code = "", .name = "BACON", .quantity = "2", .unit_price = "2.00"}})
        Principal.ProcuraPedidosPendentesCardapioWeb("")

        ' Expected 29.90: the item's 25.90 plus 2 × 2.00 = 4.00. The sum is compared to 2 decimal
        ' places, and the 5.00 fee is not part of these Moventra lines.
        Assert.Equal(29.9, CDbl(Programa.Valor("Select Sum(M.Valor) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0", A)), 2)
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", A)
        ' The order is rejected, so the poll inserts no delivery but leaves its file, named by the
        ' order id, in the CardapioWeb folder.
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesCardapioWeb("")
        ' That file is imported through "Importar Json" with CardapioWeb chosen as the platform.
        Bancada.ImportaArquivo(Principal, "CardapioWeb", Application.StartupPath & "/CardapioWeb/" & A & ".Json")

        ' IntegracaoManual S marks the delivery that came from the file.
        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='CardapioWeb' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" sends cancel with its reason and cancels the delivery in the point of sale.
    <Fact>
    Public Sub Cancel_SendsCancel()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesCardapioWeb("")
        ' Column 0 is the row's check box, and Button6 acts on the ticked rows.
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        ' Password and reason given to the prompts that the cancel asks for.
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal("canceled", Status)
        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='1' And IdDelivery=@p0", A)))
        ' The cancelled delivery (Baixa C) must carry Fase 5.
        Assert.Equal("5", CStr(Programa.Valor("Select Fase From Entrega Where NumeroPedidoDelivery=@p0 And Baixa='C'", A)))
        Principal.Dispose()
    End Sub

    ' Two deliveries cancelled in one run are both named in the summary.
    <Fact>
    Public Sub TwoCancelledInOneRun_SummaryNamesBoth()
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        ' B is added after Prepara's reset, so one poll takes both orders.
        Plataformas.Stub("POST", Base & "/_stub/orders", Pedido(B))
        Principal.ProcuraPedidosPendentesCardapioWeb("")
        ' Ticks both rows and keeps their column-8 values, the numbers the summary must name.
        Dim Numeros = {Plataformas.Linha(Principal, A, True).Cells(8).Value, Plataformas.Linha(Principal, B, True).Cells(8).Value}
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        For Each Numero In Numeros
            ' Each number has to have been shown as its own line, "Sucesso Na Entrega -
            ' CardapioWeb" plus the number and a CRLF.
            Assert.True(Programa.Viu("Sucesso Na Entrega - CardapioWeb " & CStr(Numero) & vbCrLf))
        Next
        Principal.Dispose()
    End Sub

    ' "Expedir" sends ready, "Finalizar" sends finalize.
    <Fact>
    Public Sub DispatchThenFinish_SendReadyAndFinalize()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesCardapioWeb("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        ' The first courier in the list is chosen before Expedir.
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("ready", Status)
        ' The row is ticked again for Finalizar.
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("closed", Status)
        ' After finishing, the stub reports closed and IFood holds F.
        Assert.Equal("F", CStr(Programa.Valor("Select Situacao From IFood Where App='1' And IdDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

End Class
