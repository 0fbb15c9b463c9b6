Imports Newtonsoft.Json.Linq

' Melrelio (polling, dispatch and saved-file import) against the stand-in of stubs/platforms/Melrelio.vb.
<Collection("Programa")>
Public Class MelrelioTests

    Private Const Url As String = "https://api.melrelio.app"

    Private Shared Function Pedido(Id As String, Criado As Date) As String
        Return $"{{""_id"":""{Id}"",""sequential"":""{Id}"",""delivery"":true,""created_at"":""{Criado:yyyy-MM-dd}T12:00:00.000Z"",""date"":""{Today:yyyy-MM-dd}T12:00:00.000Z""," &
               $"""user"":{{""_id"":""u{Id}"",""name"":""CLIENTE {Id}"",""email"":""m@x.com"",""phone"":""11977776666""}}," &
               """address"":{""address"":""RUA C"",""number"":""30"",""district"":""CENTRO"",""city"":""SAO PAULO"",""state"":""SP"",""zip"":""01000000""}," &
               """payment"":{""name"":""Dinheiro"",""cod"":""DIN""},""discount"":""0"",""subtotal"":""31.90"",""deliveryTax"":""5.00"",""total"":""36.90"",""change"":""0""," &
               """products"":[{""id"":""p1"",""name"":""X-BURGUER"",""quantity"":""1"",""total"":""25.90"",""externalVendorCode"":""1""}," &
               "{""id"":""p2"",""name"":""REFRIGERANTE"",""quantity"":""1"",""total"":""6.00"",""externalVendorCode"":""3""}]}"
    End Function

    ' Form1 with a user of its own network on the stand-in; the orders are put in for it.
    Private Shared Function Abre(Net As String, ParamArray Pedidos() As String) As Form1
        Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""email"":""op{Net}@loja.com"",""password"":""s{Net}"",""network"":""net{Net}""}}")
        For Each P In Pedidos
            Plataformas.Stub("POST", Url & "/_stub/orders", P.Replace("""_id""", $"""network"":""net{Net}"",""_id"""))
        Next
        Return Integracoes.Principal("4", "MelrelioEmail", $"op{Net}@loja.com", "MelrelioSenha", "s" & Net, "MelrelioNetwork", "net" & Net)
    End Function

    Private Shared Function Situacao(Id As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='A'", Id))
    End Function

    ' The order's statuses on the platform, as the stand-in keeps them.
    Private Shared Function Etapas(Id As String) As String
        Return String.Join(",", CType(CType(Plataformas.Stub("GET", Url & "/_stub/state"), JObject)("orders"), JArray).Where(Function(O) CStr(O("_id")) = Id).Single()("status").Select(Function(E) CStr(E)))
    End Function

    ' The poll: login, the day's pending orders saved with no dialog and moved to the next status; an
    ' order made before the search date is rejected and not saved.
    <Fact>
    Public Sub PollSavesTodaysOrdersAndRejectsOlderOnes()
        Dim Id = Plataformas.Novo, Velho = "v" & Id
        Dim Frm = Abre(Id, Pedido(Id, Today), Pedido(Velho, Today.AddDays(-1)))
        Try
            Programa.AceitarPedido = False
            Frm.ProcuraPedidosPendentesMelrelio("")
            Assert.Contains(Plataformas.Chamadas(Url, "/v1/order/pending", True), Function(C) C.Contains(Today.ToString("yyyy-MM-dd")) And C.Contains(Today.AddDays(1).ToString("yyyy-MM-dd")) And C.Contains(" 200 "))
            Assert.Equal("T", Situacao(Id))
            Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra A Inner Join Entrega B On A.Id_Entrega=B.IdEntrega Where B.NumeroPedidoDelivery=@p0", Id)))
            Assert.Equal("Realizado,Em Preparo", Etapas(Id))
            Assert.Equal("R", Situacao(Velho))
            Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Velho)))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' Dispatched with a courier: a new login and the next-status call.
    <Fact>
    Public Sub DispatchMovesTheOrderToItsNextStatus()
        Dim Id = Plataformas.Novo
        Dim Frm = Abre(Id, Pedido(Id, Today))
        Try
            Frm.ProcuraPedidosPendentesMelrelio("")
            Plataformas.Linha(Frm, Id, True)
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.Button7.PerformClick()
            Assert.Equal("E", Situacao(Id))
            Assert.Equal("Realizado,Em Preparo,Saiu para Entrega", Etapas(Id))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' A weighed product (quantity 2.5, total 25.00) is stored at its unit price: value × quantity
    ' gives the total.
    <Fact>
    Public Sub WeighedProductKeepsItsTotal()
        Dim Id = Plataformas.Novo
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath, "Melrelio" & Id & ".Json")
        IO.File.WriteAllText(Arquivo, "[" & Pedido(Id, Today).Replace("""quantity"":""1"",""total"":""25.90""", """quantity"":""2.5"",""total"":""25.00""") & "]" & vbCrLf)
        Dim Frm = Integracoes.Principal("4")
        Try
            Bancada.ImportaArquivo(Frm, "Melrelio", Arquivo)
            Assert.Equal(25.0, CDbl(Programa.Valor("Select Sum(A.Valor*A.Quant) From Moventra A Inner Join Entrega B On A.Id_Entrega=B.IdEntrega Where B.NumeroPedidoDelivery=@p0 And A.Produto=1", Id)), 2)
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

    ' A saved order list is imported with no call to the platform.
    <Fact>
    Public Sub SavedOrderListIsImported()
        Dim Id = Plataformas.Novo
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath, "Melrelio" & Id & ".Json")
        IO.File.WriteAllText(Arquivo, "[" & Pedido(Id, Today) & "]" & vbCrLf)
        Dim Frm = Integracoes.Principal("4")
        Try
            Bancada.ImportaArquivo(Frm, "Melrelio", Arquivo)
            Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra A Inner Join Entrega B On A.Id_Entrega=B.IdEntrega Where B.NumeroPedidoDelivery=@p0", Id)))
            Assert.Empty(Plataformas.Chamadas(Url, Id, True))
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
