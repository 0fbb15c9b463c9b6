' The settings forms of the Configuração and Utilitarios menus.
<Collection("Programa")>
Public Class ConfiguracaoTests

    ' Each Configuração item pauses Timer1 while its form is open; every field and box the form saves is
    ' shown again when the form is opened anew, so Load reads each value where Save wrote it.
    <Theory>
    <InlineData("IFood")>
    <InlineData("ZENVAFEN")>
    <InlineData("Neemo")>
    <InlineData("Melrelio")>
    <InlineData("Wabiz")>
    <InlineData("OiMenu")>
    <InlineData("Delivery Direto")>
    <InlineData("FoodCrowd")>
    <InlineData("UberEats")>
    <InlineData("UaiRango")>
    <InlineData("Delivery Much")>
    <InlineData("ByFood")>
    <InlineData("PediZap")>
    <InlineData("AnotaAi")>
    <InlineData("Rappi")>
    <InlineData("ELREBEX")>
    <InlineData("PedZap")>
    <InlineData("Foody Delivery")>
    <InlineData("AiqFome")>
    <InlineData("PedeAgora")>
    <InlineData("GloriaFood")>
    <InlineData("Meu Cardapio")>
    <InlineData("Americanas")>
    <InlineData("Goomer")>
    <InlineData("JimiRobo")>
    <InlineData("CardapioWeb")>
    Public Sub SettingsFormShowsWhatItSaved(Item As String)
        Dim Principal = Tela.Principal()
        Programa.Inicia()
        ' The menu entry is found by its visible text, the Theory's Item; First fails if no entry
        ' has that text.
        Dim Menu = Principal.ConfiguraçãoToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(M) M.Text = Item)
        ' Config snapshot taken before anything is saved and restored in Finally, whatever the
        ' outcome.
        Dim Guardado = Tela.Config()
        Try
            Dim Gravado As String = "", Lido As String = "", Pausado As Boolean = False
            Tela.NoDialogo(Sub(F)
                               ' Timer1 is enabled just before the click, so a disabled timer
                               ' here, inside the open dialog, means the menu item paused it.
                               Pausado = Not Principal.Timer1.Enabled
                               ' Start value from the clock, kept below 100000. Each field takes
                               ' the next number, for example 41001, 41002 and so on, so every
                               ' text box gets a distinct value.
                               Dim N = Now.Ticks Mod 100000
                               For Each C In Campos(F)
                                   N += 1
                                   If TypeOf C Is TextBox Then C.Text = N.ToString
                                   ' Check boxes flip. A combo box with two or more items moves to
                                   ' the next item and wraps, so index 2 of 3 goes to 0.
                                   If TypeOf C Is CheckBox Then DirectCast(C, CheckBox).Checked = Not DirectCast(C, CheckBox).Checked
                                   If TypeOf C Is ComboBox AndAlso DirectCast(C, ComboBox).Items.Count > 1 Then DirectCast(C, ComboBox).SelectedIndex = (DirectCast(C, ComboBox).SelectedIndex + 1) Mod DirectCast(C, ComboBox).Items.Count
                               Next
                               ' One unchecked radio button is checked, so a radio group changes
                               ' as well.
                               Dim Outra = Campos(F).OfType(Of RadioButton).FirstOrDefault(Function(R) Not R.Checked)
                               If Outra IsNot Nothing Then Outra.Checked = True
                               ' State captured before the save button, whose text is Salvar or
                               ' Gravar, is pressed.
                               Gravado = Estado(F)
                               Campos(F).OfType(Of Button).First(Function(B) B.Text = "Salvar" Or B.Text = "Gravar").PerformClick()
                           End Sub)
            ' The timer is switched on before the form opens, so both the pause and the restart
            ' after closing can be seen.
            Principal.Timer1.Enabled = True
            Menu.PerformClick()
            Assert.True(Pausado)
            Assert.True(Principal.Timer1.Enabled)
            Assert.True(Programa.Viu("Configuração Gravada Com Sucesso"))
            ' The second opening only reads the fields, so Lido holds what Load put back into
            ' them.
            Tela.NoDialogo(Sub(F) Lido = Estado(F))
            Menu.PerformClick()
            ' Equal strings mean every captured field came back exactly as it was saved.
            Assert.Equal(Gravado, Lido)
        Finally
            Principal.Timer1.Enabled = False
            Tela.Restaura(Guardado)
        End Try
    End Sub

    ' The form's controls an operator can change, but text boxes the designer fills (the
    ' integrator's own keys "YOUR_...", MeuCardápio's "/api"): Load never reads those.
    Private Function Campos(F As Form) As List(Of Control)
        ' A fresh instance of the same form, never shown, holds only designer values. Any text box
        ' whose designer text is not empty is dropped, and so is every disabled control.
        Dim Desenho = DirectCast(Activator.CreateInstance(F.GetType), Form)
        Return Todos(F).Where(Function(C) C.Enabled And Not (TypeOf C Is TextBox AndAlso Desenho.Controls.Find(C.Name, True)(0).Text <> "")).ToList
    End Function

    Private Function Todos(Pai As Control) As IEnumerable(Of Control)
        ' Recursive walk: each control is followed by all of its descendants, so controls inside
        ' panels and group boxes are included.
        Return Pai.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(Todos(C)))
    End Function

    Private Function Estado(F As Form) As String
        ' Joins "Name=value" pairs with "; ". Check boxes and radio buttons give Checked, and text
        ' and combo boxes give Text. Both captures walk the same control tree in the same order,
        ' so their strings line up.
        Return String.Join("; ", Campos(F).Where(Function(C) TypeOf C Is TextBox Or TypeOf C Is ComboBox Or TypeOf C Is CheckBox Or TypeOf C Is RadioButton).
                                           Select(Function(C) C.Name & "=" & If(TypeOf C Is CheckBox, DirectCast(C, CheckBox).Checked.ToString, If(TypeOf C Is RadioButton, DirectCast(C, RadioButton).Checked.ToString, C.Text))))
    End Function

    ' FrmMacAddress saves the polling interval and the table/card range; BuscaTempoPooling
    ' splits the interval among the platforms ticked at login (two here: 45 s / 2).
    <Fact>
    Public Sub PollingIntervalAndTransferRangeAreSavedAndUsed()
        Dim Principal = Tela.Principal()
        Dim Guardado = Tela.Config()
        Dim Fonte = FonteDeIntegracao
        Try
            Tela.NoDialogo(Sub(F)
                               Dim M = DirectCast(F, FrmMacAddress)
                               ' Index 2 of the interval list, which the assertion below expects
                               ' to save as 45 in TempoPoolingIntegracao.
                               M.ComboBox1.SelectedIndex = 2
                               M.CheckBox1.Checked = True
                               M.TxMesaCartaoInicial.Text = "9061"
                               M.TxMesaCartaoFinal.Text = "9069"
                               M.TxMesaCartaoAtual.Text = "9063"
                               ' Button4 saves the interval, the transfer flag and the range 9061
                               ' to 9069 with current value 9063.
                               M.Button4.PerformClick()
                           End Sub)
            Principal.MacAddressToolStripMenuItem.PerformClick()
            ' The five Config columns read back and joined with spaces: interval, transfer flag,
            ' then the initial, final and current numbers.
            Assert.Equal("45 S 9061 9069 9063", String.Join(" ", {"TempoPoolingIntegracao", "TransferenciaAutomaticaEntregaParaMesaCartao", "NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega", "NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega", "NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega"}.Select(Function(Coluna) Programa.Valor("Select " & Coluna & " From Config"))))
            Dim Lido = ""
            Tela.NoDialogo(Sub(F) Lido = DirectCast(F, FrmMacAddress).ComboBox1.Text & " " & DirectCast(F, FrmMacAddress).TxMesaCartaoAtual.Text)
            Principal.MacAddressToolStripMenuItem.PerformClick()
            ' Reopened, the form shows 45 and 9063 again.
            Assert.Equal("45 9063", Lido)

            ' Two non-blank positions ("1" and "5") among the 26, so 45 s, which is 45000 ms,
            ' split 2 ways gives 22500 ms.
            FonteDeIntegracao = "1   5" & Space(21)
            Principal.BuscaTempoPooling()
            Assert.Equal(22500, Principal.Timer1.Interval)
        Finally
            FonteDeIntegracao = Fonte
            Principal.Timer1.Enabled = False
            ' The timer stays off and its interval goes back to 30000 ms.
            Principal.Timer1.Interval = 30000
            Tela.Restaura(Guardado)
        End Try
    End Sub

    ' FrmMacAddress's "Exibir" shows this machine's adapters (name, IP, MAC) in the window's grid.
    <Fact>
    Public Sub ShowListsThisMachinesAdapters()
        Dim Principal = Tela.Principal()
        Dim Macs As New List(Of String)
        Tela.NoDialogo(Sub(F)
                           Dim M = DirectCast(F, FrmMacAddress)
                           ' Button2 is "Exibir", and column 2 of each grid row holds an adapter's
                           ' MAC.
                           M.Button2.PerformClick()
                           Macs = M.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(L) CStr(L.Cells(2).Value)).ToList
                       End Sub)
        Principal.MacAddressToolStripMenuItem.PerformClick()
        Principal.Timer1.Enabled = False
        ' At least one listed MAC must be among those InicioTests.MacsDaMaquina reports for this
        ' machine.
        Assert.Contains(Macs, Function(Mac) InicioTests.MacsDaMaquina().Contains(Mac))
    End Sub

End Class
