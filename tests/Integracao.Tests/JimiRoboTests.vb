' JimiRobo (polling and the catalogue sync) on its stand-in (stubs/platforms/JimiRobo.vb),
' Config.IpPortaJimiRobo pointed at it, behind the licence check.
<Collection("Programa")>
Public Class JimiRoboTests

    Private Const Base As String = "http://jimirobo.stand-in"
    ''' <summary>
    ''' The table number is used both as the Cartao key and as Termin1.Mesa. Prepara deletes and
    ''' re-inserts its rows, so rows left by an earlier run cannot change the counts asserted below.
    ''' </summary>
    Private Const Comanda As Integer = 9104

    Private Shared Function Prepara() As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.token = "jr10"})
        Programa.Executa("Delete From Cartao Where Cartao=@p0", ColocaEspaco(Comanda.ToString, 4))
        Programa.Executa("Delete From Termin1 Where Mesa=@p0", Comanda)
        ' Opens a card ('U', sequence 1, store 2300) for the table, so the poll has a tab to put
        ' the ordered items on.
        Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Codloja, Comissao, Conta, Item) Values (@p0, 'U', 1, 2300, 'S', '', 10)", ColocaEspaco(Comanda.ToString, 4))
        Return Plataformas.Principal("P"c, "TokenJimiRobo", "jr10", "IpPortaJimiRobo", Base)
    End Function

    ' The poll: the items ordered at the table go onto the tab in Termin1 with the kitchen's print flags
    ' and an IFood row (App 0); a tab closed in the point of sale is sent back once.
    <Fact>
    Public Sub Polling_PutsTheTablesItemsOnTheTabAndSendsClosedTabs()
        Dim Principal = Prepara()
        ' Worked number: quantity 2 with valorTotal 51.8 must be stored as Valor 25.9, the unit
        ' price, which the Termin1 count below checks.
        Plataformas.Stub("POST", Base & "/_stub/orders", New With {.codProdutoErp = "1", .quantidade = 2, .valorTotal = 51.8, .comanda = Comanda.ToString})
        Dim IdCaixa = Programa.Valor("Select Max(B.IdCaixa) From Caixa B Inner Join Config C On C.CData=B.DataCaixa")
        ' Flags the tab for sending its closing. The key is the card text followed by "   1", and
        ' the same string is read back at the end to see the flag turned to 'N'.
        Programa.Executa("Insert Into UData (Cartao, IdCaixa, EnviarFechamentoMesaParaJimiRobo) Values (@p0, @p1, 'S')", ColocaEspaco(Comanda.ToString, 4) & "   1", IdCaixa)
        Principal.ProcuraPedidosPendentesJimiRobo("")
        ' The second poll must not repeat the work. The assertions still expect one Termin1 row
        ' and a single closed tab.
        Principal.ProcuraPedidosPendentesJimiRobo("")

        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Termin1 Where Mesa=@p0 And Prod=1 And Quant=2 And Valor=25.9 And Impresso='N' And Tipo='C'", Comanda)))
        Dim IdTermin1 = CStr(Programa.Valor("Select Max(IdTermin1) From Termin1 Where Mesa=@p0", Comanda))
        Assert.Equal("T", CStr(Programa.Valor("Select Situacao From IFood Where App='0' And IdDelivery=@p0 And NumEntrega=@p1", IdTermin1, Comanda)))
        Dim Estado = Plataformas.Stub("GET", Base & "/_stub/state")
        Assert.Empty(Estado("waiting"))
        Assert.Equal({Comanda.ToString("0000")}, Estado("closedTabs").Select(Function(C) CStr(C)).ToArray)
        Assert.Equal("N", CStr(Programa.Valor("Select EnviarFechamentoMesaParaJimiRobo From UData Where Cartao=@p0", ColocaEspaco(Comanda.ToString, 4) & "   1")))
        Principal.Dispose()
    End Sub

    ' The robot's catalogue listed, a local product transferred to it, then deleted from it.
    <Fact>
    Public Sub Catalogue_ListTransferAndDelete()
        Dim Principal = Prepara()
        Dim Config As New FrmConfigJimiRobo
        Config.Show()
        Programa.Espera(200)
        Config.Button5.PerformClick()
        ' Ticks column 0 of the grid row whose column 1 holds product code 1.
        Config.DataGridItens.Rows.Cast(Of DataGridViewRow).First(Function(L) CInt(L.Cells(1).Value) = 1).Cells(0).Value = True
        Config.Button3.PerformClick()
        Dim Catalogo = Plataformas.Stub("GET", Base & "/_stub/state")("catalogue")
        Assert.Equal("1", CStr(Catalogo.Single()("codigoProdutoErp")))
        Assert.Equal(25.9, CDbl(Catalogo.Single()("preco")), 2)

        Config.Button5.PerformClick()
        Assert.Equal("X-BURGUER", CStr(Config.DataGridItensJimiRobo.Rows(0).Cells(2).Value))
        Config.DataGridItensJimiRobo.Rows(0).Cells(0).Value = True
        Config.Button4.PerformClick()

        Assert.Empty(Plataformas.Stub("GET", Base & "/_stub/state")("catalogue"))
        ' Order of calls: Button5 lists, Button3 transfers, Button5 lists again and Button4
        ' deletes. Only the delete uses the v2 path.
        Assert.Equal({"GET /thirdpartycontroller/v3/produto", "POST /thirdpartycontroller/v3/produto", "GET /thirdpartycontroller/v3/produto", "DELETE /thirdpartycontroller/v2/produto"},
                     Plataformas.Chamadas(Base, "/thirdpartycontroller/").ToArray)
        Config.Dispose()
        Principal.Dispose()
    End Sub

End Class
