' Foody Delivery, the courier logistics the point of sale's deliveries are sent to (by the poll,
' the status sync and "Importar Json"), on its stand-in (stubs/platforms/FoodyDelivery.vb), behind
' the licence check.
<Collection("Programa")>
Public Class FoodyDeliveryTests
    Implements IDisposable

    Private Const Base As String = "https://app.foodydelivery.com"

    ' A delivery of today typed in the point of sale (NumeroPedidoDelivery holds the test's own
    ' id), numbered past the small ids of other platforms' orders (the status sync finds the ledger
    ' row by the id alone, and Foody Delivery's id is the Numero); returns its Numero.
    Private Shared Function Entrega(Id As String, Optional Retirar As String = "N", Optional Expedido As String = "N") As Integer
        Programa.Executa("Insert Into Entrega (Empresa, Numero, Cliente, DataC, DataEntrega, Hora, SubTotal, Desconto, Tarifa, Total, Troco, Forma, SituacaoPgto, " &
                         "NomCliente, Nome, Fone, Endereco, Bairro, Cidade, UF, Obs, ObsCli, Baixa, Tipo, RetirarBalcao, Expedido, PedidoFinalizado, NumeroPedidoDelivery, " &
                         "CodLoja, Aplicacao, Entregador, Fase) Select 'W', Case When IsNull(Max(Numero), 0) < 100000 Then 100000 Else Max(Numero) + 1 End, 0, @p0, @p0, '12:00', 25.90, 0, 5, 30.90, 0, '01   30,90', 'N', " &
                         "'Gil Sá', 'Gil Sá', '11922221111', 'Rua Oito, 80 - ap 1', 'Centro', 'São Paulo', 'SP', '', '', 'N', '0', @p1, @p2, 'S', @p3, 2300, 'T', 0, '0' From Entrega",
                         Now.Date, Retirar, Expedido, Id)
        Return CInt(Programa.Valor("Select Numero From Entrega Where NumeroPedidoDelivery=@p0", Id))
    End Function

    ' Polling sends every delivery of the day: the ledger rows it wrote (App Y) go, so that no other
    ' test's status sync meets them.
    Public Sub Dispose() Implements IDisposable.Dispose
        Programa.Executa("Delete From IFood Where App='Y'")
    End Sub

    Private Shared Function Prepara(Optional AposExpedicao As String = "N") As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.token = "fd-token"})
        Return Plataformas.Principal("I"c, "TokenFoodyDelivery", "fd-token", "FoodDeliveryEnviarEntregaAposExpedicao", AposExpedicao)
    End Function

    ' The orders Foody Delivery holds for a delivery's Numero.
    Private Shared Function NaFoody(Numero As Integer) As List(Of Newtonsoft.Json.Linq.JToken)
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders").Where(Function(O) CStr(O("id")) = Numero.ToString).ToList
    End Function

    Private Shared Function Enviada(Numero As Integer) As String
        Return CStr(Programa.Valor("Select EnviadaFoodyDelivery From Entrega Where Numero=@p0", Numero)) & " " & CStr(Programa.Valor("Select UIdFoodDelivery From Entrega Where Numero=@p0", Numero))
    End Function

    ' The poll: the day's deliveries but counter pickups are sent (with
    ' FoodDeliveryEnviarEntregaAposExpedicao only dispatched ones), each marked sent with its uid and a
    ' ledger row L, App Y; a delivery changed in the point of sale afterwards (EnviadaFoodyDelivery A)
    ' is sent again with PUT.
    <Theory>
    <InlineData("N")>
    <InlineData("S")>
    Public Sub Polling_SendsTheDaysDeliveries(AposExpedicao As String)
        Dim Aberta = Entrega(Plataformas.Novo), Expedida = Entrega(Plataformas.Novo, Expedido:="S"), Balcao = Entrega(Plataformas.Novo, "S")
        Dim Principal = Prepara(AposExpedicao)
        Principal.ProcuraPedidosPendentesFoodyDelivery(0)

        Assert.Equal(If(AposExpedicao = "N", 1, 0), NaFoody(Aberta).Count)
        Assert.Empty(NaFoody(Balcao))
        Dim Uid = CStr(NaFoody(Expedida).Single()("uid"))
        Assert.Equal("S " & Uid, Enviada(Expedida))
        Assert.Equal("L", CStr(Programa.Valor("Select Situacao From IFood Where App='Y' And IdDelivery=@p0 And Arquivo=@p1", Expedida.ToString, Uid)))
        Programa.Executa("Update Entrega Set EnviadaFoodyDelivery='A' Where Numero=@p0", Expedida)
        Principal.ProcuraPedidosPendentesFoodyDelivery(0)

        Assert.Equal(2, NaFoody(Expedida).Single()("sent").Count)
        Assert.Equal({"PUT /rest/1.2/orders/" & Uid}, Plataformas.Chamadas(Base, Uid))
        Principal.Dispose()
    End Sub

    ' Once the courier is on the way (status dispatched, with the courier), the status sync
    ' dispatches the delivery in the point of sale with the courier of that name.
    <Fact>
    Public Sub StatusSync_DispatchesWhenTheCourierIsOnTheWay()
        Dim Numero = Entrega(Plataformas.Novo)
        Dim Principal = Prepara()
        Principal.ProcuraPedidosPendentesFoodyDelivery(0)
        Dim Uid = CStr(NaFoody(Numero).Single()("uid"))
        Principal.ProcuraEntregasParaCancelarExpedirFinalizar()
        Assert.Equal("N", CStr(Programa.Valor("Select Expedido From Entrega Where Numero=@p0", Numero)))
        Plataformas.Stub("POST", Base & "/_stub/orders/" & Uid & "/status", New With {.status = "dispatched", .courier = New With {.courierName = "Entregador"}})
        Principal.ProcuraEntregasParaCancelarExpedirFinalizar()

        Assert.Equal("S", CStr(Programa.Valor("Select Expedido From Entrega Where Numero=@p0", Numero)))
        Assert.Equal(2, CInt(Programa.Valor("Select Entregador From Entrega Where Numero=@p0", Numero)))
        Assert.Equal(2, Plataformas.Chamadas(Base, "/orders/" & Uid).Count)
        Principal.Dispose()
    End Sub

    ' "Importar Json" with "FoodyDelivery": the ticked row's delivery is sent again, as a new order.
    <Fact>
    Public Sub ImportJson_ResendsTheTickedRows()
        Dim Numero = Entrega(Plataformas.Novo)
        Dim Principal = Prepara()
        Principal.ProcuraPedidosPendentesFoodyDelivery(0)
        Principal.DataGridView1.Rows.Cast(Of DataGridViewRow).Last(Function(L) CStr(L.Cells(1).Value) = "Foody Delivery" AndAlso CInt(L.Cells(8).Value) = Numero).Cells(0).Value = True
        Principal.ComboBox1.Text = "FoodyDelivery"
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Principal.Button9.PerformClick()

        Dim Pedidos = NaFoody(Numero)
        Assert.Equal(2, Pedidos.Count)
        Assert.Equal("S " & CStr(Pedidos(1)("uid")), Enviada(Numero))
        Principal.Dispose()
    End Sub

End Class
