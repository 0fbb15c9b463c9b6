' PedZap on its stand-in (stubs/platforms/PedZap.vb), behind the licence check: polling, saved-file
' import, cancel, dispatch and finish.
<Collection("Programa")>
Public Class PedZapTests

    Private Const Base As String = "https://www.deeliv.app"

    Private Shared Function Pedido(Id As String) As Object
        Return New With {.ped_id = Id, .ped_tipo = "ENT", .ped_endereco = "Rua Sete", .ped_numero = "70", .ped_bairro = "Centro", .ped_cidade = "São Paulo",
            .ped_estado = "SP", .ped_cep = "01000-000", .ped_formapagamento = "Dinheiro", .ped_trocopara = "0", .ped_custoentrega = "5.00", .ped_desconto = "0",
            .ped_observacoes = "", .ped_agendamento = False, .ped_cupomfiscal = False, .ped_datacadastral = Now.ToString("yyyy-MM-dd HH:mm:ss"), .cli_id = "pd" & Id,
            .cliente = New With {.cli_nome = "Noé Cruz", .cli_telefone = "11933332222"}, .entregador = New String() {},
            .pedidos_itens = {New With {.ite_id = "1", .ite_codigo = "1", .ite_sku = "1", .ite_titulo = "X-BURGUER", .ite_preco = "25.90", .ite_quantidade = "1", .perguntas = New Object() {}}}}
    End Function

    Private Shared Function Prepara(Aprovacao As String, ParamArray Ids() As String) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.token = "pd-token"})
        For Each Id In Ids
            Plataformas.Stub("POST", Base & "/_stub/orders", Pedido(Id))
        Next
        Return Plataformas.Principal("H"c, "PedZapToken", "pd-token", "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    Private Shared Function Chamadas(Id As String) As String()
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders").Single(Function(O) CStr(O("ped_id")) = Id)("statusCalls").Select(Function(C) CStr(C)).ToArray
    End Function

    ' The poll: the pending list, each order in full, answered ACE (dialog or automatic) or REJ; an
    ' order answered is no longer pending.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_AcceptsOrRejectsOrders(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Dim Principal = Prepara(Aprovacao, A, B)
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesPedZap("")
        Principal.ProcuraPedidosPendentesPedZap("")

        For Each Id In {A, B}
            Assert.Equal(If(Aceitar, "T", "R"), Entregas.Situacao("L", Id))
            Assert.Equal(If(Aceitar, "N 1", " 0"), Entregas.Estado(Id))
            Assert.Equal({If(Aceitar, "POST ACE", "POST REJ")}, Chamadas(Id))
        Next
        Assert.Equal(2, Plataformas.Chamadas(Base, "/pedido_completo/").Count)
        Principal.Dispose()
    End Sub

    ' The poll: an order the customer gave up (DES) is cancelled in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatform_IsCancelledInTheDatabase()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPedZap("")
        Plataformas.Stub("POST", Base & "/_stub/orders/" & A & "/status", New With {.ped_status = "DES"})
        Principal.ProcuraPedidosPendentesPedZap("")

        Assert.Equal("C", Entregas.Situacao("L", A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' An item sent without questions is stored as its line.
    <Fact>
    Public Sub ItemWithoutQuestions_IsStored()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S")
        Dim P = JObject.FromObject(Pedido(A))
        CType(P("pedidos_itens")(0), JObject).Remove("perguntas")
        Plataformas.Stub("POST", Base & "/_stub/orders", P)
        Principal.ProcuraPedidosPendentesPedZap("")

        Assert.Equal("N 1", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' An item with no product of its own keeps its price beside a priced answer that does not make
    ' up that price (a base of 15.00 and an add-on of 3.00 give 18.00).
    <Fact>
    Public Sub ItemWithoutProduct_KeepsItsPriceBesideItsPricedAnswer()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S")
        Dim P = JObject.FromObject(Pedido(A))
        P("pedidos_itens") = JArray.Parse("[{'ite_id':'1','ite_codigo':'','ite_sku':'','ite_titulo':'ACAI 500 ML','ite_preco':'15.00','ite_quantidade':'1'," &
                                          "'perguntas':[{'per_mediaponderada':true,'respostas':[{'res_sku':'1','res_titulo':'ADICIONAL','res_preco':'3.00'}]}]}]")
        Plataformas.Stub("POST", Base & "/_stub/orders", P)
        Principal.ProcuraPedidosPendentesPedZap("")

        Assert.Equal(18D, CDec(Programa.Valor("Select Sum(M.Valor) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' The order file the poll saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("N", A)
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesPedZap("")
        Bancada.ImportaArquivo(Principal, "PedZap", Application.StartupPath & "/PedZap/" & A & ".Json")

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='PedZap' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason sends REJ.
    <Fact>
    Public Sub Cancel_SendsRej()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPedZap("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal({"POST ACE", "PUT REJ"}, Chamadas(A))
        Assert.Equal("C", Entregas.Situacao("L", A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends PRE, "Finalizar" sends LOC then ENT.
    <Fact>
    Public Sub DispatchThenFinish_SendTheirStatuses()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Principal.ProcuraPedidosPendentesPedZap("")
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", Entregas.Situacao("L", A))
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", Entregas.Situacao("L", A))
        Assert.Equal({"POST ACE", "PUT PRE", "PUT LOC", "PUT ENT"}, Chamadas(A))
        Principal.Dispose()
    End Sub

End Class
