Imports Newtonsoft.Json.Linq

' Wabiz (polling, cancel, dispatch, counter pickup, finish, saved-file import and status sync)
' against the stand-in of stubs/platforms/Wabiz.vb: each test registers its own account and opens
' Form1 with code "5".
<Collection("Programa")>
Public Class WabizTests
    Implements IDisposable

    Private Const Host = "delivery.wabiz.com.br"
    Private ReadOnly Conta As String = Novo()
    Private ReadOnly Frm As Form1

    Public Sub New()
        Plataformas.Stub("POST", "https://" & Host & "/_stub/credentials", $"{{""username"":""{Conta}"",""password"":""pw""}}")
        Frm = Principal("5", "EmailLoginWabiz", Conta, "SenhaLoginWabiz", "pw")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fecha(Frm)
    End Sub

    Private Shared Function Pedido(Numero As Integer, Optional Servico As String = "delivery") As String
        Return "{""orderNumber"":" & Numero & ",""internalKey"":""k" & Numero & """,""status"":""1"",""dateTime"":""" & Now.ToString("s") & """,""obs"":"""",""total"":""54.90"",""discounts"":""0""," &
            """customer"":{""name"":""CLIENTE WABIZ"",""email"":""c" & Numero & "@exemplo.com"",""phoneCode"":""11"",""phoneNumber"":""9" & Numero & """,""document"":""""}," &
            """items"":[{""products"":[{""pos"":""1"",""qty"":""1"",""price"":""49.90"",""unity"":""UN"",""parts"":[{""name"":""PIZZA MUSSARELA"",""price"":""49.90"",""externalCode"":""2"",""obs"":""sem azeitona""}]}]}]," &
            """service"":{""type"":""" & Servico & """,""delivery"":{""address"":""RUA B"",""number"":""10"",""city"":""SAO PAULO"",""region"":""CENTRO"",""state"":""SP"",""postalCode"":""01000-000"",""tax"":""5.00"",""payment"":{""externalCode"":""CASH"",""type"":""1"",""value"":""54.90""}}}}"
    End Function

    ' A new order put in on the platform, then one poll as Timer1_Tick makes it.
    Private Function Importa(Optional Servico As String = "delivery") As String
        Dim Numero = New Random().Next(100000000, 999999999)
        Plataformas.Stub("POST", "https://" & Host & "/_stub/orders?account=" & Conta, Pedido(Numero, Servico))
        Frm.ProcuraPedidosPendentesWabiz("")
        Return Numero.ToString
    End Function

    ' The newOrderStatus values the program posted for the order, in order.
    Private Function Estados(Numero As String) As String
        Dim Ordem = Plataformas.Stub("GET", "https://" & Host & "/_stub/state")("orders").Where(Function(O) CStr(O("orderNumber")) = Numero).Single
        Return String.Join(",", Ordem("statusCalls").Select(Function(C) CStr(C("newOrderStatus"))))
    End Function

    Private Function Situacao(Numero As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='W'", Numero))
    End Function

    Private Function Baixa(Numero As String) As String
        Return CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Numero))
    End Function

    ' The poll: a new order is accepted in FrmExibePedido or by the automatic approval
    ' (saved, status 2, ledger 'T', no longer pending), or rejected (ledger 'R', status 7).
    <Theory>
    <InlineData(True, False, "2", "T")>
    <InlineData(False, False, "7", "R")>
    <InlineData(False, True, "2", "T")>
    Public Sub NewOrderIsAcceptedOrRejected(Aceita As Boolean, Automatica As Boolean, Estado As String, Ledger As String)
        If Automatica Then Configura("AprovacaoAutomaticaIntegracaoIFoodAPI", "S")
        Programa.AceitarPedido = Aceita
        Dim Numero = Importa()
        Assert.Equal(Estado, Estados(Numero))
        Assert.Equal(Ledger, Situacao(Numero))
        Assert.Equal(If(Aceita Or Automatica, 1, 0), CInt(Programa.Valor("Select Count(*) From Moventra m Join Entrega e On m.Id_Entrega=e.IdEntrega Where e.NumeroPedidoDelivery=@p0 And m.Produto=2", Numero)))
        Frm.ProcuraPedidosPendentesWabiz("")
        Assert.Equal(Estado, Estados(Numero))
    End Sub

    ' In one tick: an order cancelled on the platform is cancelled in the POS,
    ' and by the tick's status sync in the ledger; a new order listed after it is still taken.
    <Fact>
    Public Sub OrderCancelledOnThePlatformIsCancelled()
        Dim Numero = Importa(), Outro = New Random().Next(100000000, 999999999)
        Plataformas.Stub("POST", "https://" & Host & $"/_stub/orders/{Numero}/status", "{""status"":""7""}")
        Plataformas.Stub("POST", "https://" & Host & "/_stub/orders?account=" & Conta, Pedido(Outro))
        Tique(Frm)
        Assert.Equal("C", Baixa(Numero))
        Assert.Equal("C", Situacao(Numero))
        Assert.Equal("2", Estados(Outro.ToString))
    End Sub

    ' "Cancelar" (permission password and reason) posts status 7.
    <Fact>
    Public Sub CancelPostsStatus7()
        Dim Numero = Importa()
        Programa.Senha = "123"
        Programa.Atende = Function(F) Responde(F, "Cliente desistiu do pedido")
        Plataformas.Linha(Frm, Numero, True)
        Frm.Button6.PerformClick()
        Assert.Equal("2,7", Estados(Numero))
        Assert.Equal("C", Situacao(Numero))
        Assert.Equal("C", Baixa(Numero))
    End Sub

    ' "Expedir" with a courier posts status 5 (and with CFe ticked leaves the pending
    ' NFCe row); "Finalizar" then posts status 6.
    <Fact>
    Public Sub DispatchThenFinish()
        Dim Numero = Importa()
        Programa.Executa("Update Empresa Set NFCe='S'")
        Try
            Plataformas.Linha(Frm, Numero, True)
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.CheckCFe.Checked = True
            Frm.Button7.PerformClick()
        Finally
            Programa.Executa("Update Empresa Set NFCe='N'")
        End Try
        Assert.Equal("E", Situacao(Numero))
        Assert.Equal("X", Programa.Valor("Select StatusEnvio From NFCe Where IdEntrega=(Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0 And Expedido='S')", Numero))
        Plataformas.Linha(Frm, Numero, True)
        Frm.Button8.PerformClick()
        Assert.Equal("2,5,6", Estados(Numero))
        Assert.Equal("F", Situacao(Numero))
    End Sub

    ' "Retirar" a pickup order posts status 5.
    <Fact>
    Public Sub PickupIsCollected()
        Dim Numero = Importa("pickup")
        Plataformas.Linha(Frm, Numero, True)
        Frm.Button19.PerformClick()
        Assert.Equal("2,5", Estados(Numero))
        Assert.Equal("E", Situacao(Numero))
    End Sub

    ' Status sync: an order cancelled, started in the kitchen (Moventra.WinVideo), dispatched or finished
    ' in the POS gets the matching status on Wabiz.
    <Theory>
    <InlineData("Update Entrega Set Baixa='C' Where NumeroPedidoDelivery=@p0", "2,7", "C")>
    <InlineData("Update Moventra Set WinVideo='S' Where Id_Entrega=(Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0)", "2,3", "P")>
    <InlineData("Update Entrega Set Expedido='S' Where NumeroPedidoDelivery=@p0", "2,5", "E")>
    <InlineData("Update Entrega Set Baixa='P' Where NumeroPedidoDelivery=@p0", "2,5,6", "F")>
    Public Sub PosStateReachesWabiz(Mudanca As String, Esperado As String, Ledger As String)
        Dim Numero = Importa()
        Programa.Executa(Mudanca, Numero)
        Frm.ProcuraEntregasParaCancelarExpedirFinalizar()
        Frm.ProcuraEntregasParaCancelarExpedirFinalizar()
        Assert.Equal(Esperado, Estados(Numero))
        Assert.Equal(Ledger, Situacao(Numero))
    End Sub

    ' "Importar Json" (super-restricted password, a saved order list) saves the order with no
    ' platform call.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        Dim Numero = New Random().Next(100000000, 999999999), Arquivo = IO.Path.Combine(IO.Path.GetTempPath, Numero & ".Json")
        IO.File.WriteAllText(Arquivo, "[" & Pedido(Numero) & "]")
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Programa.Atende = Function(F) Responde(F, "", Arquivo)
        Frm.ComboBox1.SelectedItem = "Wabiz"
        Frm.Button9.PerformClick()
        IO.File.Delete(Arquivo)
        Assert.Equal("N", Baixa(Numero.ToString))
        Assert.Empty(Plataformas.Chamadas(Host, "orders/status", True).Where(Function(C) C.Contains("k" & Numero)))
    End Sub

End Class
