' Neemo (polling, cancel, dispatch, finish and saved-file import) against the stand-in of
' stubs/platforms/Neemo.vb.
<Collection("Programa")>
Public Class NeemoTests

    ''' <summary>
    ''' Every stub set-up and every call lookup in this class is keyed by this base, so the paths
    ''' used below, such as "/_stub/orders" and "/order/" &amp; Id, are relative to it.
    ''' </summary>
    Private Const Url As String = "https://deliveryapp.neemo.com.br"

    ''' <summary>
    ''' Builds one order's JSON by interpolation. Id goes in unquoted as "id", so it must be
    ''' numeric. With the default two items, 25.90 + 6.00 = 31.90 is the sub_total, and the 5.00 tax
    ''' brings it to the 36.90 total checked in the poll test. Itens replaces the whole ItemOrder
    ''' value: the pizza test passes "[],""PizzaOrders"":[…]", which leaves ItemOrder empty and adds
    ''' a sibling key.
    ''' </summary>
    Private Shared Function Pedido(Id As String, Optional Pagamento As String = "DINHEIRO", Optional Itens As String = Nothing) As String
        ' The doubled braces are literal braces in the interpolated string. "date" and
        ' "updated_at" take the current time, which matches the created_at of today that the poll
        ' is expected to send.
        Return $"{{""id"":{Id},""order_number"":""{Id}"",""date"":""{Now:yyyy-MM-dd HH:mm:ss}"",""updated_at"":""{Now:yyyy-MM-dd HH:mm:ss}"",""name"":""CLIENTE {Id}"",""email"":""n@x.com"",""phone"":""11988887777"",""client_id"":""{Id}"",""tax"":""5.00""," &
               $"""payment_method"":""{Pagamento}"",""street"":""RUA B"",""number"":""20"",""neighborhood"":""CENTRO"",""city"":""SAO PAULO""," &
               """forma_entrega"":""1"",""troco"":""0"",""payment_online"":false,""sub_total"":""31.90"",""total"":""36.90"",""total_discount"":""0""," &
               """ItemOrder"":" & If(Itens, "[{""title"":""X-BURGUER"",""name"":""X-BURGUER"",""quantity"":""1"",""price"":""25.90"",""total"":""25.90"",""ref"":""1""}," &
               "{""title"":""REFRI"",""name"":""REFRIGERANTE"",""quantity"":""1"",""price"":""6.00"",""total"":""6.00"",""ref"":""3""}]") & "}"
    End Function

    ' Form1 with its own account token(s) on the stand-in, the order Id put in under the first.
    Friend Shared Function Abre(Id As String, Optional Automatica As Boolean = False, Optional Pagamento As String = "DINHEIRO", Optional Token2 As Boolean = False) As Form1
        Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""token"":""nm{Id}""}}")
        ' Pagamento becomes payment_method. The convênio test passes "CONV" & Id here so that it
        ' matches the CodFinalizadoraNeemo of the Ticket row it inserts.
        Plataformas.Stub("POST", Url & "/_stub/orders?token=nm" & Id, Pedido(Id, Pagamento))
        ' The second account nm<Id>b gets no order here; the two-token test puts its own order
        ' under it.
        If Token2 Then Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""token"":""nm{Id}b""}}")
        ' Principal takes the form code "3", then name/value pairs: NeemoToken2 is empty unless
        ' Token2 is set, and the automatic approval is "S" or "N".
        Return Integracoes.Principal("3", "NeemoToken", "nm" & Id, "NeemoToken2", If(Token2, $"nm{Id}b", ""),
                                           "AprovacaoAutomaticaIntegracaoIFoodAPI", If(Automatica, "S", "N"))
    End Function

    ''' <summary>
    ''' Reads the status letter of the Neemo order (App='N') in the IFood table. These tests expect
    ''' T, R, C, E and F.
    ''' </summary>
    Private Shared Function Situacao(Id As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='N'", Id))
    End Function

    ' The status calls the program made for the order: "PUT status token".
    Private Shared Function Status(Id As String) As List(Of String)
        ' Keeps only the PUT calls made on /order/<Id>, then drops everything up to " 200 ". For
        ' example, "PUT /order/5 200 token_account=nm5&status=1" becomes
        ' "token_account=nm5&status=1".
        Return Plataformas.Chamadas(Url, "/order/" & Id, True).Where(Function(C) C.StartsWith("PUT ")).Select(Function(C) C.Substring(C.IndexOf(" 200 ") + 5)).ToList
    End Function

    ' The poll: list and detail, then accepted by the operator (or automatically) with status 1, saved with
    ' its items and the ledger row 'T'; a rejected one is cancelled on the platform (status 3).
    <Theory>
    <InlineData(True, False)>
    <InlineData(False, False)>
    <InlineData(False, True)>
    Public Sub PollAcceptsOrCancelsTheOrder(Aceita As Boolean, Automatica As Boolean)
        ' The value from Novo serves as the order id and as the token suffix, so each theory row
        ' works on its own account.
        Dim Id = Plataformas.Novo
        Dim Frm = Abre(Id, Automatica)
        Try
            ' Set before the poll, this answers the operator's accept prompt. In the third row
            ' Aceita is False but Automatica is True, and the order is still expected to be
            ' accepted.
            Programa.AceitarPedido = Aceita
            Frm.ProcuraPedidosPendentesNeemo("")
            ' The list request must carry the account token and today's date, as
            ' "token_account=nm<Id>&created_at=yyyy-MM-dd".
            Assert.Contains(Plataformas.Chamadas(Url, "/api/integration/v1/order", True), Function(C) C.StartsWith("POST /api/integration/v1/order 200 token_account=nm" & Id & "&created_at=" & Today.ToString("yyyy-MM-dd")))
            If Aceita Or Automatica Then
                ' The accepted IFood row, Situacao 'T', gives the IdEntrega that links it to its
                ' Entrega and Moventra rows.
                Dim IdEntrega = CLng(Programa.Valor("Select IdEntrega From IFood Where IdDelivery=@p0 And App='N' And Situacao='T'", Id))
                ' Two rows, one for each default item, are both still unprinted.
                Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra Where Id_Entrega=@p0 And Impresso='N'", IdEntrega)))
                Assert.Equal(36.9, CDbl(Programa.Valor("Select Total From Entrega Where IdEntrega=@p0", IdEntrega)))
                ' Exactly one status call is expected, status 1 (accepted), sent against the
                ' order's own token.
                Assert.Equal({"token_account=nm" & Id & "&status=1"}, Status(Id))
            Else
                ' A rejected order stays in the ledger as 'R', gets status 3 on the platform, and
                ' no Entrega row is saved.
                Assert.Equal("R", Situacao(Id))
                Assert.Equal({"token_account=nm" & Id & "&status=3"}, Status(Id))
                Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Id)))
            End If
        Finally
            ' Closing the form in Finally frees it even when an assertion fails, so the next test
            ' in the collection starts clean.
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' With a second token, the polls take the two accounts in turn.
    <Fact>
    Public Sub TwoTokensArePolledInTurn()
        ' Id2 is the next number, for example "700" gives "701", so it stays numeric as Pedido
        ' needs.
        Dim Id = Plataformas.Novo, Id2 = (CLng(Id) + 1).ToString
        Dim Frm = Abre(Id, True, Token2:=True)
        Try
            ' The second order is put in under the second token only.
            Plataformas.Stub("POST", Url & "/_stub/orders?token=nm" & Id & "b", Pedido(Id2))
            ' Two polls are made: one takes the first account, the other the second. Each order is
            ' then expected to be accepted once, with status 1 against its own token.
            Frm.ProcuraPedidosPendentesNeemo("")
            Frm.ProcuraPedidosPendentesNeemo("")
            Assert.Equal({"token_account=nm" & Id & "&status=1"}, Status(Id))
            Assert.Equal({"token_account=nm" & Id & "b&status=1"}, Status(Id2))
            Assert.Equal("T", Situacao(Id2))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' The poll: a convênio payment (tender 06) of a customer not authorised is cancelled on the platform
    ' and in the ledger, and no delivery is saved.
    <Fact>
    Public Sub ConvenioNotAuthorisedIsCancelled()
        Dim Id = Plataformas.Novo
        ' The Ticket row maps the payment "CONV<Id>" to tender 06 with online payment 'N'. The
        ' Codigo is Id Mod 100000, for example 1234567 gives 34567; CInt needs Id to fit in an
        ' Integer.
        Programa.Executa("Insert Into Ticket (Codigo, Nome, CodFinalizadora, CodFinalizadoraNeemo, PagamentoOnLineNeemo) Values (@p0, 'CONVENIO', '06', @p1, 'N')", CInt(Id) Mod 100000, "CONV" & Id)
        ' The arguments are positional: Automatica True and Pagamento "CONV" & Id.
        Dim Frm = Abre(Id, True, "CONV" & Id)
        Try
            Frm.ProcuraPedidosPendentesNeemo("")
            ' The status letter is 'C' (cancelled), not the 'R' that an operator's rejection
            ' leaves.
            Assert.Equal("C", Situacao(Id))
            Assert.Equal({"token_account=nm" & Id & "&status=3"}, Status(Id))
            Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Id)))
        Finally
            Integracoes.Fecha(Frm)
            ' The Ticket row is removed only after the form is closed.
            Programa.Executa("Delete From Ticket Where CodFinalizadoraNeemo=@p0", "CONV" & Id)
        End Try
    End Sub

    ' An order taken by the poll with the automatic approval, ticked in the grid.
    Private Shared Function Importado(Id As String) As Form1
        ' The order is accepted automatically by one poll, then its grid row is ticked so the
        ' buttons act on it.
        Dim Frm = Abre(Id, True)
        Frm.ProcuraPedidosPendentesNeemo("")
        Plataformas.Linha(Frm, Id, True)
        Return Frm
    End Function

    ' The operator cancels; status 3 on the platform, the delivery and the ledger cancelled.
    <Fact>
    Public Sub CancelSendsStatus3AndCancelsTheDelivery()
        Dim Id = Plataformas.Novo
        Dim Frm = Importado(Id)
        Try
            ' The password and the reason answer the prompts raised by the cancel button.
            Programa.Senha = "123"
            Programa.Resposta = "Cliente desistiu do pedido"
            Frm.Button6.PerformClick()
            Assert.Equal("C", Situacao(Id))
            Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Id))
            ' Last is used because the poll's status 1 comes first.
            Assert.Equal("token_account=nm" & Id & "&status=3", Status(Id).Last)
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' Dispatched with a courier (status 4), then finished (status 2).
    <Fact>
    Public Sub DispatchAndFinishSendStatus4And2()
        Dim Id = Plataformas.Novo
        Dim Frm = Importado(Id)
        Try
            ' The first courier is chosen before the dispatch button is pressed.
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.Button7.PerformClick()
            Assert.Equal("E", Situacao(Id))
            ' The finish button acts on ticked rows, so the row is ticked again after the
            ' dispatch.
            Plataformas.Linha(Frm, Id, True)
            Frm.Button8.PerformClick()
            Assert.Equal("F", Situacao(Id))
            ' The last character of each status call, in order: 1 for accepted, 4 for dispatched,
            ' 2 for finished.
            Assert.Equal({"1", "4", "2"}, Status(Id).Select(Function(C) C.Substring(C.Length - 1)))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' A pizza of three flavours priced "9.00", "50.00" and "40.00" takes its flavours in price order:
    ' the dearest one carries the 0.334 share.
    <Fact>
    Public Sub ThreeFlavourPizza_GivesTheLargerShareToTheDearestFlavour()
        ' The three flavour products are inserted only when absent, so reruns leave one row each.
        ' All three have PVenda 50, so any difference in share can only come from the prices in
        ' the order.
        For Codigo = 9321 To 9323
            Programa.Executa("Insert Into Produto (Codigo, Nome, PVenda, Finalidade, CodLoja, Vinculado) Select @p0, 'SABOR', 50, 'VENDA/PRODUÇAO', 2300, 'PIZZAS' Where Not Exists (Select 1 From Produto Where Codigo=@p0)", Codigo)
        Next
        Dim Id = Plataformas.Novo
        ' The string begins with "[],", so ItemOrder is an empty array and PizzaOrders follows as
        ' its own key. It holds one large pizza of three flavours priced 9.00, 50.00 and 40.00.
        Dim Pizza = "[],""PizzaOrders"":[{""quantity"":""1"",""total_un"":""0"",""notes"":"""",""PizzaTamanho"":[{""title"":""GRANDE"",""qtd_sabor"":""3"",""ref"":""""}],""PizzaSabor"":[" &
                    "{""title"":""CALABRESA"",""price"":""9.00"",""ref"":""9321""},{""title"":""CAMARAO"",""price"":""50.00"",""ref"":""9322""},{""title"":""ATUM"",""price"":""40.00"",""ref"":""9323""}]}]"
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath, "Neemo" & Id & ".Json")
        ' The file holds one {"code":"200","Order":…} object per line, ended by CRLF, the shape
        ' the import reads.
        IO.File.WriteAllText(Arquivo, "{""code"":""200"",""Order"":" & Pedido(Id, Itens:=Pizza) & "}" & vbCrLf)
        ' The form is opened without any Neemo token, so nothing is polled and only the file is
        ' imported.
        Dim Frm = Integracoes.Principal("3")
        Try
            Bancada.ImportaArquivo(Frm, "Neemo", Arquivo)
            Dim IdEntrega = CLng(Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0", Id))
            ' The three shares of one pizza are 0.333 + 0.333 + 0.334 = 1, and the extra
            ' thousandth goes to product 9322 at 50.00. The precision of 3 compares the values
            ' rounded to three decimals.
            Assert.Equal(0.334, CDbl(Programa.Valor("Select Quant From Moventra Where Id_Entrega=@p0 And Produto=9322", IdEntrega)), 3)
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

    ' A saved order file ({"code","Order"} a line) is imported with its nested lists: the
    ' complement with a product code becomes an item, the one without is a note on its item.
    <Fact>
    Public Sub SavedOrderFileIsImportedWithItsComplements()
        Dim Id = Plataformas.Novo
        ' The Bebida complement has ref "3", a product code; the Obs complement has an empty ref.
        Dim Itens = "[{""title"":""X-BURGUER"",""name"":""X-BURGUER"",""quantity"":""1"",""price"":""25.90"",""total"":""25.90"",""ref"":""1"",""ComplementCategories"":[" &
                    "{""title"":""Bebida"",""Complements"":[{""quantity"":""1"",""title"":""REFRIGERANTE LATA"",""price_un"":""0"",""total"":""0"",""ref"":""3""}]}," &
                    "{""title"":""Obs"",""Complements"":[{""quantity"":""1"",""title"":""SEM CEBOLA"",""price_un"":""0"",""total"":""0"",""ref"":""""}]}]}]"
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath, "Neemo" & Id & ".Json")
        IO.File.WriteAllText(Arquivo, "{""code"":""200"",""Order"":" & Pedido(Id, Itens:=Itens) & "}" & vbCrLf)
        Dim Frm = Integracoes.Principal("3")
        Try
            Bancada.ImportaArquivo(Frm, "Neemo", Arquivo)
            Dim IdEntrega = CLng(Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0", Id))
            ' The joined result is "1,3" only when products 1 and 3 each have exactly one Moventra
            ' row.
            Assert.Equal("1,3", String.Join(",", {1, 3}.Where(Function(P) CInt(Programa.Valor("Select Count(*) From Moventra Where Id_Entrega=@p0 And Produto=@p1", IdEntrega, P)) = 1)))
            Assert.Contains("SEM CEBOLA", CStr(Programa.Valor("Select Obs From Moventra Where Id_Entrega=@p0 And Produto=1", IdEntrega)))
            ' An import from a file sends no status calls to the platform.
            Assert.Empty(Status(Id))
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
