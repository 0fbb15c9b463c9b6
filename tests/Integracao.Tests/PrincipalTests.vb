Imports System.Reflection

' The main window (start without importing, load, search, raw JSON, pause, the deliveries typed in
' the point of sale, the licence heartbeat), opened with the globals FrmLogin leaves.
<Collection("Programa")>
Public Class PrincipalTests

    Private Shared Function Abre() As Form1
        Programa.ConfigDoInicio()
        Operador = "1" : VCodLoja = 2300 : FonteDeIntegracao = Space(26) : IntegrarPedidos = False
        Dim F As New Form1
        F.DataNeemo.Text = Now.ToShortDateString : F.HoraNeemo.Text = "00:00:00"
        F.Show()
        Programa.Espera(300)
        Return F
    End Function


    ' A delivery as an integration leaves it: Entrega, its item, and the IFood ledger row 'T'.
    Private Shared Function NovoPedido(IdDelivery As String, Cliente As String) As Long
        Dim Numero = CLng(Programa.Valor("Select IsNull(Max(Numero),0) + 1 From Entrega"))
        Dim Id = CLng(Programa.Valor("Insert Into Entrega (Numero, NomCliente, DataC, Total, Forma, FormaCartao, Aplicacao, Baixa, Expedido, Delivery) Values (@p0, @p1, GetDate(), 31.9, '05   31,90', '001', 'I', 'N', 'N', 'W'); Select Scope_Identity()",
                                     Numero, Cliente))
        Programa.Executa("Insert Into Moventra (id_entrega, Numero, Produto, NomeProd, Quant, Valor) Values (@p0, @p1, 1, 'X-BURGUER', 1, 25.9)", Id, Numero)
        Programa.Executa("Insert Into IFood (DataLeitura, DataEfetivacao, Situacao, NumEntrega, IdEntrega, App, IdDelivery, TipoLcto, JSon) Values (GetDate(), GetDate(), 'T', @p0, @p1, 'W', @p2, 'E', @p3)", Numero, Id, IdDelivery, "{""orderNumber"":""" & IdDelivery & """}")
        Return Numero
    End Function

    <Fact>
    Public Sub StartWithoutImporting_NeedsTheDailyPassword()
        Programa.ConfigDoInicio()
        Dim Frm As New FrmLogin
        Frm.Show()
        Programa.Espera(300)
        Programa.Senha = "0000"
        Frm.CheckBox1.Checked = True
        Assert.True(Programa.Viu("Sem Permissão"))
        Assert.False(Frm.CheckBox1.Checked)
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Frm.CheckIFood.Checked = True
        Frm.CheckBox1.Checked = True
        Assert.True(Frm.CheckBox1.Checked)
        Assert.False(Frm.CheckIFood.Checked)
        Frm.TxLogin.Text = "1" : Frm.TxSenha.Text = "123"
        Frm.Button1.PerformClick()
        Dim Principal = Application.OpenForms.OfType(Of Form1).Last
        Assert.False(IntegrarPedidos)
        Assert.False(Principal.Timer1.Enabled)
        Principal.Dispose()
    End Sub

    <Fact>
    Public Sub LoadListsTodaysOrders_SearchFiltersThem_RowShowsItemsAndPayments()
        Dim Id = "PT-" & Now.Ticks
        Dim Numero = NovoPedido(Id, "CLIENTE PT")
        Dim F = Abre()
        Dim Linha = F.DataGridView1.Rows.Cast(Of DataGridViewRow).Single(Function(R) CStr(R.Cells(10).Value) = Id)
        Assert.Equal("Wabiz", Linha.Cells(1).Value)
        Assert.Equal("Integrada", Linha.Cells(2).Value)

        F.Button5.PerformClick()
        Assert.Equal(0, F.DataGridView1.Rows.Count)
        F.TxNumeroEntrega.Text = Numero.ToString
        F.Button3.PerformClick()
        Assert.Equal(Id, CStr(F.DataGridView1.Rows(0).Cells(10).Value))
        F.ExibeEntrega(0)
        Assert.Equal("X-BURGUER", F.DataGridProd.Rows(0).Cells(1).Value)
        Assert.Equal("CREDITO", F.DataGridPgto.Rows(0).Cells(1).Value)
        ' "Visualizar JSon": the ticked row's raw JSON is shown.
        F.DataGridView1.Rows(0).Cells(0).Value = True
        F.Button21.PerformClick()
        Assert.True(Programa.Viu("{""orderNumber"":""" & Id & """}"))
        F.Dispose()
    End Sub

    <Fact>
    Public Sub PauseStopsPollingAndResumeRestartsIt()
        Dim F = Abre()
        F.CheckBox1.Checked = True
        Assert.False(IntegrarPedidos Or F.Timer1.Enabled)
        F.CheckBox1.Checked = False
        Assert.True(IntegrarPedidos And F.Timer1.Enabled)
        F.Timer1.Enabled = False
        F.Dispose()
    End Sub

    ' A tick with no platform due lists the deliveries typed in the point of sale.
    <Fact>
    Public Sub TickListsDeliveriesTypedInThePointOfSale()
        Dim Numero = CLng(Programa.Valor("Select IsNull(Max(Numero),0) + 1 From Entrega"))
        Programa.Executa("Insert Into Entrega (Numero, NomCliente, DataC, Aplicacao, Baixa, Expedido) Values (@p0, 'BALCAO', GetDate(), 'T', 'N', 'S')", Numero)
        Dim F = Abre()
        F.Button5.PerformClick()
        Tique(F)
        Dim Linha = F.DataGridView2.Rows.Cast(Of DataGridViewRow).Single(Function(R) CStr(R.Cells(8).Value) = Numero.ToString)
        Assert.Equal("TaltatixTouch", Linha.Cells(1).Value)
        Assert.Equal("Expedida", Linha.Cells(2).Value)
        Assert.False(Programa.Viu("Erro ao Carregar"))
        F.Dispose()
    End Sub

    ' A day whose deliveries none of the list's branches shows leaves the list empty, with no error.
    <Fact>
    Public Sub TickWithOnlyUnlistedDeliveries_ShowsNoError()
        Dim Numero = CLng(Programa.Valor("Select IsNull(Max(Numero),0) + 1 From Entrega"))
        Dim Dia = Now.AddYears(5).Date
        Programa.Executa("Insert Into Entrega (Numero, NomCliente, DataC, Aplicacao, Baixa) Values (@p0, 'BALCAO', @p1, 'W', 'N')", Numero, Dia)
        Dim F = Abre()
        F.DataNeemo.Text = Dia.ToShortDateString
        F.Button5.PerformClick()
        Tique(F)
        Programa.Executa("Delete From Entrega Where Numero=@p0", Numero)
        Assert.Equal(0, F.DataGridView2.Rows.Count)
        Assert.False(Programa.Viu("Erro ao Carregar"))
        F.Dispose()
    End Sub

    ' The licence heartbeat runs on the tenth tick; the stand-in refuses its xp_cmdshell batch
    ' and there is no vendor server, so it fails and is logged, and it is asked again later.
    <Fact>
    Public Sub LicenceHeartbeatFailsAndIsLogged()
        Dim F = Abre()
        RequisitarMacServidor = True
        Dim Antes = CInt(Programa.Valor("Select Count(*) From LOGOPERACIONAL Where Entidade = 'Timer_Tick-Timer' And DescricaoTexto Like '%xp_cmdshell%'"))
        For I = 1 To 10
            Tique(F)
        Next
        Assert.Equal(Antes + 1, CInt(Programa.Valor("Select Count(*) From LOGOPERACIONAL Where Entidade = 'Timer_Tick-Timer' And DescricaoTexto Like '%xp_cmdshell%'")))
        Assert.Contains(F.DataGridRequisicao.Rows.Cast(Of DataGridViewRow), Function(R) CStr(R.Cells(2).Value).StartsWith("Falha - "))
        Assert.True(RequisitarMacServidor)
        F.Dispose()
    End Sub

End Class
