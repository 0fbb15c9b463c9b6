' ELREBEX on its stand-in (stubs/platforms/Elrebex.vb), behind the licence check: polling, saved-file
' import, cancel, dispatch and finish. ELREBEX gives no cancellation of its own: its feed only hands
' out new orders.
<Collection("Programa")>
Public Class ElrebexTests

    Private Const Base As String = "https://elrebex.com.br"

    Private Shared Function Pedido(Numero As String) As String
        Return "<PEDIDO><SEQ>1</SEQ><NUMEROPEDIDO>" & Numero & "</NUMEROPEDIDO><DATAHORA>" & Now.ToString("dd/MM/yyyy HH:mm") & "</DATAHORA>" &
               "<NOME>Eva Dias</NOME><ENDERECO>Rua Seis, 60</ENDERECO><BAIRRO>Centro</BAIRRO><CEP>01000-000</CEP><CIDADE>Sao Paulo</CIDADE><ESTADO>SP</ESTADO>" &
               "<OBSERVACAO>sem cebola</OBSERVACAO><FORMAPAGAMENTO>Dinheiro</FORMAPAGAMENTO><TOTALCONTA>30.90</TOTALCONTA><TROCOPARA>0</TROCOPARA>" &
               "<VALORFRETE>5.00</VALORFRETE><ACRESCIMO>0</ACRESCIMO><DESCONTO>0</DESCONTO><APPORIGEM>ELREBEX</APPORIGEM><TELEFONE>1194444" & Numero.Substring(Numero.Length - 4) & "</TELEFONE>" &
               "<PRODUTOS><ITEM><CATEGORIA>LANCHES</CATEGORIA><CODIGOPDV>1</CODIGOPDV><DESCRICAOPRODUTO>X-BURGUER</DESCRICAOPRODUTO><QUANTIDADE>1</QUANTIDADE>" &
               "<QUANTIDADEFRACAO>1</QUANTIDADEFRACAO><PRECOVENDA>25.90</PRECOVENDA><PRECOTOTAL>25.90</PRECOTOTAL><OBSERVACAO>bem passado</OBSERVACAO></ITEM></PRODUTOS></PEDIDO>"
    End Function

    ' The store's key registered, the orders put in, the window set up; the first poll checks
    ' the attendance, the second reads the feed.
    Private Shared Function Prepara(Aprovacao As String, ParamArray Numeros() As String) As Form1
        Plataformas.Stub("DELETE", Base & "/_stub")
        Plataformas.Stub("POST", Base & "/_stub/credentials", New With {.chave = "elx-10"})
        Plataformas.Stub("POST", Base & "/_stub/orders", String.Concat(Numeros.Select(AddressOf Pedido)))
        Dim Principal = Plataformas.Principal("G"c, "ELREBEXChave", "elx-10", "AprovacaoAutomaticaIntegracaoIFoodAPI", Aprovacao)
        Principal.ProcuraPedidosPendentesELREBEX("")
        Principal.ProcuraPedidosPendentesELREBEX("")
        Return Principal
    End Function

    Private Shared Function Chamadas(Numero As String) As String()
        Return Plataformas.Stub("GET", Base & "/_stub/state")("orders").Single(Function(O) CStr(O("numeropedido")) = Numero)("statusCalls").Select(Function(C) CStr(C)).ToArray
    End Function

    ' The poll: the attendance check, then the XML feed; each order accepted with PREPARO, or rejected
    ' with CANCELADO (the ledger row turns C); a third poll finds nothing new.
    <Theory>
    <InlineData("N", True)>
    <InlineData("N", False)>
    <InlineData("S", True)>
    Public Sub Polling_ImportsTheXmlFeed(Aprovacao As String, Aceitar As Boolean)
        Dim A = Plataformas.Novo, B = Plataformas.Novo
        Programa.AceitarPedido = Aceitar
        Dim Principal = Prepara(Aprovacao, A, B)
        Principal.ProcuraPedidosPendentesELREBEX("")

        Assert.Equal(1, Plataformas.Chamadas(Base, "/consulta_atendimento.php").Count)
        Assert.Equal(2, Plataformas.Chamadas(Base, "/consulta_pedidos_xml.php").Count)
        For Each Numero In {A, B}
            Assert.Equal(If(Aceitar, "T", "C"), Entregas.Situacao("Q", Numero))
            Assert.Equal(If(Aceitar, "N 1", " 0"), Entregas.Estado(Numero))
            Assert.Equal({If(Aceitar, "PREPARO", "CANCELADO")}, Chamadas(Numero))
        Next
        Principal.Dispose()
    End Sub

    ' The feed file the poll saved (the order rejected) is imported by "Importar Json". The
    ' import takes a file's first order, and the others not yet in the ledger: files of earlier
    ' polls (one a minute) are removed first.
    <Fact>
    Public Sub SavedFeedFile_IsImported()
        Dim A = Plataformas.Novo
        Programa.AceitarPedido = False
        Dim Pasta = IO.Directory.CreateDirectory(Application.StartupPath & "/ELREBEX")
        For Each F In Pasta.GetFiles("Ped*.XML") : F.Delete() : Next
        Dim Principal = Prepara("N", A)
        Dim Arquivo = Pasta.GetFiles("Ped*.XML").Single.FullName
        Bancada.ImportaArquivo(Principal, "ELREBEX", Arquivo)

        Assert.Equal("S", CStr(Programa.Valor("Select IntegracaoManual From Entrega Where Plataforma='ELREBEX' And NumeroPedidoDelivery=@p0", A)))
        Principal.Dispose()
    End Sub

    ' "Cancelar" with the operator's password and a reason sends CANCELADO.
    <Fact>
    Public Sub Cancel_SendsCancelado()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Programa.Senha = "123"
        Programa.Resposta = "Cliente desistiu do pedido"
        Principal.Button6.PerformClick()

        Assert.Equal({"PREPARO", "CANCELADO"}, Chamadas(A))
        Assert.Equal("C", Entregas.Situacao("Q", A))
        Assert.Equal("C 0", Entregas.Estado(A))
        Principal.Dispose()
    End Sub

    ' "Expedir" sends ENTREGA, "Finalizar" sends FINALIZADO.
    <Fact>
    Public Sub DispatchThenFinish_SendTheirStatuses()
        Dim A = Plataformas.Novo
        Dim Principal = Prepara("S", A)
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.ComboEntregador.SelectedIndex = 0
        Principal.Button7.PerformClick()
        Assert.Equal("E", Entregas.Situacao("Q", A))
        Plataformas.Linha(Principal, A).Cells(0).Value = True
        Principal.Button8.PerformClick()

        Assert.Equal("F", Entregas.Situacao("Q", A))
        Assert.Equal({"PREPARO", "ENTREGA", "FINALIZADO"}, Chamadas(A))
        Principal.Dispose()
    End Sub

End Class
