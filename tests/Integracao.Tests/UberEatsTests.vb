' Uber Eats behind the licence check, as Timer1_Tick calls it (created and cancelled orders in
' turn, the two stores in turn), on the stand-ins stubs/platforms/UberEats.vb and GoogleMaps.vb.
<Collection("Programa")>
Public Class UberEatsTests

    Private Const Api = "https://api.uber.com"

    ' The stand-in emptied first, so no order of an earlier test is listed again.
    Private Function Abre(Automatica As String) As Form1
        Plataformas.Stub("DELETE", Api & "/_stub")
        Plataformas.Stub("POST", "https://login.uber.com/_stub/credentials", JToken.Parse("{'clientId':'UEC1','clientSecret':'UES1','stores':['UE-LOJA1','UE-LOJA2']}"))
        Plataformas.Stub("POST", "https://maps.googleapis.com/_stub/credentials", JToken.Parse("{'key':'YOUR_GOOGLE_API_KEY'}"))
        Plataformas.Stub("POST", "https://maps.googleapis.com/_stub/places", JToken.Parse("{'place_id':'UE-PLACE1','address_components':[" &
            "{'long_name':'123','short_name':'123','types':['street_number']},{'long_name':'Rua das Flores','short_name':'R. das Flores','types':['route']}," &
            "{'long_name':'Jardins','short_name':'Jardins','types':['sublocality_level_1','sublocality']},{'long_name':'São Paulo','short_name':'São Paulo','types':['administrative_area_level_2']}," &
            "{'long_name':'São Paulo','short_name':'SP','types':['administrative_area_level_1']},{'long_name':'01234-000','short_name':'01234-000','types':['postal_code']}]}"))
        ApiPlataforma.Configura("client_id_UberEats", "UEC1", "client_secret_UberEats", "UES1", "id_loja_UberEats", "UE-LOJA1", "id_loja_UberEats2", "UE-LOJA2",
                                "AprovacaoAutomaticaIntegracaoIFoodAPI", Automatica)
        Return ApiPlataforma.Principal(9, "9")
    End Function

    Private Const Pedido = "{'type':'DELIVERY_BY_RESTAURANT','external_reference_id':'EXT1','eater':{'first_name':'Bia','last_name':'Lima','phone':'11988887777','phone_code':'55'," &
        "'delivery':{'location':{'type':'GOOGLE_PLACE','google_place_id':'UE-PLACE1','unit_number':'ap 5'},'notes':'portao azul'}},'Store':{'id':'UE-LOJA1','name':'Loja'}," &
        "'cart':{'items':[{'id':'i1','title':'PIZZA MUSSARELA','external_data':'2','quantity':1,'price':{'unit_price':{'amount':4990,'currency_code':'BRL','formatted_amount':'R$49.90'}}}]}," &
        "'payment':{'charges':{'total':{'amount':5590,'currency_code':'BRL','formatted_amount':'R$55.90'},'sub_total':{'amount':4990,'currency_code':'BRL','formatted_amount':'R$49.90'}," &
        "'total_fee':{'amount':600,'currency_code':'BRL','formatted_amount':'R$6.00'}}}}"

    Private Function Poe(Loja As String, Optional Lugar As String = "UE-PLACE1") As String
        Return Plataformas.Stub("POST", Api & "/_stub/orders?store=" & Loja, JToken.Parse(Pedido.Replace("UE-PLACE1", Lugar)))(0)("id").ToString
    End Function

    ' The poll: accepted by the operator or automatically, the order is inserted with the address
    ' looked up by its place id and accepted on the platform; rejected, it is denied there.
    <Theory>
    <InlineData("N", True)>
    <InlineData("S", True)>
    <InlineData("N", False)>
    Public Sub CreatedOrderIsAcceptedOrDenied(Automatica As String, Aceitar As Boolean)
        Dim Frm = Abre(Automatica)
        Dim Id = Poe("UE-LOJA1")
        Programa.AceitarPedido = Aceitar
        Frm.ProcuraPedidosPendentesUberEats(True, False, "")
        Programa.AceitarPedido = True

        Dim Chamada = If(Aceitar, "/accept_pos_order", "/deny_pos_order")
        Assert.Single(Plataformas.Registros("api.uber.com", Id & Chamada, "POST"))
        Assert.Equal(If(Aceitar, "T", "R"), Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='U'", Id))
        Assert.Equal(If(Aceitar, "Rua das Flores -  123", Nothing), Programa.Valor("Select Endereco From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='U'", Id))
        Frm.Dispose()
    End Sub

    ' An order whose place id Google Maps does not know (NOT_FOUND, no result) is still imported
    ' and accepted.
    <Fact>
    Public Sub OrderWithUnknownPlaceIsImported()
        Dim Frm = Abre("S")
        Dim Id = Poe("UE-LOJA1", "UE-PLACE-DESCONHECIDO")
        Frm.ProcuraPedidosPendentesUberEats(True, False, "")

        Assert.Single(Plataformas.Registros("api.uber.com", Id & "/accept_pos_order", "POST"))
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='U'", Id))
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='U'", Id)))
        Frm.Dispose()
    End Sub

    ' Calls alternate created and cancelled orders and move on to the other store after each
    ' cancelled-orders call: an order cancelled on the platform is cancelled in the database, and
    ' the second store's created orders are reached.
    <Fact>
    Public Sub BothStoresGetCreatedAndCancelledOrdersInTurn()
        Dim Frm = Abre("S")
        Dim Primeiro = Poe("UE-LOJA1")
        Dim Segundo = Poe("UE-LOJA2")
        Frm.ProcuraPedidosPendentesUberEats(True, False, "")
        Plataformas.Stub("POST", Api & "/_stub/orders/" & Primeiro & "/cancel")
        Frm.ProcuraPedidosPendentesUberEats(False, True, "")
        Frm.ProcuraPedidosPendentesUberEats(True, False, "")

        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='U'", Primeiro))
        Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='U'", Primeiro))
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='U'", Segundo))
        Frm.Dispose()
    End Sub

    ' "Cancelar" with the permission password and a reason denies the accepted order on the
    ' platform and cancels it in the database.
    <Fact>
    Public Sub CancelDeniesTheAcceptedOrder()
        Dim Frm = Abre("S")
        Dim Id = Poe("UE-LOJA1")
        Frm.ProcuraPedidosPendentesUberEats(True, False, "")
        Programa.Senha = "123" : Programa.Resposta = "Cliente desistiu do pedido"
        Plataformas.Linha(Frm, Id, True, "Integrada")
        ApiPlataforma.Pressiona(Frm, Frm.Button6)

        Assert.Single(Plataformas.Registros("api.uber.com", Id & "/deny_pos_order", "POST"))
        Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where Code=@p0 And App='U'", Id))
        Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='U'", Id))
        Frm.Dispose()
    End Sub

    ' A saved order file is imported as an Uber Eats delivery, with no platform call.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        Dim Id = "UE-MANUAL-" & Now.Ticks
        Dim Texto = ApiPlataforma.Arquivo("UberEats", "Ped" & Id & ".Json", Newtonsoft.Json.Linq.JObject.Parse(Pedido.Replace("'type'", "'id':'" & Id & "','current_state':'CREATED','type'")).ToString(Newtonsoft.Json.Formatting.None))
        Dim Frm = Abre("N")
        Frm.ProcuraPedidosPendentesUberEats(False, False, Texto)

        Assert.Equal("S", Programa.Valor("Select IntegracaoManual From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='U'", Id))
        Assert.Empty(Plataformas.Registros("api.uber.com", Id, "POST"))
        Frm.Dispose()
    End Sub

End Class
