' FoodCrowd (the Valvonex files) polling, behind the licence check as Timer1_Tick calls it: orders
' from the stand-in (stubs/platforms/FoodCrowd.vb) read back from the database and its record.
<Collection("Programa")>
Public Class FoodCrowdTests

    Private Const Host = "https://apimktprod.foodcrowd.com.br"

    ' Each test starts on an empty stand-in, so an order another test left pending is not listed.
    Public Sub New()
        Plataformas.Stub("DELETE", Host & "/_stub")
    End Sub

    Private Function Pedido(Pagamento As String, Optional Cliente As String = Nothing) As String
        Return Newtonsoft.Json.Linq.JObject.Parse("{'OrderDate':'" & Now.ToString("dd/MM/yyyy HH:mm") & "','OrderEmail':'ana@exemplo.com','OrderTotalItens':'25.90','OrderTotal':'30.90','OrderTotalFrete':'5.00'," &
            "'Customer':{'id':'" & If(Cliente, "FC" & Now.Ticks) & "','name':'Ana Prado','adressStreet':'Rua A','addressNumber':'10','addressCity':'Sao Paulo','addressState':'SP','phonesPhoneDDD':'11','phonesPhoneNumber':'999990000'}," &
            "'ItensDoPedido':[{'NomeProduto':'X-BURGUER','Preco_Unitario':'25.90','Quantidade':'1','sellerSKU':'1'}],'deliveryName':'Ana Prado','deliveryAddressStreet':'Rua A'," &
            "'deliveryAddressNumber':'10','deliveryAddressCounty':'Centro','deliveryAddressCity':'Sao Paulo','deliveryPhoneDDD':'11','deliveryPhoneNumber':'999990000','paymentTypeId':'" & Pagamento & "','status':'001'}").ToString
    End Function

    Private Function Abre() As Form1
        Plataformas.Stub("POST", Host & "/_stub/credentials", JToken.Parse("{'apiKey':'FCK1'}"))
        ApiPlataforma.Configura("ValvonexApiKey", "FCK1")
        Return ApiPlataforma.Principal(8, "8")
    End Function

    ' An order with payment 22 is integrated (customer, Entrega and Moventra with the amounts the
    ' platform writes with a decimal point, IFood 'T') and confirmed; one with another payment is
    ' cancelled on the platform with its reason.
    <Fact>
    Public Sub OrderListIntegratesAndConfirmsOrCancelsTheIneligible()
        Dim Ids = Plataformas.Stub("POST", Host & "/_stub/orders", JToken.Parse("[" & Pedido("22") & "," & Pedido("7") & "]")).Select(Function(P) P("orderId").ToString).ToArray
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesValvonex()

        Dim Cliente = Programa.Valor("Select Cliente From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='O'", Ids(0))
        Assert.Equal("Ana Prado", Programa.Valor("Select Nome From Clientes Where Codigo=@p0", Cliente))
        Assert.Equal("30.9 25.9 5 25.9", String.Join(" ", {"Total", "Subtotal", "Tarifa", "(Select Valor From Moventra Where Id_Entrega=IdEntrega)"}.Select(Function(C) CDbl(Programa.Valor("Select " & C & " From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='O'", Ids(0))).ToString(Globalization.CultureInfo.InvariantCulture))))
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='O'", Ids(0)))
        Assert.Single(Plataformas.Registros("apimktprod.foodcrowd.com.br", "/order/confirm/" & Ids(0), "PUT"))
        Assert.Contains("Status Incorreto", Plataformas.Registros("apimktprod.foodcrowd.com.br", "/order/cancel/" & Ids(1), "PUT").Single()("body").ToString)
        Assert.Null(Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0", Ids(1)))
        Frm.Dispose()
    End Sub

    ' Two orders of the same customer (one platform id) are both integrated, on one customer.
    <Fact>
    Public Sub SecondOrderOfACustomerIsIntegrated()
        Dim Cliente = "FC" & Now.Ticks
        Dim Ids = Plataformas.Stub("POST", Host & "/_stub/orders", JToken.Parse("[" & Pedido("22", Cliente) & "," & Pedido("22", Cliente) & "]")).Select(Function(P) P("orderId").ToString).ToArray
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesValvonex()

        Assert.All(Ids, Sub(Id) Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='O'", Id)))
        Assert.Equal(1, CInt(Programa.Valor("Select Count(Distinct Cliente) From Entrega Where NumeroPedidoDelivery In (@p0, @p1) And Delivery='O'", Ids(0), Ids(1))))
        Frm.Dispose()
    End Sub

    ' An integrated order cancelled on the platform (status 005) is cancelled in the database.
    <Fact>
    Public Sub OrderCancelledOnThePlatformIsCancelledInTheDatabase()
        Dim Id = Plataformas.Stub("POST", Host & "/_stub/orders", JToken.Parse(Pedido("22")))(0)("orderId").ToString
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesValvonex()
        Plataformas.Stub("POST", Host & "/_stub/orders/" & Id & "/status", JToken.Parse("{'status':'005'}"))
        Frm.ProcuraPedidosPendentesValvonex()

        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='O'", Id))
        Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='O'", Id))
        Assert.Contains("""Cancelado""", Plataformas.Registros("apimktprod.foodcrowd.com.br", "/order/cancel/" & Id, "PUT").Single()("body").ToString)
        Frm.Dispose()
    End Sub

    ' An order cancelled on the platform after another order was integrated in the same poll:
    ' the cancelled order's record turns 'C', the one just integrated stays 'T'.
    <Fact>
    Public Sub CancellationAfterAnIntegrationInTheSamePollMarksTheCancelledOrder()
        Dim Cancelada = Plataformas.Stub("POST", Host & "/_stub/orders", JToken.Parse(Pedido("22")))(0)("orderId").ToString
        Dim Frm = Abre()
        Frm.ProcuraPedidosPendentesValvonex()
        Dim Mudada = JObject.Parse(Pedido("22"))
        Mudada("orderId") = Cancelada : Mudada("status") = "005"
        Dim Nova = Plataformas.Stub("POST", Host & "/_stub/orders", New JArray(JObject.Parse(Pedido("22")), Mudada))(0)("orderId").ToString
        Frm.ProcuraPedidosPendentesValvonex()

        Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='O'", Cancelada))
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='O'", Nova))
        Frm.Dispose()
    End Sub

End Class
