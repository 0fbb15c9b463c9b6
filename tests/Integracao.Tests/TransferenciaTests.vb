' An integrated delivery moved onto a table/card tab by Termin1.TransformaEntregaEmTermin1, by
' hand (Button17) and on each tick (the automatic transfer).
<Collection("Programa")>
Public Class TransferenciaTests

    ' A Wabiz delivery integrated today (IFood 'T'), two X-BURGUER, listed alone in the grid by
    ' "Procurar"; the cards are free ('L') or deactivated ('D') and hold nothing from earlier runs.
    Private Function Entrega(Principal As Form1, Cartoes As String()) As Integer
        For Each C In Cartoes
            Programa.Executa("Delete From Cartao Where Cartao = @p0", C.Substring(0, 4))
            Programa.Executa("Delete From Termin1 Where MESA = @p0", CInt(C.Substring(0, 4)))
            Programa.Executa("Insert Into Cartao (Cartao, Situac, Sequencia, Codloja) Values (@p0, @p1, 1, 2300)", C.Substring(0, 4), C.Substring(4))
            Tela.PreVenda("Delete From vmx_pedido Where cod_pedido = @p0", CInt(C.Substring(0, 4)))
            Tela.PreVenda("Delete From vmx_pedido_item Where cod_pedido = @p0", CInt(C.Substring(0, 4)))
        Next
        Dim Numero = CInt(800000 + Now.Ticks Mod 100000)
        Programa.Executa("Insert Into Entrega (NUMERO, EMPRESA, CLIENTE, DATAC, SUBTOTAL, DESCONTO, TOTAL, TARIFA, BAIXA, TIPO, NOMCLIENTE, CODLOJA, SITUACAOPGTO, Aplicacao) Values (@p0, '2', 0, @p1, 51.8, 0, 56.8, 5, 'N', 'E', 'CLIENTE MESA', 2300, 'S', 'I')", Numero, Now)
        Dim Id = CInt(Programa.Valor("Select IdEntrega From Entrega Where NUMERO = @p0", Numero))
        Programa.Executa("Insert Into Moventra (id_entrega, NUMERO, PRODUTO, EMPRESA, DATAC, VALOR, QUANT, VALORREAL, NOMEPROD, CANCELA, IMPRESSO, CODLOJA) Values (@p0, @p1, 1, '2', @p2, 25.9, 2, 25.9, 'X-BURGUER', '', 'S', 2300)", Id, Numero, Now)
        Programa.Executa("Insert Into IFood (DataLeitura, DataEfetivacao, Situacao, NumEntrega, IdEntrega, App, IdDelivery, TipoLcto) Values (@p0, @p0, 'T', @p1, @p2, 'W', @p3, 'E')", Now, Numero, Id, "TR-" & Numero)
        Principal.TxNumeroEntrega.Text = Numero.ToString
        Principal.Button3.PerformClick()
        Principal.TxNumeroEntrega.Text = ""
        Assert.Equal("Wabiz Integrada", Principal.DataGridView1.Rows(0).Cells(1).Value & " " & Principal.DataGridView1.Rows(0).Cells(2).Value)
        Return Id
    End Function

    ' One ticked row, the password of an operator allowed to post on tables, the card typed
    ' next: the items go to the card's tab (Termin1, and vmx_pedido/_item in PreVendaConfianca
    ' when the start was given a Vmx store), the delivery is closed (Entrega, Moventra, MOVIM) and
    ' the ledger and grid say "Transferida".
    <Fact>
    Public Sub DeliveryIsTransferredOntoTheTypedCard()
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Dim Id = Entrega(Principal, {"9051L"})
        Dim VmxAntes = Vmx, NumAntes = NumVmx
        Vmx = True
        NumVmx = "5"
        Try
            Principal.DataGridView1.Rows(0).Cells(0).Value = True
            Programa.Senhas.Enqueue("123")
            Programa.Senhas.Enqueue("9051")
            Principal.Button17.PerformClick()

            Assert.True(Programa.Viu("Operação Efetuada Com Sucesso"))
            Assert.Equal("Transferida", Principal.DataGridView1.Rows(0).Cells(2).Value)
            Assert.Equal("9051 5 T", Programa.Valor("Select Mesa + ' ' + Fase + ' ' + Tipo From Entrega Where IdEntrega = @p0", Id))
            Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Termin1 Where CARTAO = '9051   1' And PROD = 1 And QUANT = 2 And VALOR = 25.9 And MESA = 9051")))
            Assert.Equal("U", Programa.Valor("Select Situac From Cartao Where Cartao = '9051'"))
            Assert.Equal("C", Programa.Valor("Select Cancela From Moventra Where id_entrega = @p0", Id))
            Assert.Equal("Transformado em Lcto em Mesa/Cartão Consumo", Programa.Valor("Select MOTIVO From MOVIM Where cartao = (Select Cast(NUMERO As Varchar) From Entrega Where IdEntrega = @p0)", Id))
            Assert.Equal("A Transferido Para Mesa/Cartao: 9051", Programa.Valor("Select Situacao + ' ' + Motivo From IFood Where IdEntrega = @p0", Id))
            Assert.Equal(Id, CInt(Tela.PreVenda("Select IdEntrega From vmx_pedido Where cod_pedido = 9051 And cod_loja = 5")))
            Assert.Equal(1, CInt(Tela.PreVenda("Select Count(*) From vmx_pedido_item Where cod_pedido = 9051 And cod_loja = 5 And cod_mercadoria = '00000000000000001' And quantidade = 2 And OrigemDaVenda = '1'")))
        Finally
            Vmx = VmxAntes
            NumVmx = NumAntes
            Principal.Timer1.Enabled = False
        End Try
    End Sub

    ' With automatic transfer on (Config, read at login) each integrated row goes to the next
    ' usable card of the range: the deactivated 9061 is passed over, 9062 takes it, and the
    ' current number wraps to the start of the range.
    <Fact>
    Public Sub TickTransfersIntegratedDeliveryToTheNextUsableCard()
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Dim Guardado = Tela.Config()
        Try
            Programa.Executa("Update Config Set TransferenciaAutomaticaEntregaParaMesaCartao = 'S', NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega = 9061, NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega = 9062, NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = 0")
            PegaPastasConfig()
            Dim Id = Entrega(Principal, {"9061D", "9062L"})
            ' As Timer1_Tick calls it for an integrated row that is not iFood's.
            Principal.TransferenciaAutomaticaParaMesaCartao(0)

            Assert.Equal("Transferida", Principal.DataGridView1.Rows(0).Cells(2).Value)
            Assert.Equal("Transferido Para Mesa/Cartao: 9062", Principal.DataGridView1.Rows(0).Cells(11).Value)
            Assert.Equal("9062", Programa.Valor("Select Mesa From Entrega Where IdEntrega = @p0", Id))
            Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Termin1 Where MESA = 9062")))
            Assert.Equal(9061, CInt(Programa.Valor("Select NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega From Config")))
            Assert.Equal("A", Programa.Valor("Select Situacao From IFood Where IdEntrega = @p0", Id))
        Finally
            Tela.Restaura(Guardado)
            PegaPastasConfig()
            Principal.Timer1.Enabled = False
        End Try
    End Sub

End Class
