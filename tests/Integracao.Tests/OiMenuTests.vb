Imports Newtonsoft.Json.Linq

' OiMenu polling against the stand-in of stubs/platforms/OiMenu.vb, reached as Config's
' OiMenuIPPorta points: http://oimenu.stand-in on this machine.
<Collection("Programa")>
Public Class OiMenuTests

    ''' <summary>
    ''' The same address is handed to the form as OiMenuIPPorta, so both the stubs and the program
    ''' use it.
    ''' </summary>
    Private Const Url As String = "http://oimenu.stand-in"

    ' Form1 with a token of its own, the tables/cards Mesas in Cartao, and the orders put in.
    Private Shared Function Abre(Token As String, Mesas As Integer(), Sincroniza As Boolean, ParamArray Pedidos() As String) As Form1
        ' Each table or card number gets a free ('L') Cartao row in shop 2300 before the form
        ' opens.
        For Each M In Mesas
            Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Tipo, Codloja, Comissao) Values (@p0, 'L', 0, '0', 2300, 'S')", M.ToString)
        Next
        Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""token"":""{Token}""}}")
        For Each P In Pedidos
            Plataformas.Stub("POST", Url & "/_stub/orders?token=" & Token, P)
        Next
        ' DataConfig is set from Config.CData before the form opens.
        DataConfig = mCdate(Programa.Valor("Select CData From Config"))
        ' The form code "6" comes with the token, the address and UtilizaOiMenuNaMesa, which is
        ' "S" only when Sincroniza is set.
        Return Integracoes.Principal("6", "OiMenuToken", Token, "OiMenuIPPorta", Url, "UtilizaOiMenuNaMesa", If(Sincroniza, "S", "N"))
    End Function

    Private Shared Sub Fecha(Frm As Form1, Mesas As Integer())
        Integracoes.Fecha(Frm)
        For Each M In Mesas
            ' Tabs are stored as the number followed by "   0", so the UData and TData rows are
            ' matched with Like "<number>%". Each statement is given both parameters and uses only
            ' the one it names.
            For Each T In {"Termin1 Where Mesa=@p0", "Cartao Where Cartao=@p0", "UData Where Cartao Like @p1", "TData Where CartaoOrigem Like @p1"}
                Programa.Executa("Delete From " & T, M.ToString, M & "%")
            Next
        Next
    End Sub

    Private Shared Function Pedido(Id As String, Mesa As Integer, Cartao As Integer) As String
        ' The one item is code 1 at 25.90 with the option BACON at 3.00, giving the 28.90 checked
        ' on the tab, plus the note SEM CEBOLA. A table order passes card 0, and a card order
        ' passes table 0.
        Return $"{{""id"":""{Id}"",""table"":""{Mesa}"",""card"":""{Cartao}"",""items"":[{{""id"":""{Id}-1"",""code"":""1"",""name"":""X-BURGUER"",""quantity"":""1"",""price"":""25.90""," &
               """options"":[{""id"":""op1"",""code"":"""",""name"":""BACON"",""quantity"":""1"",""price"":""3.00""}],""notes"":[""SEM CEBOLA""]}]}"
    End Function

    Private Shared Function Mesa() As Integer
        ' The result lies between 5000 and 8999; for example, Novo "123456" gives 3456, so the
        ' table is 8456. Tests also use the next number up.
        Return 5000 + CInt(Plataformas.Novo) Mod 4000
    End Function

    Private Shared Function Estado() As JObject
        Return CType(Plataformas.Stub("GET", Url & "/_stub/state"), JObject)
    End Function

    ' The tabs' items not yet sent to OiMenu are listed.
    <Fact>
    Public Sub ItemsNotYetSent_AreListed()
        Dim T = Mesa()
        Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Tipo, Codloja, Comissao) Values (@p0, 'L', 0, '0', 2300, 'S')", T.ToString)
        ' A point-of-sale item is put on the tab "T   0" with Cancela empty.
        Programa.Executa("Insert Into Termin1 (Cartao, Mesa, Prod, NomeProd, Quant, Valor, IndiceAgru, Cancela) Values (@p0, @p1, 3, 'REFRIGERANTE LATA', 2, 6, 'A', '')", T & "   0", T)
        Try
            Assert.Contains(New Termin1().RetornaListaTermin1("", "", Nothing, True), Function(I) I.MESA = T And I.PROD = 3)
        Finally
            Programa.Executa("Delete From Termin1 Where Mesa=@p0", T)
            Programa.Executa("Delete From Cartao Where Cartao=@p0", T.ToString)
        End Try
    End Sub

    ' The poll: a table order and a card order go onto their tabs (Termin1) with the kitchen print flags
    ' set, the ledger gets them, and OiMenu is told each was received.
    <Fact>
    Public Sub TableAndCardOrdersGoOntoTheirTabs()
        Dim T = Mesa(), C = T + 1, Id = "o" & T
        ' Table T and card C each get their own order, with the ids Id and Id & "c".
        Dim Frm = Abre("om" & T, {T, C}, False, Pedido(Id, T, 0), Pedido(Id & "c", 0, C))
        Try
            Frm.ProcuraPedidosPendentesOiMenu("")
            ' The kitchen print flag is 'N' on the table tab's row of type 'C'.
            Assert.Equal("N", Programa.Valor("Select Impresso From Termin1 Where IdAppIntegracaoMesaOiMenu=@p0 And Cartao=@p1 And Tipo='C'", Id, T & "   0"))
            Assert.Equal(28.9, CDbl(Programa.Valor("Select Valor From Termin1 Where IdAppIntegracaoMesaOiMenu=@p0", Id)))
            Assert.Contains("SEM CEBOLA", CStr(Programa.Valor("Select Obs From Termin1 Where IdAppIntegracaoMesaOiMenu=@p0", Id)))
            ' The card order lands on the tab of card C.
            Assert.Equal(C & "   0", Programa.Valor("Select Cartao From Termin1 Where IdAppIntegracaoMesaOiMenu=@p0", Id & "c"))
            Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='E'", Id))
            ' StartsWith(Id) matches both "o<T>" and "o<T>c", so both orders must be marked
            ' received.
            Assert.Equal(2, Estado()("orders").Count(Function(O) CStr(O("id")).StartsWith(Id) And CBool(O("received"))))
        Finally
            Fecha(Frm, {T, C})
        End Try
    End Sub

    ' The poll: THE-CHECK asks the point of sale for the bill (Poc_EnviaConta) and marks the tab in use;
    ' CALL-WAITER flags the tab with the customer's options; both events are received.
    <Fact>
    Public Sub BillAndWaiterEventsReachTheTab()
        Dim T = Mesa()
        Dim Frm = Abre("om" & T, {T}, False)
        Try
            ' Both events are queued before the poll, which is expected to handle each one once.
            Plataformas.Stub("POST", Url & "/_stub/events?token=om" & T, $"{{""type"":""THE-CHECK"",""data"":{{""table"":""{T}""}}}}")
            Plataformas.Stub("POST", Url & "/_stub/events?token=om" & T, $"{{""type"":""CALL-WAITER"",""data"":{{""table"":""{T}"",""options"":[""Agua"",""Gelo""]}}}}")
            Frm.ProcuraPedidosPendentesOiMenu("")
            ' THE-CHECK leaves one PocEnviaConta row for the tab, and the next line expects the
            ' Cartao to be in use ('U').
            Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From PocEnviaConta Where Arg1=@p0", T & "   0")))
            Assert.Equal("S", Programa.Valor("Select ChamaGarcon From Cartao Where Cartao=@p0 And Situac='U'", T.ToString))
            ' The CALL-WAITER options are joined with a backslash.
            Assert.Equal("Agua\Gelo", Programa.Valor("Select MsgChamaGarcon From Cartao Where Cartao=@p0", T.ToString))
            Assert.All(Estado()("events"), Sub(E) Assert.True(CBool(E("received"))))
        Finally
            Fecha(Frm, {T})
        End Try
    End Sub

    ' The poll with UtilizaOiMenuNaMesa: an item typed in the point of sale is sent to OiMenu, then its
    ' cancellation; the tab's transfer to another table and that table's closing follow.
    <Fact>
    Public Sub PointOfSaleItemsTransfersAndClosedTabsAreSent()
        Dim T = Mesa(), D = T + 1
        Dim Frm = Abre("om" & T, {T, D}, True)
        Try
            ' A point-of-sale item on table T, not yet sent, with Cancela empty.
            Programa.Executa("Insert Into Termin1 (Cartao, Mesa, Prod, NomeProd, Quant, Valor, IndiceAgru, Cancela) Values (@p0, @p1, 3, 'REFRIGERANTE LATA', 2, 6, 'A', '')", T & "   0", T)
            Frm.ProcuraPedidosPendentesOiMenu("")
            Dim Item = CStr(Programa.Valor("Select IdLanctoAppIntegracao From Termin1 Where Mesa=@p0 And TransferidoAPIOiMenu='S'", T))
            Assert.Equal(2, CInt(Estado()("tables")(T.ToString)("items").Single(Function(I) CStr(I("id")) = Item)("quantity")))

            Programa.Executa("Update Termin1 Set Cancela='C' Where Mesa=@p0", T)
            ' The cash register of the current Config date, found through the join on CData.
            Dim Caixa = Programa.Valor("Select IdCaixa From Caixa A Inner Join Config B On A.DataCaixa=B.CData")
            ' A whole-tab transfer of the item from T to D, not yet sent, carrying the same item
            ' id.
            Programa.Executa("Insert Into TData (IdCaixa, Data, CartaoOrigem, CartaoDestino, Produto, Quantidade, TransferenciaTotal, TransferidoAPIOiMenu, IdLanctoAppIntegracao) Values (@p0, GetDate(), @p1, @p2, 3, 2, 'S', 'N', @p3)", Caixa, T & "   0", D & "   0", Item)
            ' Asks for table D's closing to be sent to OiMenu.
            Programa.Executa("Insert Into UData (Cartao, IdCaixa, Tipo, EnviarFechamentoMesaParaOiMenu) Values (@p0, @p1, 'M', 'S')", D & "   0", Caixa)
            ' The second poll is expected to send the cancellation, the transfer and the closing,
            ' and to flip each flag checked below.
            Frm.ProcuraPedidosPendentesOiMenu("")
            Assert.Equal("S", Programa.Valor("Select TransferidoCancelamentoAPIOiMenu From Termin1 Where Mesa=@p0", T))
            Assert.Equal("S", Programa.Valor("Select TransferidoAPIOiMenu From TData Where CartaoOrigem=@p0", T & "   0"))
            Assert.Equal("N", Programa.Valor("Select EnviarFechamentoMesaParaOiMenu From UData Where Cartao=@p0", D & "   0"))
            Dim Mesas = Estado()("tables")
            Assert.Empty(Mesas(T.ToString)("items"))
            ' The cancelled item has moved with the transfer to table D, and D is then closed.
            Assert.Equal("cancelled", CStr(Mesas(D.ToString)("items").Single()("status")))
            Assert.True(CBool(Mesas(D.ToString)("closed")))
        Finally
            Fecha(Frm, {T, D})
        End Try
    End Sub

End Class
