Imports Newtonsoft.Json.Linq

' GloriaFood on its stand-in (stubs/platforms/GloriaFood.vb), behind the licence check: polling and
' saved-file import.
<Collection("Programa")>
Public Class GloriaFoodTests

    ''' <summary>
    ''' Every stub setup and every call count in this class is keyed on this host.
    ''' </summary>
    Private Const Base As String = "https://pos.globalfoodsoft.com"

    ''' <summary>
    ''' Builds one order as an anonymous object. With the default Total of 30.9 against the fixed
    ''' sub_total_price of 25.9, the total is above the subtotal, so no discount applies. Passing
    ''' 20.9 gives 25.9 - 20.9 = 5.0 as the discount. client_id is prefixed with "gf" so each order
    ''' carries its own client.
    ''' </summary>
    Private Shared Function Pedido(Id As String, Status As String, Optional Total As Double = 30.9) As Object
        Return New With {.id = Id, .type = "delivery", .status = Status, .accepted_at = Now.ToString("yyyy-MM-dd HH:mm:ss"), .client_id = "gf" & Id,
            .client_first_name = "Bia", .client_last_name = "Lima", .client_email = "bia@exemplo.com", .client_phone = "+5511999990000",
            .client_address = "Rua Um, 5", .client_address_parts = New With {.city = "São Paulo", .zipcode = "01000-000", .more_address = ""},
            .payment = "CASH", .total_price = Total, .sub_total_price = 25.9, .instructions = "",
            .items = {New With {.id = 1, .name = "X-BURGUER (1)", .instructions = "", .type = "item", .price = 25.9, .total_item_price = 25.9, .quantity = 1, .options = New Object() {}}}}
    End Function

    ''' <summary>
    ''' Each test calls this first, so the DELETE on the stub root runs before that test posts its
    ''' orders. The key given to Form1 is the one registered as credentials just before. Aprovacao
    ''' fills the automatic-approval setting.
    ''' </summary>
    Private Shared Function Prepara(Aprovacao As String) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.key = "gfkey10"})
        Return Plataformas.Principal("L"c, "AuthorizationGloriaFood", "gfkey10", "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
    End Function

    ' The poll: the pop hands out the orders once; only accepted and pending ones are taken, accepted
    ' (dialog or automatic) or rejected.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Pop_TakesAcceptedAndPendingOrders(Aprovacao As String, Aceitar As Boolean)
        Dim Principal = Prepara(Aprovacao)
        Dim A = Plataformas.Novo, P = Plataformas.Novo, C = Plataformas.Novo
        ' Three orders come in one pop. Only the accepted and pending ones should reach the
        ' ledger; the canceled one must leave no row.
        Plataformas.Stub("POST", Base & "/_stub/orders", {Pedido(A, "accepted"), Pedido(P, "pending"), Pedido(C, "canceled")})
        ' AceitarPedido is the operator's answer when the dialog opens. With automatic approval
        ' "S" only the accepting case is run.
        Programa.AceitarPedido = Aceitar
        Principal.ProcuraPedidosPendentesGloriaFood("")
        ' The second poll must bring nothing new. The pop hands the orders out once, so the
        ' single-row counts below would break if an order were taken twice.
        Principal.ProcuraPedidosPendentesGloriaFood("")

        For Each Id In {A, P}
            ' The GloriaFood ledger rows use App 'K'. 'T' marks an accepted order and 'R' a
            ' rejected one, and only an accepted order gets an Entrega row.
            Assert.Equal(If(Aceitar, "T", "R"), CStr(Programa.Valor("Select Situacao From IFood Where App='K' And IdDelivery=@p0", Id)))
            Assert.Equal(If(Aceitar, 1, 0), CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='GloriaFood' And NumeroPedidoDelivery=@p0", Id)))
        Next
        Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From IFood Where IdDelivery=@p0", C)))
        ' There is one pop call for each of the two polls.
        Assert.Equal(2, Plataformas.Chamadas(Base, "/pos/order/pop").Count)
        ' Nothing may be left waiting on the stub after the polls.
        Assert.Empty(Plataformas.Stub("GET", Base & "/_stub/state")("waiting"))
        Principal.Dispose()
    End Sub

    ' A total below the subtotal is stored as the order's discount.
    <Fact>
    Public Sub TotalBelowTheSubtotal_IsStoredAsTheDiscount()
        Dim Principal = Prepara("S")
        Dim A = Plataformas.Novo
        ' A total of 20.9 against the 25.9 subtotal should be stored as a 5.0 discount.
        Plataformas.Stub("POST", Base & "/_stub/orders", Pedido(A, "accepted", 20.9))
        Principal.ProcuraPedidosPendentesGloriaFood("")

        ' The final argument compares to two decimal places, which absorbs floating-point error in
        ' 25.9 - 20.9.
        Assert.Equal(5.0, CDbl(Programa.Valor("Select Desconto From Entrega Where Plataforma='GloriaFood' And NumeroPedidoDelivery=@p0", A)), 2)
        Principal.Dispose()
    End Sub

    ' An order whose mapping fails (no item list) is logged as a failure and inserts no delivery; the
    ' next order of the same pop is still taken.
    <Fact>
    Public Sub OrderThatFailsToMap_IsLoggedAndNotInserted()
        Dim Principal = Prepara("S")
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        ' The order goes through a JObject so that items can be set to null, which the anonymous
        ' type cannot hold.
        Dim SemItens = JObject.FromObject(Pedido(A, "accepted"))
        SemItens("items") = Nothing
        ' The bad order is placed first, so B being imported proves the loop goes on after a
        ' failed mapping.
        Plataformas.Stub("POST", Base & "/_stub/orders", New JArray(SemItens, JObject.FromObject(Pedido(B, "accepted"))))
        Principal.ProcuraPedidosPendentesGloriaFood("")

        Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='GloriaFood' And NumeroPedidoDelivery=@p0", A)))
        ' Column 2 of the request grid holds the log text, and a failed mapping is written with
        ' the "FALHA - " prefix.
        Assert.Contains(Principal.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(L) CStr(L.Cells(2).Value).StartsWith("FALHA - "))
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Entrega Where Plataforma='GloriaFood' And NumeroPedidoDelivery=@p0", B)))
        Principal.Dispose()
    End Sub

    ' The order file the pop saved (the order rejected) is imported by "Importar Json".
    <Fact>
    Public Sub SavedOrderFile_IsImported()
        ' With no automatic approval and the operator refusing, the order is rejected, but the pop
        ' still saves its file under StartupPath/GloriaFood/<id>.Json.
        Dim Principal = Prepara("N")
        Dim A = Plataformas.Novo
        Plataformas.Stub("POST", Base & "/_stub/orders", Pedido(A, "accepted"))
        Programa.AceitarPedido = False
        Principal.ProcuraPedidosPendentesGloriaFood("")
        Bancada.ImportaArquivo(Principal, "GloriaFood", Application.StartupPath & "/GloriaFood/" & A & ".Json")

        ' IntegracaoManual 'S' marks the delivery as having come from the file import and not from
        ' the poll.
        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='GloriaFood' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

End Class
