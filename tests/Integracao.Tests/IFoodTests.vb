Imports Newtonsoft.Json.Linq

' iFood Merchant API against the stand-in of stubs/platforms/IFood.vb: polling, cancel, dispatch,
' counter pickup, courier logistics, saved-file import, disputes, the store list, interruptions and
' details, the user-code authorisation and the status sync. Each test registers its own app and
' store, leaves the store's authorisation (code and verifier) in Config as the user-code
' authorisation does, and opens Form1 with code "1".
<Collection("Programa")>
Public Class IFoodTests
    Implements IDisposable

    Private Const Host = "merchant-api.ifood.com.br"
    Private ReadOnly Loja As String = Novo(), App As String = Novo()
    Private ReadOnly Frm As Form1

    Public Sub New()
        Plataformas.Stub("POST", "https://" & Host & "/_stub/credentials", $"{{""clientId"":""{App}"",""clientSecret"":""s3"",""merchants"":[{{""id"":""{Loja}"",""name"":""LOJA TESTE""}}]}}")
        Dim Aut = Plataformas.Stub("POST", "https://" & Host & "/_stub/authorize", $"{{""clientId"":""{App}""}}")
        Programa.Executa("Insert Into Observac(Codigo,Descricao,Codloja) Select 77,'SEM CEBOLA',2300 Where Not Exists (Select 1 From Observac Where Codigo=77)")
        Frm = Principal("1", "ClientIdIFoodMerchant", App, "ClientSecretIFoodMerchant", "s3", "IdLoja1IFoodMerchant", Loja,
                        "CodigoAutorizacaoIFoodMerchant", CStr(Aut("authorizationCode")), "authorizationCodeVerifierIFoodMerchant", CStr(Aut("authorizationCodeVerifier")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fecha(Frm)
    End Sub

    Private Function Pedido(Id As String, Optional Cliente As String = Nothing, Optional Tipo As String = Nothing) As String
        Tipo = If(Tipo, """orderType"":""DELIVERY"",""delivery"":{""mode"":""DEFAULT"",""deliveryDateTime"":""" & Date.UtcNow.AddMinutes(40).ToString("s") & "Z"",""deliveryAddress"":{""formattedAddress"":""RUA A, 1"",""neighborhood"":""CENTRO"",""city"":""SAO PAULO"",""state"":""SP"",""postalCode"":""01000000""}}")
        Return "{""id"":""" & Id & """,""displayId"":""" & Left(Id, 4) & """,""salesChannel"":""IFOOD""," & Tipo & ",""merchant"":{""id"":""" & Loja & """,""name"":""LOJA TESTE""}," &
            """customer"":{""id"":""" & If(Cliente, Novo()) & """,""name"":""CLIENTE IFOOD"",""phone"":{""number"":""11 9" & Left(Id, 8) & """,""localizer"":""12345678""}}," &
            """items"":[{""externalCode"":""1"",""name"":""X-BURGUER"",""quantity"":2,""unitPrice"":25.9,""price"":51.8,""totalPrice"":51.8,""options"":[{""externalCode"":""O77"",""name"":""SEM CEBOLA"",""quantity"":1,""unitPrice"":0,""price"":0}]}]," &
            """total"":{""subTotal"":51.8,""deliveryFee"":5,""orderAmount"":56.8},""payments"":{""methods"":[{""method"":""CREDIT"",""type"":""OFFLINE"",""value"":56.8,""prepaid"":false,""card"":{""brand"":""VISA""}}]}}"
    End Function

    ' A new order put in on the platform, then one poll as Timer1_Tick makes it.
    Private Function Importa(Optional Json As String = Nothing, Optional Id As String = Nothing) As String
        Id = If(Id, Novo())
        Plataformas.Stub("POST", "https://" & Host & "/_stub/orders", If(Json, Pedido(Id)))
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Return Id
    End Function

    Private Sub Evento(Id As String, Codigo As String, Optional Metadados As String = "{}")
        Plataformas.Stub("POST", "https://" & Host & "/_stub/events", $"{{""orderId"":""{Id}"",""code"":""{Codigo}"",""metadata"":{Metadados}}}")
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
    End Sub

    Private Function Situacao(Id As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='H'", Id))
    End Function

    Private Function Chamou(Caminho As String) As Boolean
        Return Plataformas.Chamadas(Host, Caminho, True).Any(Function(C) C.Split(" "c)(2).StartsWith("20"))
    End Function

    Private Function NaoLidos(Id As String, Optional Codigo As String = "") As Integer
        Return Plataformas.Stub("GET", "https://" & Host & "/_stub/state")("events").Count(Function(E) CStr(E("orderId")) = Id And CStr(E("code")).StartsWith(Codigo) And Not CBool(E("acknowledged")))
    End Function

    ' The poll: the code and verifier left in Config are exchanged for tokens, written to Config;
    ' the store's status is read, a new order saved (Entrega, Moventra, ObsLancada, Clientes, IFood
    ' 'T'), confirmed and its event acknowledged; when the access token runs out, or iFood refuses
    ' it (401), the refresh token renews it on the next poll, which imports the new order.
    <Fact>
    Public Sub NewOrderIsSavedConfirmedAndTokenRefreshed()
        Dim Id = Importa()
        Dim IdEntrega = Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0", Id)
        Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra Where Id_Entrega=@p0 And Produto=1", IdEntrega)))
        Assert.Equal("SEM CEBOLA", Programa.Valor("Select Descricao From ObsLancada Where idmoventra In (Select IdMoventra From Moventra Where Id_Entrega=@p0)", IdEntrega))
        Assert.Equal("CLIENTE IFOOD", Programa.Valor("Select c.Nome From Clientes c Join Entrega e On e.Cliente=c.Codigo Where e.IdEntrega=@p0", IdEntrega))
        Assert.Equal("T", Situacao(Id))
        Assert.True(Chamou($"/orders/{Id}/confirm"))
        Assert.Equal(0, NaoLidos(Id, "PLC"))
        Assert.NotEqual("", CStr(Programa.Valor("Select RefreshTokenIFoodMerchant From Config")))

        Frm.XTokenIFoodMerchant.DataExpiracao = Now
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Assert.Contains(Plataformas.Chamadas(Host, "/oauth/token", True), Function(C) C.Contains(" 200 grantType=refresh_token&clientId=" & App))
        Assert.True(Frm.XTokenIFoodMerchant.DataExpiracao > Now.AddHours(1))

        Frm.XTokenIFoodMerchant.accessToken = "invalido"
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Dim Seguinte = Importa()
        Assert.Equal(2, Plataformas.Chamadas(Host, "/oauth/token", True).Where(Function(C) C.Contains(" 200 grantType=refresh_token&clientId=" & App)).Count)
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Seguinte)))
    End Sub

    ' A new order: the operator rejects it in FrmExibePedido (ledger 'R', cancellation 509),
    ' or the automatic approval accepts it with no dialog.
    <Theory>
    <InlineData(False, "R")>
    <InlineData(True, "T")>
    Public Sub OrderRejectedOrApprovedAutomatically(Automatica As Boolean, Ledger As String)
        If Automatica Then Configura("AprovacaoAutomaticaIntegracaoIFoodAPI", "S")
        Programa.AceitarPedido = False
        Dim Id = Importa()
        Assert.Equal(Ledger, Programa.Valor("Select Situacao From IFood Where IdPedidoIFood=@p0 And App='H'", Id))
        Assert.Equal(Not Automatica, Plataformas.Chamadas(Host, $"/orders/{Id}/requestCancellation", True).Any(Function(C) C.Contains("""cancellationCode"" : 509")))
        Assert.Equal(Automatica, Chamou($"/orders/{Id}/confirm"))
    End Sub

    ' The poll: an order of a customer the store blocked is rejected (code 507), not saved.
    <Fact>
    Public Sub BlockedCustomerIsRejected()
        Dim Cliente = Novo()
        Programa.Executa("Insert Into Clientes(Codigo,NOME,SITUACAO,IdClienteIFoodMerchant) Select Coalesce(Max(Codigo),0)+1,'BLOQUEADO','I',@p0 From Clientes", Cliente)
        Dim Id = Novo()
        Importa(Pedido(Id, Cliente), Id)
        Assert.Equal("R", Programa.Valor("Select Situacao From IFood Where IdPedidoIFood=@p0 And App='H'", Id))
        Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Id)))
        Assert.Contains(Plataformas.Chamadas(Host, $"/orders/{Id}/requestCancellation", True), Function(C) C.Contains("""cancellationCode"" : 507"))
    End Sub

    ' The poll: an order that fails to map (a benefit without its sponsors) is shown as not
    ' integrated and not saved; an option without an external code is kept on its item.
    <Fact>
    Public Sub OrderThatFailsToMapIsNotSaved()
        Dim Id = Novo(), Outro = Novo()
        Importa(Pedido(Id).Replace(",""payments""", ",""benefits"":[{""value"":5,""target"":""CART""}],""payments"""), Id)
        Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Id)))
        Assert.Contains(Frm.DataGridView1.Rows.Cast(Of DataGridViewRow), Function(R) CStr(R.Cells(10).Value) = Id And CStr(R.Cells(2).Value) = "Nao Integrada")

        Importa(Pedido(Outro).Replace("""externalCode"":""O77"",", ""), Outro)
        Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And M.Produto=1", Outro)))
    End Sub

    ' The poll: the platform's events move the ledger (the program's confirm already gave a CFM).
    <Theory>
    <InlineData("CFM", "D")>
    <InlineData("DSP", "E")>
    <InlineData("CON", "F")>
    <InlineData("CAN", "C")>
    Public Sub EventsMoveTheLedger(Codigo As String, Esperada As String)
        Dim Id = Importa()
        Evento(Id, Codigo)
        Assert.Equal(Esperada, Situacao(Id))
        Assert.Equal(0, NaoLidos(Id))
    End Sub

    ' The poll: CLT keeps the courier's pickup code of the order's details.
    <Fact>
    Public Sub CollectedStoresThePickupCode()
        Dim Id = Importa()
        Plataformas.Stub("POST", "https://" & Host & "/_stub/orders", Pedido(Id).Replace("""mode"":""DEFAULT""", """mode"":""DEFAULT"",""pickupCode"":""4321"""))
        Evento(Id, "CLT")
        Assert.Equal("4321", Programa.Valor("Select CodigoColeta From Entrega Where NumeroPedidoDelivery=@p0", Id))
    End Sub

    ' The poll: the customer's cancellation request, accepted in FrmExibePedido or by the automatic
    ' rule, cancels the delivery; denied, it stays.
    <Theory>
    <InlineData(True, False)>
    <InlineData(False, False)>
    <InlineData(False, True)>
    Public Sub CustomerCancellationRequest(Aceita As Boolean, Automatica As Boolean)
        Dim Id = Importa()
        If Automatica Then Configura("RejeicaoAutomaticaIntegracaoIFoodAPI", "S")
        Programa.AceitarPedido = Aceita
        Evento(Id, "CCR")
        Dim Cancela = Aceita Or Automatica
        Assert.Equal(Cancela, Chamou($"/orders/{Id}/acceptCancellation"))
        Assert.Equal(Not Cancela, Chamou($"/orders/{Id}/denyCancellation"))
        Assert.Equal(If(Cancela, "C", "N"), Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Id))
        Assert.Equal(If(Cancela, "C", "D"), Situacao(Id))
    End Sub

    ' The poll: an indoor TABLE order goes to the table's tab (Termin1), with kitchen printing; its
    ' later events are read and a delivery order after it is imported.
    <Fact>
    Public Sub TableOrderGoesToTermin1()
        Programa.Executa("Insert Into Cartao(Cartao,Situac,Sequencia,Codloja) Select @p0,'L',1,2300 Where Not Exists (Select 1 From Cartao Where Cartao=@p0)", ColocaEspaco("87", 4))
        Dim Id = Novo()
        Importa(Pedido(Id, , """orderType"":""INDOOR"",""indoor"":{""mode"":""TABLE"",""table"":""87"",""deliveryDateTime"":""" & Date.UtcNow.ToString("s") & "Z""}").Replace("""quantity"":2", """quantity"":3"), Id)
        Assert.Equal(3, CInt(Programa.Valor("Select Count(*) From Termin1 Where IdLanctoAppIntegracao=@p0 And Prod=1 And Tipo='C'", Id)))
        Assert.Equal("T", Programa.Valor("Select TipoLcto From IFood Where IdDelivery=@p0 And App='H'", Id))
        Assert.True(Chamou($"/orders/{Id}/confirm"))
        Dim Seguinte = Importa()
        Assert.Equal(0, NaoLidos(Id))
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Seguinte)))
    End Sub

    ' A dispute (HSD) opens FrmNegociacao; accept, reject and the alternative answer the
    ' platform, and so do the automatic rules, rejection first.
    <Theory>
    <InlineData("Button2", "/accept")>
    <InlineData("Button1", "/reject")>
    <InlineData("Button3", "/alternatives/alt1")>
    <InlineData("AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao", "/accept")>
    <InlineData("RejeicaoAutomaticaDaPlataformaNegociacao", "/reject")>
    Public Sub DisputeIsAnswered(Acao As String, Esperado As String)
        Dim Id = Importa(), Disputa = Novo()
        If Acao.StartsWith("Rejeicao") Then Configura("AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao", "S")
        If Not Acao.StartsWith("Button") Then Configura(Acao, "S")
        Programa.Atende = Function(F)
                              Dim N = TryCast(F, FrmNegociacao)
                              If N Is Nothing Or Not Acao.StartsWith("Button") Then Return False
                              N.BeginInvoke(Sub()
                                                If Acao = "Button3" Then N.ComboAlternatives.SelectedIndex = 0
                                                N.Controls.Find(Acao, True).OfType(Of Button).First.PerformClick()
                                            End Sub)
                              Return True
                          End Function
        Dim Alternativas = If(Acao = "Button3", ",""alternatives"":[{""id"":""alt1"",""type"":""ADDITIONAL_TIME"",""metadata"":{""allowedsAdditionalTimeInMinutes"":[""20""]}}]", "")
        Evento(Id, "HSD", $"{{""disputeId"":""{Disputa}"",""action"":""PARTIAL_CANCELLATION"",""message"":""Cliente pede desconto"",""expiresAt"":""{Date.UtcNow.AddMinutes(5):s}Z""{Alternativas}}}")
        Assert.True(Chamou($"/disputes/{Disputa}{Esperado}"))
        Assert.Equal("N", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='H'", Disputa))
    End Sub

    Private Sub Loja5()
        Frm.ComboBox1.SelectedItem = "IFoodMerchant"
        Frm.ComboBox5.SelectedItem = Loja
    End Sub

    ' After a poll (which exchanged the authorisation), "Exibir Lojas" lists the app's stores.
    <Fact>
    Public Sub StoresAreListed()
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Frm.ComboBox3.SelectedItem = "IFoodMerchant"
        Frm.Button13.PerformClick()
        Assert.Contains(Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(L) CStr(L.Cells(2).Value) = $"IdLoja: {Loja}  -  Nome Loja: LOJA TESTE")
    End Sub

    ' The store's interruptions are listed, and the one covering today deleted.
    <Fact>
    Public Sub InterruptionIsListedAndDeleted()
        Plataformas.Stub("POST", "https://" & Host & "/_stub/interruptions", $"{{""merchantId"":""{Loja}"",""id"":""int1"",""description"":""Feriado"",""start"":""{Today:s}"",""end"":""{Today.AddHours(23):s}""}}")
        Loja5()
        Frm.Button15.PerformClick()
        Assert.Contains(Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(L) CStr(L.Cells(2).Value).Contains("Id-Interrupção: int1 - Descrição: Feriado"))
        Frm.TxIdInterrupcao.Text = "int1"
        Frm.Button4.PerformClick()
        Assert.True(Programa.Viu("Interrupção=int1 - Deletada"))
        Assert.Empty(Plataformas.Stub("GET", "https://" & Host & "/_stub/state")("interruptions").Where(Function(I) CStr(I("merchantId")) = Loja))
    End Sub

    ' The store's details go to the request grid.
    <Fact>
    Public Sub StoreDetailsAreShown()
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Loja5()
        Frm.Button20.PerformClick()
        Assert.Contains(Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(L) CStr(L.Cells(2).Value).StartsWith($"Loja - IdLoja: {Loja} Detalhes: {{""id"":""{Loja}"""))
    End Sub

    ' "Gerar UserCode Manual" asks for a user code, shows it, opens the chosen browser at the
    ' verification address, takes the authorisation code the merchant approved in the portal, and
    ' writes code, verifier and tokens to Config.
    <Fact>
    Public Sub UserCodeAuthorisationWritesConfig()
        Dim Codigo = ""
        Programa.Atende = Function(F)
                              If Not (TypeOf F Is FrmSenha AndAlso F.Text.Contains("Autorização")) Then Return False
                              If Codigo = "" Then
                                  Dim UserCode = Programa.Mensagens.Last(Function(M) M.StartsWith("IFoodMerchant -  ")).Substring(17)
                                  Codigo = CStr(Plataformas.Stub("GET", "https://" & Host & "/_stub/authorize?userCode=" & UserCode)("authorizationCode"))
                              End If
                              F.BeginInvoke(Sub()
                                                DirectCast(F, FrmSenha).TxSenha.Text = Codigo
                                                DirectCast(F, FrmSenha).Button1.PerformClick()
                                            End Sub)
                              Return True
                          End Function
        Dim Navegador = IO.Path.Combine(IO.Path.GetTempPath, "browser-standin.log")
        IO.File.Delete(Navegador)
        XRGoogleChrome = True
        Frm.ComboBox1.SelectedItem = "IFoodMerchant"
        Frm.Button16.PerformClick()
        XRGoogleChrome = False
        Assert.True(Programa.Viu("Operação Efetuada Com Sucesso"))
        Assert.Equal("https://merchant-api.ifood.com.br/_stub/authorize?userCode=" & Programa.Mensagens.Last(Function(M) M.StartsWith("IFoodMerchant -  ")).Substring(17), IO.File.ReadAllText(Navegador).Trim)
        Assert.Equal(Codigo, Programa.Valor("Select CodigoAutorizacaoIFoodMerchant From Config"))
        Assert.Equal(Frm.XTokenIFoodMerchant.accessToken, Programa.Valor("Select AccessTokenIFoodMerchant From Config"))
        Assert.Contains(Plataformas.Chamadas(Host, "/oauth/userCode", True), Function(C) C.EndsWith("clientId=" & App & "&undefined="))
    End Sub

    ' "Cancelar" asks the permission password and a reason, then requests the cancellation.
    <Fact>
    Public Sub CancelRequestsCancellation()
        Dim Id = Importa()
        Programa.Senha = "123"
        Programa.Atende = Function(F) Responde(F, "Cliente desistiu do pedido")
        Plataformas.Linha(Frm, Id, True)
        Frm.Button6.PerformClick()
        Assert.Contains(Plataformas.Chamadas(Host, $"/orders/{Id}/requestCancellation", True), Function(C) C.Contains("""reason"" : ""Cliente desistiu do pedido"""))
        Assert.Equal("C", Situacao(Id))
        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Id))
    End Sub

    ' "Expedir" a confirmed order with a courier: dispatch on iFood, courier in Entrega, and
    ' with CFe ticked the pending SAT row for the fiscal service.
    <Fact>
    Public Sub DispatchWithCourierAndSat()
        Dim Id = Importa()
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Programa.Executa("Update Empresa Set Marca='SAT'")
        Try
            Plataformas.Linha(Frm, Id, True)
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.CheckCFe.Checked = True
            Frm.Button7.PerformClick()
        Finally
            Programa.Executa("Update Empresa Set Marca=''")
        End Try
        Assert.True(Chamou($"/orders/{Id}/dispatch"))
        Assert.Equal("E", Situacao(Id))
        Dim IdEntrega = Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0 And Expedido='S' And Entregador=2", Id)
        Assert.Equal("X", Programa.Valor("Select StatusEnvio From SAT Where IdEntrega=@p0", IdEntrega))
    End Sub

    ' "Retirar" a confirmed counter pickup tells iFood it is ready to be picked up.
    <Fact>
    Public Sub PickupIsReady()
        Dim Id = Novo()
        Importa(Pedido(Id).Replace("""mode"":""DEFAULT""", """mode"":""TAKEOUT"""), Id)
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Plataformas.Linha(Frm, Id, True)
        Frm.Button19.PerformClick()
        Assert.True(Chamou($"/orders/{Id}/readyToPickup"))
        Assert.Equal("E", Situacao(Id))
    End Sub

    ' "Requisitar Logística" on a confirmed order: readyToPickup and a ledger 'L' row.
    <Fact>
    Public Sub LogisticsIsRequested()
        Dim Id = Importa()
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Plataformas.Linha(Frm, Id, True)
        Frm.Button10.PerformClick()
        Assert.True(Chamou($"/orders/{Id}/readyToPickup"))
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From IFood Where App='H' And Situacao='L' And NumEntrega=(Select Numero From Entrega Where NumeroPedidoDelivery=@p0)", Id)))
    End Sub

    ' Status sync: an order cancelled or dispatched in the POS is cancelled or dispatched on iFood.
    <Theory>
    <InlineData("Baixa='C'", "/requestCancellation", "C")>
    <InlineData("Expedido='S'", "/dispatch", "E")>
    Public Sub PosStateReachesIFood(Mudanca As String, Esperado As String, Ledger As String)
        Dim Id = Importa()
        Frm.ProcuraPedidosPendentesIFoodMerchant("")
        Programa.Executa("Update Entrega Set " & Mudanca & " Where NumeroPedidoDelivery=@p0", Id)
        Frm.ProcuraEntregasParaCancelarExpedirFinalizar()
        Assert.True(Chamou($"/orders/{Id}{Esperado}"))
        Assert.Equal(Ledger, Situacao(Id))
    End Sub

    ' "Importar Json" (super-restricted password, a saved order file) saves the order with no
    ' platform call.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        Dim Id = Novo(), Arquivo = IO.Path.Combine(IO.Path.GetTempPath, Id & ".Json")
        IO.File.WriteAllText(Arquivo, Pedido(Id).Replace("""salesChannel""", """createdAt"":""" & Date.UtcNow.ToString("s") & "Z"",""preparationStartDateTime"":""" & Date.UtcNow.ToString("s") & "Z"",""salesChannel"""))
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Programa.Atende = Function(F) Responde(F, "", Arquivo)
        Frm.ComboBox1.SelectedItem = "IFoodMerchant"
        Frm.Button9.PerformClick()
        IO.File.Delete(Arquivo)
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Id)))
        Assert.Empty(Plataformas.Chamadas(Host, Id, True))
    End Sub

    ' Timer1_Tick polls one platform a tick, in the order of FonteDeIntegracao: iFood, then Wabiz.
    <Fact>
    Public Sub Timer1_TickPollsEachSetPlatformInTurn()
        Dim Conta = Novo()
        Plataformas.Stub("POST", "https://delivery.wabiz.com.br/_stub/credentials", $"{{""username"":""{Conta}"",""password"":""pw""}}")
        Configura("EmailLoginWabiz", Conta, "SenhaLoginWabiz", "pw")
        FonteDeIntegracao = "1   5" & Space(21)
        Dim Ifood = Plataformas.Chamadas(Host, "events:polling", True).Count, Wabiz = Plataformas.Chamadas("delivery.wabiz.com.br", "orders/pending", True).Count
        Tique(Frm)
        Assert.Equal(Ifood + 1, Plataformas.Chamadas(Host, "events:polling", True).Count)
        Assert.Equal(Wabiz, Plataformas.Chamadas("delivery.wabiz.com.br", "orders/pending", True).Count)
        Tique(Frm)
        Assert.Equal(Ifood + 1, Plataformas.Chamadas(Host, "events:polling", True).Count)
        Assert.Equal(Wabiz + 1, Plataformas.Chamadas("delivery.wabiz.com.br", "orders/pending", True).Count)
    End Sub

End Class
