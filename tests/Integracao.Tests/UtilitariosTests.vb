Imports System.IO
Imports System.Reflection

' The Utilitarios menu (operational log, integrated-orders report, corrections), the
' production/sandbox switch, the delivery and pickup times and the exit, from the main window the
' operator reaches by logging in.
<Collection("Programa")>
Public Class UtilitariosTests

    ' "Log Operacional": "Procurar" finds the Integração log rows by date, entity and text;
    ' "Exportar" appends them to LogOperacional.txt beside the executable.
    <Fact>
    Public Sub OperationalLogIsSearchedAndExported()
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Dim Marca = "Teste" & Now.Ticks
        InsereLogOperacional("1", "Integração", "Wabiz", "Pedido", 7, "Status", "T", "A", "", "", "", "", "", "", "", "", "", "", "", "", Marca & " aceito")
        InsereLogOperacional("1", "Integração", "Neemo", "Pedido", 8, "Status", "T", "A", "", "", "", "", "", "", "", "", "", "", "", "", Marca & " aceito")
        InsereLogOperacional("1", "Outro", "Wabiz", "Pedido", 9, "Status", "T", "A", "", "", "", "", "", "", "", "", "", "", "", "", Marca & " aceito")
        Dim Arquivo = Path.Combine(Application.StartupPath, "LogOperacional.txt")
        File.Delete(Arquivo)
        Dim Linhas As New List(Of String)
        Tela.NoDialogo(Sub(F)
                           Dim L = DirectCast(F, FrmLogOperacional)
                           L.TxDataInicial.Text = Now.ToString("dd/MM/yyyy")
                           L.TxDataFinal.Text = Now.ToString("dd/MM/yyyy")
                           L.TxEntidade.Text = "Wabiz"
                           L.TxProcura.Text = Marca
                           L.Button1.PerformClick()
                           Linhas.AddRange(L.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(R) Not R.IsNewRow).Select(Function(R) CStr(R.Cells(2).Value & " " & R.Cells(3).Value & " " & R.Cells(6).Value)))
                           L.Button3.PerformClick()
                       End Sub)
        Principal.LogOperacionalToolStripMenuItem.PerformClick()
        Assert.Equal({"Pedido-Wabiz 7 " & Marca & " aceito"}, Linhas)
        Assert.Contains(" Pedido-Wabiz 7 Status=T | A -", File.ReadAllText(Arquivo))
        Assert.True(Programa.Viu("Arquivo Gerado: "))
    End Sub

    ' The integrated-orders report lists the IFood ledger of the chosen days with the platform
    ' and the status decoded.
    <Fact>
    Public Sub IntegratedOrdersAreListedWithPlatformAndStatus()
        Dim Principal = Tela.Principal()
        Dim Id = "RP-" & Now.Ticks
        Programa.Executa("Insert Into IFood (DataLeitura, DataEfetivacao, Situacao, Motivo, NumEntrega, IdEntrega, App, IdDelivery) Values (@p0, @p0, 'A', 'Transferido', 4711, 0, 'W', @p1)", Now, Id)
        Dim Linhas As New List(Of String)
        Tela.NoDialogo(Sub(F)
                           Dim P = DirectCast(F, FrmPedidosIntegrados)
                           P.TxDataInicial.Text = Now.ToString("dd/MM/yyyy")
                           P.TxDataFinal.Text = Now.ToString("dd/MM/yyyy")
                           P.Button1.PerformClick()
                           Linhas.AddRange(P.DataGridView1.Rows.Cast(Of DataGridViewRow).Where(Function(R) Not R.IsNewRow AndAlso R.Cells(4).Value = Id).Select(Function(R) CStr(R.Cells(1).Value & " " & R.Cells(2).Value & " " & R.Cells(3).Value & " " & R.Cells(5).Value)))
                       End Sub)
        Principal.PedidosIntegradosToolStripMenuItem.PerformClick()
        Programa.Executa("Delete From IFood Where IdDelivery = @p0", Id)
        Assert.Equal({"Wabiz Transferida 4711 Transferido"}, Linhas)
    End Sub

    ' "Correçoes" fills the blank sale-time windows of Produto and keeps the filled ones.
    <Fact>
    Public Sub CorrectionsFillBlankProductTimeWindows()
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Programa.Executa("Delete From Produto Where Codigo In (9501, 9502)")
        Programa.Executa("Insert Into Produto (Codigo, Nome, HorarioInicial1, HorarioFinal1, HorarioInicial2, HorarioFinal2) Values (9501, 'SEM HORARIO', '', Null, '', ''), (9502, 'COM HORARIO', '11:00', '15:00', '18:00', '23:00')")
        Principal.CorreçoesToolStripMenuItem.PerformClick()
        Assert.True(Programa.Viu("Operação Executada Com Sucesso"))
        Assert.Equal("00:00 23:59 00:00 23:59", Programa.Valor("Select HorarioInicial1 + ' ' + HorarioFinal1 + ' ' + HorarioInicial2 + ' ' + HorarioFinal2 From Produto Where Codigo = 9501"))
        Assert.Equal("11:00 15:00 18:00 23:00", Programa.Valor("Select HorarioInicial1 + ' ' + HorarioFinal1 + ' ' + HorarioInicial2 + ' ' + HorarioFinal2 From Produto Where Codigo = 9502"))
    End Sub

    ' Choosing "Desenvolve" asks for the day's super-restricted password of the store's CNPJ;
    ' with it the choice stays, with a wrong one the combo goes back to "Produçao".
    <Theory>
    <InlineData(True, "Desenvolve")>
    <InlineData(False, "Produçao")>
    Public Sub SandboxNeedsTheDaysPassword(Certa As Boolean, Fica As String)
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Dim Senha = RetornaSenhaSuperRestrita(CNPJ)
        Programa.Senha = If(Certa, Senha, If(Senha = "0000", "1111", "0000"))
        Try
            Principal.ComboBox2.SelectedIndex = 1
            GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Principal.ComboBox2, {EventArgs.Empty})
            Assert.Equal(Fica, Principal.ComboBox2.Text)
            Assert.Equal(Not Certa, Programa.Viu("Operador/Senha Sem Permissão Para Esta Operação"))
        Finally
            Programa.Senha = ""
            Principal.ComboBox2.SelectedIndex = 0
            Principal.Timer1.Enabled = False
        End Try
    End Sub

    ' The delivery and pickup times typed in the main window are saved as each box is left.
    <Fact>
    Public Sub DeliveryAndPickupTimesAreSavedOnLeavingTheBoxes()
        Dim Principal = Tela.Principal()
        Dim Guardado = Tela.Config()
        Try
            Principal.Activate()
            Principal.TxTempoEntrega.Focus()
            Principal.TxTempoEntrega.Text = "35"
            Principal.TxTempoRetirada.Focus()
            Principal.TxTempoRetirada.Text = "15"
            Principal.TxNumeroEntrega.Focus()
            Programa.Espera(200)
            Assert.Equal(35, CInt(Programa.Valor("Select PrazoMinutosEntregaAposExpedicaoIntegracao From Config")))
            Assert.Equal(15, CInt(Programa.Valor("Select PrazoMinutosRetirada From Config")))
            Assert.Equal(35, VPrazoMinutosEntregaAposExpedicaoIntegracao)
        Finally
            Tela.Restaura(Guardado)
            Principal.Timer1.Enabled = False
        End Try
    End Sub

    ' "Sair" asks for a password: one without Util[26] is refused and the program stays; the
    ' operator's (Util[26] = 'X') ends it.
    <Fact>
    Public Sub ExitNeedsAnOperatorAllowedToClose()
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        Try
            Programa.Senha = "456"
            Principal.Button2.PerformClick()
            Assert.True(Programa.Viu("Operador/Senha Sem Permissão Para Esta Operação"))
            Assert.Contains(Principal, Application.OpenForms.OfType(Of Form1))
            Programa.Senha = "123"
            Principal.Button2.PerformClick()
            Programa.Espera(300)
            Assert.DoesNotContain(Principal, Application.OpenForms.OfType(Of Form1))
        Finally
            Programa.Senha = ""
        End Try
    End Sub

End Class
