' ZENVAFEN (polling, cancel, dispatch, counter pickup, finish and saved-file import) against the
' stand-in of stubs/platforms/Zenvafen.vb.
<Collection("Programa")>
Public Class ZenvafenTests

    Private Const Url As String = "https://api.ccmpedidoonline.com.br"

    Private Shared Function Pedido(Nro As String, Filial As String, Optional Retira As String = "0", Optional Agenda As String = "") As String
        Return $"<pedido><nroPedido>{Nro}</nroPedido><retira>{Retira}</retira><ValorTotal>35.90</ValorTotal><ValorTaxa>4.00</ValorTaxa>" &
               $"<TrocoPara>0.00</TrocoPara><CodPdvPagamento>DIN</CodPdvPagamento><CodigoFilial>{Filial}</CodigoFilial>" &
               $"<DataHoraPedido>{Now:yyyy-MM-dd HH:mm:ss}</DataHoraPedido>{Agenda}" &
               $"<cliente><codigo>{Nro}</codigo><nome>CLIENTE {Nro}</nome><email>c@x.com</email><telefone>11999990000</telefone></cliente>" &
               "<endereco><rua>RUA A</rua><numero>10</numero><bairro>CENTRO</bairro><cidade>SAO PAULO</cidade><estado>SP</estado><cep>01000000</cep></endereco>" &
               "<itens><item><Codigo>9</Codigo><CodPdv>1</CodPdv><Descricao>X-BURGUER</Descricao><Quantidade>1</Quantidade><ValorUnit>25.90</ValorUnit><ObsItem>SEM CEBOLA</ObsItem></item>" &
               "<item><Codigo>8</Codigo><CodPdv>3</CodPdv><Descricao>REFRI</Descricao><Quantidade>1</Quantidade><ValorUnit>6.00</ValorUnit></item></itens></pedido>"
    End Function

    ' Form1 with a store of its own on the stand-in; the order Nro is put in for it.
    Private Shared Function Abre(Nro As String, Optional Automatica As Boolean = False, Optional Retira As String = "0", Optional Agenda As String = "") As Form1
        Dim Token = "zv" & Nro
        Plataformas.Stub("POST", Url & "/_stub/credentials", $"{{""token"":""{Token}"",""codFilial"":""F{Nro}""}}")
        Plataformas.Stub("POST", Url & "/_stub/orders", Pedido(Nro, "F" & Nro, Retira, Agenda))
        Return Integracoes.Principal("2", "ZENVAFENToken", Token, "CodigoFilialZENVAFEN", "F" & Nro,
                                           "AprovacaoAutomaticaIntegracaoIFoodAPI", If(Automatica, "S", "N"))
    End Function

    Private Shared Function Chamadas(Nro As String) As List(Of String)
        Return Plataformas.Chamadas(Url, "/wsccm", True).Where(Function(C) C.Contains(Nro)).ToList
    End Function

    ' The poll: heartbeat and feed; the operator accepts (or the automatic approval does) and the order is
    ' saved with its items, the ledger row 'T', the import confirmed and the customer told; a
    ' rejected order is refused on the platform and its ledger row ends cancelled. The emptied feed
    ' then reads as no orders.
    <Theory>
    <InlineData(True, False)>
    <InlineData(False, False)>
    <InlineData(False, True)>
    Public Sub PollImportsAcceptedOrRefusesRejectedOrder(Aceita As Boolean, Automatica As Boolean)
        Dim Nro = Plataformas.Novo
        Dim Frm = Abre(Nro, Automatica)
        Try
            Programa.AceitarPedido = Aceita
            Frm.ProcuraPedidosPendentesZENVAFEN("", False)
            Assert.Contains(Plataformas.Chamadas(Url, "/wsccm_v2.php", True), Function(C) C.Contains("Ping&codFilial=F" & Nro))
            Dim Feito = Chamadas(Nro)
            If Aceita Or Automatica Then
                Dim Id = CLng(Programa.Valor("Select IdEntrega From Entrega Where NumeroPedidoDelivery=@p0", Nro))
                Assert.Equal(35.9, CDbl(Programa.Valor("Select Total From Entrega Where IdEntrega=@p0", Id)))
                Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra Where Id_Entrega=@p0 And Impresso='N'", Id)))
                Assert.Equal("T", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='C'", Nro))
                Assert.Contains(Feito, Function(C) C.StartsWith("GET /wsccm.php?token=zv" & Nro & "&import=" & Nro & " 200 "))
                Assert.Contains(Feito, Function(C) C.Contains("funcao=pushCliente"))
                Frm.ProcuraPedidosPendentesZENVAFEN("", False)
                Assert.DoesNotContain(Frm.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(L) CStr(L.Cells(2).Value) Like "Falha*")
            Else
                Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Nro)))
                Assert.Equal("C", Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='C'", Nro))
                Assert.Contains(Feito, Function(C) C.Contains("funcao=recusarPedido&pedido=" & Nro & "&msg=Cancelado%20Pelo%20Operador%20Com%20Senha 200"))
                ' The refused order comes back in the feed as "Pedido Recusado" and is taken off it.
                Frm.ProcuraPedidosPendentesZENVAFEN("", False)
                Assert.Contains(Chamadas(Nro), Function(C) C.StartsWith("GET /wsccm.php?token=zv" & Nro & "&import=" & Nro & " 200 "))
                Assert.Equal(0, CInt(Programa.Valor("Select Count(*) From Entrega Where NumeroPedidoDelivery=@p0", Nro)))
            End If
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' The poll: a scheduled order (a day past the 12th) is saved with that day and hour for the delivery.
    <Fact>
    Public Sub ScheduledOrderKeepsItsDayAndHour()
        Dim Nro = Plataformas.Novo, Mes = Today.AddMonths(1), Dia = New Date(Mes.Year, Mes.Month, 20)
        Dim Frm = Abre(Nro, True, , $"<Agendamento>1</Agendamento><DataAgendamento>{Dia:yyyy-MM-dd}</DataAgendamento><HoraAgendamento>20:30</HoraAgendamento>")
        Try
            Frm.ProcuraPedidosPendentesZENVAFEN("", False)
            Assert.Equal(Dia, CDate(Programa.Valor("Select DataEntrega From Entrega Where NumeroPedidoDelivery=@p0", Nro)).Date)
            Assert.Equal("20:30", Programa.Valor("Select Hora From Entrega Where NumeroPedidoDelivery=@p0", Nro))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' An order taken by the poll with the automatic approval, ticked in the grid.
    Private Shared Function Importado(Nro As String, Optional Retira As String = "0") As Form1
        Dim Frm = Abre(Nro, True, Retira)
        Frm.ProcuraPedidosPendentesZENVAFEN("", False)
        Plataformas.Linha(Frm, Nro, True)
        Return Frm
    End Function

    Private Shared Function Situacao(Nro As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where IdDelivery=@p0 And App='C'", Nro))
    End Function

    ' The operator cancels with the password and a reason; the order is refused on the platform,
    ' the customer told, and the delivery cancelled in the point of sale.
    <Fact>
    Public Sub CancelRefusesOnThePlatformAndCancelsTheDelivery()
        Dim Nro = Plataformas.Novo
        Dim Frm = Importado(Nro)
        Try
            Programa.Senha = "123"
            Programa.Resposta = "Cliente desistiu do pedido"
            Frm.Button6.PerformClick()
            Assert.Equal("C", Situacao(Nro))
            Assert.Equal("C", Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Nro))
            Dim Feito = Chamadas(Nro)
            Assert.Contains(Feito, Function(C) C.Contains("funcao=recusarPedido&pedido=" & Nro & "&msg=Cliente%20desistiu%20do%20pedido 200"))
            Assert.Contains(Feito, Function(C) C.Contains("funcao=pushCliente&msgPush=Pedido%20Cancelado"))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' Dispatched with a courier (updateStatus 5), then finished (updateStatus 6).
    <Fact>
    Public Sub DispatchAndFinishUpdateTheStatusOnThePlatform()
        Dim Nro = Plataformas.Novo
        Dim Frm = Importado(Nro)
        Try
            Frm.ComboEntregador.SelectedIndex = 0
            Frm.Button7.PerformClick()
            Assert.Equal("E", Situacao(Nro))
            Assert.Equal("S", Programa.Valor("Select Expedido From Entrega Where NumeroPedidoDelivery=@p0", Nro))
            Assert.Contains(Chamadas(Nro), Function(C) C.StartsWith("GET /wsccm.php?token=zv" & Nro & "&funcao=updateStatus&pedido=" & Nro & "&valor=5 200"))
            Plataformas.Linha(Frm, Nro, True)
            Frm.Button8.PerformClick()
            Assert.Equal("F", Situacao(Nro))
            Assert.Contains(Chamadas(Nro), Function(C) C.StartsWith("GET /wsccm.php?token=zv" & Nro & "&funcao=updateStatus&pedido=" & Nro & "&valor=6 200"))
            Assert.Contains("Entregue", Plataformas.Stub("GET", Url & "/_stub/state").ToString)
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' A counter pickup marked collected makes the dispatch call without a courier.
    <Fact>
    Public Sub PickupCollectedUpdatesTheStatusOnThePlatform()
        Dim Nro = Plataformas.Novo
        Dim Frm = Importado(Nro, "1")
        Try
            Frm.Button19.PerformClick()
            Assert.Equal("E", Situacao(Nro))
            Assert.Contains(Chamadas(Nro), Function(C) C.Contains("funcao=updateStatus&pedido=" & Nro & "&valor=5 200"))
        Finally
            Integracoes.Fecha(Frm)
        End Try
    End Sub

    ' A saved feed file is imported with no call to the platform.
    <Fact>
    Public Sub SavedFeedFileIsImported()
        Dim Nro = Plataformas.Novo
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath, "Ped" & Nro & ".Json")
        IO.File.WriteAllText(Arquivo, "<pedidos>" & vbLf & Pedido(Nro, "F0") & vbLf & "</pedidos>")
        Dim Frm = Integracoes.Principal("2")
        Try
            Bancada.ImportaArquivo(Frm, "ZENVAFEN", Arquivo)
            Assert.Equal(2, CInt(Programa.Valor("Select Count(*) From Moventra A Inner Join Entrega B On A.Id_Entrega=B.IdEntrega Where B.NumeroPedidoDelivery=@p0", Nro)))
            Assert.Equal("T", Situacao(Nro))
            Assert.Empty(Chamadas(Nro))
        Finally
            Integracoes.Fecha(Frm)
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
