' Meu Cardápio (polling, saved-file import, cancel, dispatch, finish, status sync and store
' registration) on its stand-in (stubs/platforms/MeuCardapio.vb), Config.UrlMeuCardapio pointed at
' it, behind the licence check.
<Collection("Programa")>
Public Class MeuCardapioTests

    Private Const Base As String = "http://meucardapio.stand-in"
    ''' <summary>
    ''' The table used for the table orders. Its card and Termin1 rows are recreated by each
    ''' Prepara.
    ''' </summary>
    Private Const Mesa As Integer = 9101

    Private Shared Function Pedido(Codigo As String, Optional NaMesa As Boolean = False) As Object
        Return New With {.codigo = Codigo, .horario = Now.ToString("yyyy-MM-dd HH:mm:ss"), .status = "novo",
            .cliente = New With {.id = "mc" & Codigo, .nome = "Caio Dias", .cpf = "", .telefone = "11988887777"},
            .endereco = New With {.logradouro = "Rua Dois", .numero = "20", .bairro = "Centro", .complemento = "", .descricao = "Casa", .cep = "01000-000",
                .localizacao = "", .cidade = New With {.nome = "São Paulo"}, .estado = New With {.sigla = "SP"}},
            .itens = {New With {.id = "1", .nome = "X-BURGUER", .qtde = "1", .valor = "25.90", .total = "25.90", .codigoPDV = "1", .observacao = ""}},
            .pagamentos = {New With {.id = "1", .formaDePagamento = "Dinheiro", .trocoPara = "0", .levarTroco = "false", .valor = "30.90"}},
            .subvalor = "25.90", .desconto = "0", .taxaEntrega = "5.00", .total = "30.90", .formaDeEntrega = "entrega", .retirar = "false",
            .foiPagoOnline = "false", .mesa = If(NaMesa, New With {.nome = Mesa.ToString}, Nothing)}
    End Function

    ' The stand-in with a client, the table's card open in the point of sale, the window set up.
    Friend Shared Function Prepara(Aprovacao As String, ParamArray Pedidos() As Object) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.client_id = "mc10", .client_secret = "seg10"})
        ' Posts the orders only when some are given; LinkStore calls Prepara with none.
        If Pedidos.Length > 0 Then Plataformas.Stub("POST", Base & "/_stub/orders", Pedidos)
        Programa.Executa("Delete From Cartao Where Cartao=@p0", ColocaEspaco(Mesa.ToString, 4))
        Programa.Executa("Delete From Termin1 Where Mesa=@p0", Mesa)
        ' An open card for the table, so a table order has a tab to land on in Termin1.
        Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Codloja, Comissao, Conta, Item) Values (@p0, 'U', 1, 2300, 'S', '', 10)", ColocaEspaco(Mesa.ToString, 4))
        ' NumeroUltimoPedidoMeuCardapio starts at 0, so the poll lists from the beginning.
        ' Aprovacao sets AprovacaoAutomaticaIntegracaoIFoodAPI.
        Return Plataformas.Principal("M"c, "client_idMeuCardapio", "mc10", "client_secretMeuCardapio", "seg10", "UrlMeuCardapio", Base,
                                     "NumeroUltimoPedidoMeuCardapio", 0, "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    Private Shared Function Status(Codigo As String) As String
        Return CStr(Plataformas.Stub("GET", Base & "/_stub/state")("orders").Single(Function(O) CStr(O("codigo")) = Codigo)("status"))
    End Function

    ' The poll: token, the latest orders from NumeroUltimoPedidoMeuCardapio (kept in Config), detail, a
    ' delivery into Entrega and a table's order into Termin1, emPreparacao sent; or both rejected
    ' (cancelado sent, and the ledger row turns C).
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsDeliveryAndTableOrders(Aprovacao As String, Aceitar As Boolean)
        ' D is the delivery and T the table order. T comes second and is expected to become the
        ' last order number kept in Config.
        Dim D = Plataformas.Novo, T = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, Pedido(D), Pedido(T, True))
        ' Programa.AceitarPedido answers the accept prompt. With False both orders are rejected.
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesMeuCardapio("")

        ' After the poll, Config keeps the number of the last order read, here T.
        Assert.Equal(CInt(T), CInt(Programa.Valor("Select NumeroUltimoPedidoMeuCardapio From Config")))
        ' With the stored number at 0, the listing path ends in 1.
        Assert.Contains("GET /api/v1/liste/ultimos/1", Plataformas.Chamadas(Base))
        ' The ledger row (App 'J') turns T when accepted and C when rejected. The next two asserts
        ' show that a rejected order writes nothing to Entrega or Termin1.
        Assert.Equal(If(Aceitar, "T", "C"), CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='Meu Cardapio' And NumeroPedidoDelivery=@p0", D)))
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Termin1 Where IdLanctoAppIntegracao=@p0 And Prod=1 And Tipo='C'", T)))
        Assert.Equal(If(Aceitar, "emPreparacao", "cancelado"), Status(D))
        Assert.Equal(If(Aceitar, "emPreparacao", "cancelado"), Status(T))
        Principal.Dispose()
    End Sub

    ' The poll: an item of quantity 2 whose product comes as a sub-item (produto) gives one line of
    ' quantity 1 per unit.
    <Fact>
    Public Sub Polling_ProductSubItemGivesOneLinePerUnit()
        Dim D = Plataformas.Novo
        ' The item carries an empty codigoPDV and the product code only inside produto. Worked
        ' number: qtde 2, total 51.80, plus delivery 5.00 gives 56.80.
        Dim Principal = Prepara("S", New With {.codigo = D, .horario = Now.ToString("yyyy-MM-dd HH:mm:ss"), .status = "novo",
            .cliente = New With {.id = "mc" & D, .nome = "Caio Dias", .cpf = "", .telefone = "11988887777"},
            .endereco = New With {.logradouro = "Rua Dois", .numero = "20", .bairro = "Centro", .complemento = "", .descricao = "Casa", .cep = "01000-000",
                .localizacao = "", .cidade = New With {.nome = "São Paulo"}, .estado = New With {.sigla = "SP"}},
            .itens = {New With {.id = "1", .nome = "X-BURGUER", .qtde = "2", .valor = "25.90", .total = "51.80", .codigoPDV = "", .observacao = "",
                .produto = New With {.id = "1", .nome = "X-BURGUER", .preco = "25.90", .tipo = "normal", .codigoPdv = "1"}}},
            .pagamentos = {New With {.id = "1", .formaDePagamento = "Dinheiro", .trocoPara = "0", .levarTroco = "false", .valor = "56.80"}},
            .subvalor = "51.80", .desconto = "0", .taxaEntrega = "5.00", .total = "56.80", .formaDeEntrega = "entrega", .retirar = "false", .foiPagoOnline = "false"})
        Principal.ProcuraPedidosPendentesMeuCardapio("")

        Dim Linhas = "From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And M.Produto=1"
        ' Two lines with quantities summing to 2 means one line of quantity 1 per unit, not a
        ' single line of 2.
        Assert.Equal(2, CInt(Programa.Valor("Select Count(*) " & Linhas, D)))
        Assert.Equal(2, CInt(Programa.Valor("Select Sum(M.Quant) " & Linhas, D)))
        Principal.Dispose()
    End Sub

    ' The poll: the last order listed again, cancelled on the platform, is cancelled in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        ' The first poll imports D and keeps it as the last order number.
        Principal.ProcuraPedidosPendentesMeuCardapio("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & D & "/status", New With {.status = "cancelado"})
        Principal.ProcuraPedidosPendentesMeuCardapio("")

        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        ' Entrega.Baixa is set to C as well, so the cancel reaches both the ledger row and the
        ' delivery.
        Assert.Equal("C", CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("N", Pedido(D))
        ' Rejecting the order leaves it only as the JSON file the poll saved under
        ' StartupPath/MeuCardapio, named by its codigo.
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesMeuCardapio("")
        Bancada.ImportaArquivo(Principal, "Meu Cardapio", Application.StartupPath & "/MeuCardapio/" & D & ".Json")

        ' IntegracaoManual 'S' marks the delivery as imported from the file.
        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='Meu Cardapio' And NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason sends status cancelado.
    <Fact>
    Public Sub Cancel_SendsCancelado()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesMeuCardapio("")
        ' Ticks the order's row, since Button6 works on the ticked rows.
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        ' Senha is the operator's password (the seed's "123") and Resposta the reason given to the
        ' prompt.
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal("cancelado", Status(D))
        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        Assert.Equal("C", CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends pronto and saiuParaEntrega, "Finalizar" sends entregue.
    <Fact>
    Public Sub DispatchThenFinish_SendTheirStatuses()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesMeuCardapio("")
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        ' The first courier in the list is chosen before Button7 dispatches.
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        ' The row is ticked again before Button8 finishes the order.
        Plataformas.Linha(Principal, D).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        ' The full status history in order: emPreparacao from the poll, pronto and saiuParaEntrega
        ' from Button7, entregue from Button8. orders(0) is D, the only order.
        Assert.Equal({"emPreparacao", "pronto", "saiuParaEntrega", "entregue"},
                     Plataformas.Stub("GET", Base & "/_stub/state")("orders")(0)("statusCalls").Select(Function(S) CStr(S)).ToArray)
        Principal.Dispose()
    End Sub

    ' Shared by every platform: an order cancelled in the point of sale is cancelled on the
    ' platform by the status sync that follows each poll.
    <Fact>
    Public Sub StatusSync_SendsTheCancelMadeInThePointOfSale()
        Dim D = Plataformas.Novo
        Dim Principal = Prepara("S", Pedido(D))
        Principal.ProcuraPedidosPendentesMeuCardapio("")
        ' Cancels only in the database, as the point of sale does. The platform is told by the
        ' sync alone.
        Programa.Executa("Update Entrega Set Baixa='C' Where NumeroPedidoDelivery=@p0", D)
        ' The sync reads Entrega.Baixa, sends cancelado and turns the ledger row to C.
        Principal.ProcuraEntregasParaCancelarExpedirFinalizar()

        Assert.Equal("cancelado", Status(D))
        Assert.Equal("C", CStr(Programa.Valor("Select Situacao From IFood Where App='J' And IdDelivery=@p0", D)))
        Principal.Dispose()
    End Sub

    ' "Vincular/Gerar Token" registers the store and keeps the client id and secret in Config.
    <Fact>
    Public Sub LinkStore_KeepsTheNewCredentialsInConfig()
        Dim Principal = Prepara("S")
        Principal.ComboBox4.Text = "Meu Cardapio"
        Programa.Senha = "Loja10"
        Principal.Button14.PerformClick()

        Assert.Equal("mc_Loja10", CStr(Programa.Valor("Select client_idMeuCardapio From Config")))
        Assert.True(Programa.Viu("Operação Efetuada Com sucesso"))
        Dim Secreto = CStr(Programa.Valor("Select client_secretMeuCardapio From Config"))
        ' Proves the stored secret is the one issued: the token endpoint returns an access_token
        ' for that client id and secret.
        Assert.NotNull(Plataformas.Stub("POST", Base & "/api/token/", "client_id=mc_Loja10&client_secret=" & Secreto & "&grant_type=client_credentials")("access_token"))
        Principal.Dispose()
    End Sub

End Class
