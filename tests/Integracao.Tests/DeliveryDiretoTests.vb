' Delivery Direto against the stand-in of stubs/platforms/DeliveryDireto.vb: polling, dispatch,
' finish and saved-file import.
<Collection("Programa")>
Public Class DeliveryDiretoTests

    Private Const Url As String = "https://deliverydireto.com.br"

    ' An order as the admin API lists it; amounts in cents.
    Private Shared Function Pedido(Id As String, Optional Tipo As String = "DELIVERY", Optional Mesa As Integer = 0) As String
        Return $"{{""id"":""{Id}"",""type"":""{Tipo}"",""table"":{{""number"":""{Mesa}""}},""notes"":"""",""isOnlinePayment"":false," &
               """address"":{""street"":""RUA D"",""number"":""40"",""neighborhood"":""CENTRO"",""city"":""SAO PAULO"",""state"":""SP"",""zipcode"":""01000000""}," &
               $"""customer"":{{""id"":""c{Id}"",""firstName"":""CLIENTE"",""lastName"":""{Id}"",""email"":""d@x.com"",""telephone"":""11966665555""}}," &
               """total"":{""deliveryFee"":{""value"":""500""},""discount"":{""value"":""0""},""requiredChange"":{""value"":""0""},""serviceFee"":{""value"":""0""},""subtotal"":{""value"":""3190""},""aw"":{""value"":""3690""}}," &
               """paymentMethod"":{""name"":""Dinheiro""},""items"":[" &
               "{""id"":""i1"",""name"":""X-BURGUER"",""amount"":""1"",""customCode"":""1"",""price"":{""value"":""2590""},""propertiesPrice"":{""value"":""0""},""total"":{""value"":""2590""}}," &
               "{""id"":""i2"",""name"":""REFRIGERANTE"",""amount"":""1"",""customCode"":""3"",""price"":{""value"":""600""},""propertiesPrice"":{""value"":""0""},""total"":{""value"":""600""}}]}"
    End Function

    ' Form1 with a store of its own (app and admin login) on the stand-in; the orders are put in for it.
    Private Shared Function Abre(Loja As String, ParamArray Pedidos() As String) As Form1
        Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""storeId"":""{Loja}"",""clientId"":""app{Loja}"",""clientSecret"":""seg{Loja}"",""username"":""adm{Loja}"",""password"":""s{Loja}""}}")
        For Each P In Pedidos
            Plataformas.Stub("POST", Url & "/_stub/orders?storeId=" & Loja, P)
        Next
        Return Integracoes.Principal("7", "XDeliveryDiretoID", Loja, "ClientIdDeliveryDireto", "app" & Loja, "ClientSecretDeliveryDireto", "seg" & Loja,
                                           "LoginDeliveryDireto", "adm" & Loja, "SenhaDeliveryDireto", "s" & Loja, "IdPedidoDeliveryDireto", 0)
    End Function

    ' The status the program sent for the order, in order.
    Private Shared Function Status(Id As String) As String
        Return String.Join(",", Plataformas.Chamadas(Url, "/orders/" & Id & "/status", True).Select(Function(C) C.Substring(C.IndexOf("""status"":""") + 10).TrimEnd("}"c, """"c)))
    End Function

    ' The poll: store and admin tokens, the waiting orders since the login date; the delivery is saved and
    ' the table order goes onto its tab, both APPROVED on the platform; the last id kept in Config.
    <Fact>
    Public Sub PollSavesDeliveryAndTableOrdersAndApprovesThem()
        Dim Id = Plataformas.Novo, Mesa = 5000 + CInt(Id) Mod 4000, IdMesa = (CLng(Id) + 1).ToString
        Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Tipo, Codloja, Comissao) Values (@p0, 'L', 0, '0', 2300, 'S')", Mesa.ToString)
        Dim Frm = Abre("dd" & Id, Pedido(Id), Pedido(IdMesa, "TABLE", Mesa))
        Try
            Programa.AceitarPedido = False
            Frm.ProcuraPedidosPendentesDeliveryDireto("", "")
            Assert.Equal(2, Plataformas.Chamadas(Url, "/token", True).Where(Function(C) C.Contains(" 200 ") And C.Contains("""appdd" & Id & """")).Count)
            Assert.Contains(Plataformas.Chamadas(Url, "/admin-api/v1/orders", True), Function(C) C.Contains("dateStart=" & Today.ToString("yyyy-MM-dd")) And C.Contains("status=WAITING"))
            Assert.Equal(36.9, CDbl(Programa.Valor("Select Total From Entrega Where NumeroPedidoDelivery=@p0", Id)))
            Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='D'", Id))
            Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Termin1 Where IdLanctoAppIntegracao=@p0 And Cartao=@p1 And Impresso='N'", IdMesa, Mesa & "   0")))
            Assert.Equal("APPROVED", Status(Id))
            Assert.Equal("APPROVED", Status(IdMesa))
            Assert.Equal(CInt(IdMesa), CInt(Programa.Valor("Select IdPedidoDeliveryDireto From Config")))
        Finally
            Integracoes.Fecha(Frm)
            Programa.Executa("Delete From Termin1 Where Mesa=@p0", Mesa)
            Programa.Executa("Delete From Cartao Where Cartao=@p0", Mesa.ToString)
        End Try
    End Sub

    ' Dispatched with a courier (IN_TRANSIT), then finished (DONE).
    <Fact>
    Public Sub DispatchAndFinishSendInTransitAndDone()
        Dim Id = Plataformas.Novo
        Dim Frm = Abre("dd" & Id, Pedido(Id))
        Try
            Frm.ProcuraPedidosPendentesDeliveryDireto("", "")
            Plataformas.Linha(Frm, Id, True)
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.Button7.PerformClick()
            Assert.Equal("E", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='D'", Id))
            Plataformas.Linha(Frm, Id, True)
            Frm.Button8.PerformClick()
            Assert.Equal("F", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='D'", Id))
            Assert.Equal("APPROVED,IN_TRANSIT,DONE", Status(Id))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' The saved PedSimplificado file, with its partner of the same name in the DeliveryDireto
    ' folder, is imported with no call to the platform.
    <Fact>
    Public Sub SavedOrderFilesAreImported()
        Dim Id = Plataformas.Novo
        Dim Pasta = IO.Path.Combine(Application.StartupPath, "DeliveryDireto")
        Dim Arquivo = IO.Path.Combine(Pasta, "PedSimplificado_" & Id & ".Json")
        IO.Directory.CreateDirectory(Pasta)
        IO.File.WriteAllText(Arquivo, Pedido(Id) & vbCrLf)
        Dim Frm = Integracoes.Principal("7")
        Try
            Bancada.ImportaArquivo(Frm, "Delivery Direto", Arquivo)
            Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra A Inner Join Entrega B On A.Id_Entrega=B.IdEntrega Where B.NumeroPedidoDelivery=@p0", Id)))
            Assert.Empty(Plataformas.Chamadas(Url, Id, True))
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
