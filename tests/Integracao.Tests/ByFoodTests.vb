' ByFood and PedeAgora (one function, two accounts): import, table orders into Termin1, status
' updates and saved-file import, behind the licence check, on the stand-in stubs/platforms/ByFood.vb.
<Collection("Programa")>
Public Class ByFoodTests

    ''' <summary>
    ''' Base address of the ByFood stub; every control call below goes to a /_stub path under it,
    ''' and both accounts share it.
    ''' </summary>
    Private Const Host = "https://byfood.com.br"
    ''' <summary>
    ''' Table number for the INDOOR order: written into the order as "Mesa 8801" and turned into the
    ''' card code by ColocaEspaco(Mesa, 4).
    ''' </summary>
    Private Const Mesa = "8801"

    ''' <summary>
    ''' One DELIVERY order: a 25.90 item plus a 5.00 fee, 30.90 paid in cash. Other tests derive
    ''' their orders from it by Replace on "'type':'DELIVERY'" and "{'type'", so those fragments
    ''' must stay as written. JToken.Parse and JObject.Parse accept the single quotes.
    ''' </summary>
    Private Const Pedido = "{'type':'DELIVERY','customer':{'id':'BFC1','name':'Eva Nunes','phone':'11944443333'},'deliveryAddress':{'streetName':'Rua D','streetNumber':'40'," &
        "'neighboardhood':'Moema','city':'Sao Paulo','state':'SP','postalCode':'04000-000'},'items':[{'externalCode':'1','name':'X-BURGUER','quantity':'1','price':'25.90'," &
        "'subItemsPrice':'0','totalPrice':'25.90'}],'payments':[{'code':'DIN','name':'Dinheiro','value':'30.90','prepaid':false}],'deliveryFee':'5.00','discount':'0','subTotal':'25.90','totalPrice':'30.90'}"

    ''' <summary>
    ''' Posts the order under one account and returns the "reference" of the first element of the
    ''' stub's reply. That reference is the key later used in the stub's state and in
    ''' IFood.IdDelivery.
    ''' </summary>
    Private Function Poe(Conta As String, Optional Json As String = Pedido) As String
        Return Plataformas.Stub("POST", Host & "/_stub/orders?account=" & Conta, JToken.Parse(Json))(0)("reference").ToString
    End Function

    ''' <summary>
    ''' Opens the main window for one account. It registers both accounts' logins on the stub,
    ''' writes the matching Config columns and the automatic-approval flag, and empties both cached
    ''' tokens. Only then does it open Form1 with the single platform at Posicao ticked.
    ''' </summary>
    Private Function Abre(Posicao As Integer, Letra As String, Optional Automatica As String = "S") As Form1
        Plataformas.Stub("POST", Host & "/_stub/credentials", JToken.Parse("{'username':'byfood@loja','password':'bf1'}"))
        Plataformas.Stub("POST", Host & "/_stub/credentials", JToken.Parse("{'username':'pedeagora@loja','password':'pa1'}"))
        ApiPlataforma.Configura("ByFoodClientID", "BFID", "ByFoodClientSecret", "BFSEC", "ByFoodUserName", "byfood@loja", "ByFoodPassword", "bf1",
                                "PedeAgoraUserName", "pedeagora@loja", "PedeAgoraPassWord", "pa1", "AprovacaoAutomaticaIntegracaoIFoodAPI", Automatica)
        ' Both tokens are emptied so that no token kept from an earlier test carries into this
        ' one.
        VTokenByFood = "" : VTokenPedeAgora = ""
        Return ApiPlataforma.Principal(Posicao, Letra)
    End Function

    ' The poll of each account: accepted (by the operator or automatically) the order is
    ' confirmed and inserted under the account's letter; rejected it is cancelled on the platform.
    <Theory>
    <InlineData(True, "N", True)>
    <InlineData(False, "S", True)>
    <InlineData(True, "N", False)>
    Public Sub OrdersOfEachAccountAreAcceptedOrRejected(ByFood As Boolean, Automatica As String, Aceitar As Boolean)
        ' IFood.App letter of the account polled: B for ByFood, G for PedeAgora.
        Dim App = If(ByFood, "B", "G")
        ' Position 12 with letter C ticks ByFood, and position 20 with K ticks PedeAgora. For
        ' example, (12, "C") gives a FonteDeIntegracao of 11 spaces, "C" and 14 spaces.
        Dim Frm = If(ByFood, Abre(12, "C", Automatica), Abre(20, "K", Automatica))
        Dim Ref = Poe(If(ByFood, "byfood@loja", "pedeagora@loja"))
        ' Answer to the acceptance prompt for this poll only. It is set back to True right after,
        ' so the default holds again for the tests that follow.
        Programa.AceitarPedido = Aceitar
        ' The two flags pick which account is polled, and Not keeps exactly one of them set. The
        ' empty string asks for a poll rather than a saved file.
        Frm.ProcuraPedidosPendentesByFood(ByFood, Not ByFood, "")
        Programa.AceitarPedido = True

        ' Single requires exactly one order with this reference among all the orders the stub
        ' holds.
        Dim Estado = Plataformas.Stub("GET", Host & "/_stub/state")("orders").Single(Function(O) O("reference").ToString = Ref)
        Assert.Equal(If(Aceitar, "CONFIRMED", "CANCELLED"), Estado("status").ToString)
        ' An accepted order leaves Situacao T and a rejected one R. The row is matched by
        ' reference in either IdDelivery or Code, within the account's App letter.
        Assert.Equal(If(Aceitar, "T", "R"), Programa.Valor("Select Situacao From IFood Where (IdDelivery=@p0 Or Code=@p0) And App=@p1", Ref, App))
        ' An accepted order has exactly one Entrega row, reached through IFood.IdEntrega; a
        ' rejected order has none.
        Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Delivery=@p1 And IdEntrega In (Select IdEntrega From IFood Where IdDelivery=@p0)", Ref, App)))
        Frm.Dispose()
    End Sub

    ' An INDOOR order goes onto the table's open tab (Termin1), with kitchen print flags; on a card
    ' without service (Comissao 'N') its lines carry no service either.
    <Fact>
    Public Sub TableOrderGoesToTermin1()
        Dim Cartao = ColocaEspaco(Mesa, 4)
        ' Old lines and the card itself are removed first, so each run starts from a free card 'L'
        ' with Comissao 'N'.
        Programa.Executa("Delete From Termin1 Where Cartao Like @p0", Cartao & "%")
        Programa.Executa("Delete From Cartao Where Cartao=@p0", Cartao)
        Programa.Executa("Insert Into Cartao (Cartao,Situac,Sequencia,Codloja,Comissao) Values (@p0,'L',1,2300,'N')", Cartao)
        Dim Frm = Abre(20, "K")
        ' The DELIVERY order becomes an INDOOR order for "Mesa 8801" and is posted under the
        ' PedeAgora account.
        Dim Ref = Poe("pedeagora@loja", Pedido.Replace("'type':'DELIVERY'", "'type':'INDOOR','indoor':{'table':'Mesa " & Mesa & "'}"))
        Frm.ProcuraPedidosPendentesByFood(False, True, "")

        ' Termin1 keys lines by the platform's order id, not by the reference, so the id is read
        ' back from the stub's state.
        Dim Id = Plataformas.Stub("GET", Host & "/_stub/state")("orders").Single(Function(O) O("reference").ToString = Ref)("id").ToString
        ' Prod=1 is the X-BURGUER item (externalCode '1'). The trailing "%" lets Like match the
        ' padded card code with anything after it.
        Assert.Equal("C", Programa.Valor("Select Tipo From Termin1 Where Cartao Like @p0 And IdLanctoAppIntegracao=@p1 And Prod=1", Cartao & "%", Id))
        Assert.Equal("N", Programa.Valor("Select Comissao From Termin1 Where Cartao Like @p0 And IdLanctoAppIntegracao=@p1 And Prod=1", Cartao & "%", Id))
        ' The order is also registered in IFood as T, under PedeAgora's letter G.
        Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='G'", Ref))
        Frm.Dispose()
    End Sub

    ' Cancel (ByFood) and dispatch with a courier (PedeAgora): the status call, then the
    ' database.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub CancelAndDispatchButtonsCallThePlatform(ByFood As Boolean)
        Dim Frm = If(ByFood, Abre(12, "C"), Abre(20, "K"))
        Dim Ref = Poe(If(ByFood, "byfood@loja", "pedeagora@loja"))
        Frm.ProcuraPedidosPendentesByFood(ByFood, Not ByFood, "")
        ' Password and cancel reason given to the prompts. The first courier in ComboEntregador is
        ' chosen next.
        Programa.Senha = "123" : Programa.Resposta = "Cliente desistiu do pedido"
        Frm.ComboEntregador.SelectedIndex = 0
        ' Ticks the order's grid row, found by reference with status "Integrada", so the pressed
        ' button acts on it.
        Plataformas.Linha(Frm, Ref, True, "Integrada")
        ' Button6 cancels for ByFood and Button7 dispatches for PedeAgora. Pressiona turns Timer1
        ' off again after the handler runs.
        ApiPlataforma.Pressiona(Frm, If(ByFood, Frm.Button6, Frm.Button7))

        Dim Estado = Plataformas.Stub("GET", Host & "/_stub/state")("orders").Single(Function(O) O("reference").ToString = Ref)
        ' Cancel gives CANCELLED on the platform, C in IFood and Baixa C in Entrega. Dispatch
        ' gives DISPATCHED, E and Expedido S.
        Assert.Equal(If(ByFood, "CANCELLED", "DISPATCHED"), Estado("status").ToString)
        Assert.Equal(If(ByFood, "C", "E"), Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0", Ref))
        Assert.Equal(If(ByFood, "C", "S"), Programa.Valor("Select " & If(ByFood, "Baixa", "Expedido") & " From Entrega Where IdEntrega=(Select IdEntrega From IFood Where IdDelivery=@p0)", Ref))
        Frm.Dispose()
    End Sub

    ' A saved order list is imported, its first order inserted with no platform call.
    <Fact>
    Public Sub SavedOrderFileIsImported()
        ' A reference taken from the clock and kept below 1000000000, so repeated runs write
        ' different files and rows.
        Dim Ref = CStr(Now.Ticks Mod 1000000000)
        ' Adds id, reference and shortReference in front of 'type', then wraps the order in a
        ' one-element JSON array. For example, Ref 123 gives id BF-123 and shortReference M123.
        Dim Lista = "[" & Newtonsoft.Json.Linq.JObject.Parse(Pedido.Replace("{'type'", "{'id':'BF-" & Ref & "','reference':'" & Ref & "','shortReference':'M" & Ref & "','type'")).ToString(Newtonsoft.Json.Formatting.None) & "]"
        Dim Frm = Abre(12, "C")
        ' Both flags are False and file text is passed, so the order list ApiPlataforma.Arquivo
        ' wrote and read back takes the place of a poll.
        Frm.ProcuraPedidosPendentesByFood(False, False, ApiPlataforma.Arquivo("ByFood", "Ped" & Ref & ".Json", Lista))

        ' The imported order is found by its shortReference (M plus Ref) under letter B, and must
        ' be flagged IntegracaoManual S.
        Assert.Equal("S", Programa.Valor("Select IntegracaoManual From Entrega Where NumeroPedidoDelivery=@p0 And Delivery='B'", "M" & Ref))
        Frm.Dispose()
    End Sub

End Class
