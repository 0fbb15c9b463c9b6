Imports MySql.Data.MySqlClient

' Store 2204's order mirror: an accepted order is also written to
' EntregaAPI and MoventraAPI on MySQL (pedidos.example, BANCO), the MariaDB that
' 003_Integracao/db/mariadb.sh starts.
<Collection("Programa")>
Public Class EspelhoMySqlTests

    ' A Neemo order, accepted automatically, with the store code 2204: the order and its two items.
    <Fact>
    Public Sub Loja2204_ImportWritesEntregaAPIAndMoventraAPI()
        Dim Id = Plataformas.Novo
        Dim Frm = NeemoTests.Abre(Id, True)
        Dim Loja = VCodLoja
        Using Cn As New MySqlConnection("server=pedidos.example; user id=USUARIO; password=SENHA; database=BANCO"), Cmd As New MySqlCommand("Delete From EntregaAPI; Delete From MoventraAPI", Cn)
            Try
                ' The tests' SQL Server starts afresh, so its IdEntrega may stand in the mirror
                ' from an earlier run, where the program would update that row instead.
                Cn.Open()
                Cmd.ExecuteNonQuery()
                VCodLoja = 2204
                Frm.ProcuraPedidosPendentesNeemo("")
                Cmd.CommandText = "Select Concat_WS(' ', IDENTREGA, NumeroPedidoDelivery, Delivery, TOTAL, CODLOJA) From EntregaAPI"
                Dim IdEntrega = Programa.Valor("Select IdEntrega From IFood Where IdDelivery=@p0 And App='N' And Situacao='T'", Id)
                Assert.Equal($"{IdEntrega} {Id} N 36.90 2204", CStr(Cmd.ExecuteScalar))
                Cmd.CommandText = "Select Group_Concat(Concat_WS(' ', id_entrega, PRODUTO, VALOR) Order By PRODUTO) From MoventraAPI"
                Assert.Equal($"{IdEntrega} 1 25.90,{IdEntrega} 3 6.00", CStr(Cmd.ExecuteScalar))
            Finally
                VCodLoja = Loja
                Integracoes.Fecha(Frm)
            End Try
        End Using
    End Sub

End Class
