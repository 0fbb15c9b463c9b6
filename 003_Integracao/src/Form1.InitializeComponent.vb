Imports System.Data.SqlClient
Imports RestSharp
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Threading
Imports System.Management
Imports MySql.Data.MySqlClient
Imports JWT
Imports JWT.Serializers
Imports JWT.Algorithms

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'NOTA: O procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ConfiguraçãoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PastasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZENVAFENToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NeemoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MelrelioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WabizToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OiMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeliveryDiretoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ValvonexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UberEatsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UaiRangoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeliveryMuchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ByFoodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnotaAiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RappiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ELREBEXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PedZapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FoodyDeliveryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AiqFomeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PedeAgoraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GloriaFoodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MeuCardapioToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AmericanasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoomerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.JimiRoboToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CardapioWebToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UtilitariosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MacAddressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogOperacionalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PedidosIntegradosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CorreçoesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboEntregador = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxNome = New System.Windows.Forms.MaskedTextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxIdDelivery = New System.Windows.Forms.MaskedTextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxNumeroEntrega = New System.Windows.Forms.MaskedTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxData2 = New System.Windows.Forms.MaskedTextBox()
        Me.TxData1 = New System.Windows.Forms.MaskedTextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.HoraNeemo = New System.Windows.Forms.MaskedTextBox()
        Me.DataNeemo = New System.Windows.Forms.MaskedTextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.DataGridProd = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxCodigoColeta = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxTaxaBigEntrega = New System.Windows.Forms.TextBox()
        Me.TxBairro = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.ComboPago = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TxDisplayId = New System.Windows.Forms.TextBox()
        Me.CheckCFe = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TxDataHoraEntregar = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TxCPF = New System.Windows.Forms.TextBox()
        Me.TxToken = New System.Windows.Forms.TextBox()
        Me.ComboBox4 = New System.Windows.Forms.ComboBox()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.TxObs = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxCode = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxTempoRetirada = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.TxTarifa = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxDesconto = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxSubTotal = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxTempoEntrega = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxComplement = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxReference = New System.Windows.Forms.TextBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.TxFoneEntrega = New System.Windows.Forms.TextBox()
        Me.TxTotal = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxNomeCliente = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxEnderecoEntrega = New System.Windows.Forms.TextBox()
        Me.TxNumEntrega = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DataGridPgto = New System.Windows.Forms.DataGridView()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.DataGridRequisicao = New System.Windows.Forms.DataGridView()
        Me.Deliver = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataHora = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Retorno = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ComboBox5 = New System.Windows.Forms.ComboBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TxIdInterrupcao = New System.Windows.Forms.MaskedTextBox()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Delivery = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Situacao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IdEntrega = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Serializar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AttrClasse = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Inserir = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Resultado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NEntrega = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IdAPI = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Mensagem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Desc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Retirar = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.JSon = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridView2 = New System.Windows.Forms.DataGridView()
        Me.DataGridViewCheckBoxColumn1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewCheckBoxColumn2 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridRequisicao, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfiguraçãoToolStripMenuItem, Me.UtilitariosToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1276, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ConfiguraçãoToolStripMenuItem
        '
        Me.ConfiguraçãoToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PastasToolStripMenuItem, Me.ZENVAFENToolStripMenuItem, Me.NeemoToolStripMenuItem, Me.MelrelioToolStripMenuItem, Me.WabizToolStripMenuItem, Me.OiMenuToolStripMenuItem, Me.DeliveryDiretoToolStripMenuItem, Me.ValvonexToolStripMenuItem, Me.UberEatsToolStripMenuItem, Me.UaiRangoToolStripMenuItem, Me.DeliveryMuchToolStripMenuItem, Me.ByFoodToolStripMenuItem, Me.RSToolStripMenuItem, Me.AnotaAiToolStripMenuItem, Me.RappiToolStripMenuItem, Me.ELREBEXToolStripMenuItem, Me.PedZapToolStripMenuItem, Me.FoodyDeliveryToolStripMenuItem, Me.AiqFomeToolStripMenuItem, Me.PedeAgoraToolStripMenuItem, Me.GloriaFoodToolStripMenuItem, Me.MeuCardapioToolStripMenuItem, Me.AmericanasToolStripMenuItem, Me.GoomerToolStripMenuItem, Me.JimiRoboToolStripMenuItem, Me.CardapioWebToolStripMenuItem})
        Me.ConfiguraçãoToolStripMenuItem.Name = "ConfiguraçãoToolStripMenuItem"
        Me.ConfiguraçãoToolStripMenuItem.Size = New System.Drawing.Size(91, 20)
        Me.ConfiguraçãoToolStripMenuItem.Text = "Configuração"
        '
        'PastasToolStripMenuItem
        '
        Me.PastasToolStripMenuItem.Name = "PastasToolStripMenuItem"
        Me.PastasToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PastasToolStripMenuItem.Text = "IFood"
        '
        'ZENVAFENToolStripMenuItem
        '
        Me.ZENVAFENToolStripMenuItem.Name = "ZENVAFENToolStripMenuItem"
        Me.ZENVAFENToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ZENVAFENToolStripMenuItem.Text = "ZENVAFEN"
        '
        'NeemoToolStripMenuItem
        '
        Me.NeemoToolStripMenuItem.Name = "NeemoToolStripMenuItem"
        Me.NeemoToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NeemoToolStripMenuItem.Text = "Neemo"
        '
        'MelrelioToolStripMenuItem
        '
        Me.MelrelioToolStripMenuItem.Name = "MelrelioToolStripMenuItem"
        Me.MelrelioToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.MelrelioToolStripMenuItem.Text = "Melrelio"
        '
        'WabizToolStripMenuItem
        '
        Me.WabizToolStripMenuItem.Name = "WabizToolStripMenuItem"
        Me.WabizToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.WabizToolStripMenuItem.Text = "Wabiz"
        '
        'OiMenuToolStripMenuItem
        '
        Me.OiMenuToolStripMenuItem.Name = "OiMenuToolStripMenuItem"
        Me.OiMenuToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OiMenuToolStripMenuItem.Text = "OiMenu"
        '
        'DeliveryDiretoToolStripMenuItem
        '
        Me.DeliveryDiretoToolStripMenuItem.Name = "DeliveryDiretoToolStripMenuItem"
        Me.DeliveryDiretoToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DeliveryDiretoToolStripMenuItem.Text = "Delivery Direto"
        '
        'ValvonexToolStripMenuItem
        '
        Me.ValvonexToolStripMenuItem.Name = "ValvonexToolStripMenuItem"
        Me.ValvonexToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ValvonexToolStripMenuItem.Text = "FoodCrowd"
        '
        'UberEatsToolStripMenuItem
        '
        Me.UberEatsToolStripMenuItem.Name = "UberEatsToolStripMenuItem"
        Me.UberEatsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.UberEatsToolStripMenuItem.Text = "UberEats"
        '
        'UaiRangoToolStripMenuItem
        '
        Me.UaiRangoToolStripMenuItem.Name = "UaiRangoToolStripMenuItem"
        Me.UaiRangoToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.UaiRangoToolStripMenuItem.Text = "UaiRango"
        '
        'DeliveryMuchToolStripMenuItem
        '
        Me.DeliveryMuchToolStripMenuItem.Name = "DeliveryMuchToolStripMenuItem"
        Me.DeliveryMuchToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DeliveryMuchToolStripMenuItem.Text = "Delivery Much"
        '
        'ByFoodToolStripMenuItem
        '
        Me.ByFoodToolStripMenuItem.Name = "ByFoodToolStripMenuItem"
        Me.ByFoodToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ByFoodToolStripMenuItem.Text = "ByFood"
        '
        'RSToolStripMenuItem
        '
        Me.RSToolStripMenuItem.Name = "RSToolStripMenuItem"
        Me.RSToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RSToolStripMenuItem.Text = "PediZap"
        '
        'AnotaAiToolStripMenuItem
        '
        Me.AnotaAiToolStripMenuItem.Name = "AnotaAiToolStripMenuItem"
        Me.AnotaAiToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AnotaAiToolStripMenuItem.Text = "AnotaAi"
        '
        'RappiToolStripMenuItem
        '
        Me.RappiToolStripMenuItem.Name = "RappiToolStripMenuItem"
        Me.RappiToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RappiToolStripMenuItem.Text = "Rappi"
        '
        'ELREBEXToolStripMenuItem
        '
        Me.ELREBEXToolStripMenuItem.Name = "ELREBEXToolStripMenuItem"
        Me.ELREBEXToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ELREBEXToolStripMenuItem.Text = "ELREBEX"
        '
        'PedZapToolStripMenuItem
        '
        Me.PedZapToolStripMenuItem.Name = "PedZapToolStripMenuItem"
        Me.PedZapToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PedZapToolStripMenuItem.Text = "PedZap"
        '
        'FoodyDeliveryToolStripMenuItem
        '
        Me.FoodyDeliveryToolStripMenuItem.Name = "FoodyDeliveryToolStripMenuItem"
        Me.FoodyDeliveryToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.FoodyDeliveryToolStripMenuItem.Text = "Foody Delivery"
        '
        'AiqFomeToolStripMenuItem
        '
        Me.AiqFomeToolStripMenuItem.Name = "AiqFomeToolStripMenuItem"
        Me.AiqFomeToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AiqFomeToolStripMenuItem.Text = "AiqFome"
        '
        'PedeAgoraToolStripMenuItem
        '
        Me.PedeAgoraToolStripMenuItem.Name = "PedeAgoraToolStripMenuItem"
        Me.PedeAgoraToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.PedeAgoraToolStripMenuItem.Text = "PedeAgora"
        '
        'GloriaFoodToolStripMenuItem
        '
        Me.GloriaFoodToolStripMenuItem.Name = "GloriaFoodToolStripMenuItem"
        Me.GloriaFoodToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.GloriaFoodToolStripMenuItem.Text = "GloriaFood"
        '
        'MeuCardapioToolStripMenuItem
        '
        Me.MeuCardapioToolStripMenuItem.Name = "MeuCardapioToolStripMenuItem"
        Me.MeuCardapioToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.MeuCardapioToolStripMenuItem.Text = "Meu Cardapio"
        '
        'AmericanasToolStripMenuItem
        '
        Me.AmericanasToolStripMenuItem.Name = "AmericanasToolStripMenuItem"
        Me.AmericanasToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AmericanasToolStripMenuItem.Text = "Americanas"
        '
        'GoomerToolStripMenuItem
        '
        Me.GoomerToolStripMenuItem.Name = "GoomerToolStripMenuItem"
        Me.GoomerToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.GoomerToolStripMenuItem.Text = "Goomer"
        '
        'JimiRoboToolStripMenuItem
        '
        Me.JimiRoboToolStripMenuItem.Name = "JimiRoboToolStripMenuItem"
        Me.JimiRoboToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.JimiRoboToolStripMenuItem.Text = "JimiRobo"
        '
        'CardapioWebToolStripMenuItem
        '
        Me.CardapioWebToolStripMenuItem.Name = "CardapioWebToolStripMenuItem"
        Me.CardapioWebToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.CardapioWebToolStripMenuItem.Text = "CardapioWeb"
        '
        'UtilitariosToolStripMenuItem
        '
        Me.UtilitariosToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MacAddressToolStripMenuItem, Me.LogOperacionalToolStripMenuItem, Me.PedidosIntegradosToolStripMenuItem, Me.CorreçoesToolStripMenuItem})
        Me.UtilitariosToolStripMenuItem.Name = "UtilitariosToolStripMenuItem"
        Me.UtilitariosToolStripMenuItem.Size = New System.Drawing.Size(69, 20)
        Me.UtilitariosToolStripMenuItem.Text = "Utilitarios"
        '
        'MacAddressToolStripMenuItem
        '
        Me.MacAddressToolStripMenuItem.Name = "MacAddressToolStripMenuItem"
        Me.MacAddressToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.MacAddressToolStripMenuItem.Text = "MacAddress/Tempo Pooling/Outras Configurações"
        '
        'LogOperacionalToolStripMenuItem
        '
        Me.LogOperacionalToolStripMenuItem.Name = "LogOperacionalToolStripMenuItem"
        Me.LogOperacionalToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.LogOperacionalToolStripMenuItem.Text = "Log Operacional"
        '
        'PedidosIntegradosToolStripMenuItem
        '
        Me.PedidosIntegradosToolStripMenuItem.Name = "PedidosIntegradosToolStripMenuItem"
        Me.PedidosIntegradosToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.PedidosIntegradosToolStripMenuItem.Text = "Pedidos Integrados"
        '
        'CorreçoesToolStripMenuItem
        '
        Me.CorreçoesToolStripMenuItem.Name = "CorreçoesToolStripMenuItem"
        Me.CorreçoesToolStripMenuItem.Size = New System.Drawing.Size(346, 22)
        Me.CorreçoesToolStripMenuItem.Text = "Correçoes"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(1125, 256)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(150, 27)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Parar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(1125, 557)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(152, 32)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Sair"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 30000
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ComboEntregador)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.TxNome)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.TxIdDelivery)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.TxNumeroEntrega)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.TxData2)
        Me.GroupBox1.Controls.Add(Me.TxData1)
        Me.GroupBox1.Controls.Add(Me.Button5)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Button3)
        Me.GroupBox1.Location = New System.Drawing.Point(1125, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(164, 231)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Pedidos Importados"
        '
        'ComboEntregador
        '
        Me.ComboEntregador.FormattingEnabled = True
        Me.ComboEntregador.Location = New System.Drawing.Point(6, 164)
        Me.ComboEntregador.Name = "ComboEntregador"
        Me.ComboEntregador.Size = New System.Drawing.Size(145, 21)
        Me.ComboEntregador.TabIndex = 48
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(6, 152)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(50, 12)
        Me.Label21.TabIndex = 14
        Me.Label21.Text = "Entregador"
        '
        'TxNome
        '
        Me.TxNome.Location = New System.Drawing.Point(4, 130)
        Me.TxNome.Name = "TxNome"
        Me.TxNome.Size = New System.Drawing.Size(148, 20)
        Me.TxNome.TabIndex = 13
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(4, 117)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(61, 12)
        Me.Label14.TabIndex = 12
        Me.Label14.Text = "Nome Cliente"
        '
        'TxIdDelivery
        '
        Me.TxIdDelivery.Location = New System.Drawing.Point(4, 96)
        Me.TxIdDelivery.Name = "TxIdDelivery"
        Me.TxIdDelivery.Size = New System.Drawing.Size(151, 20)
        Me.TxIdDelivery.TabIndex = 11
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(6, 83)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(50, 12)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Id Delivery"
        '
        'TxNumeroEntrega
        '
        Me.TxNumeroEntrega.Location = New System.Drawing.Point(6, 60)
        Me.TxNumeroEntrega.Mask = "0000000"
        Me.TxNumeroEntrega.Name = "TxNumeroEntrega"
        Me.TxNumeroEntrega.Size = New System.Drawing.Size(90, 20)
        Me.TxNumeroEntrega.TabIndex = 9
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(4, 46)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(72, 12)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "Numero Entrega"
        '
        'TxData2
        '
        Me.TxData2.Location = New System.Drawing.Point(85, 23)
        Me.TxData2.Mask = "00/00/0000"
        Me.TxData2.Name = "TxData2"
        Me.TxData2.Size = New System.Drawing.Size(70, 20)
        Me.TxData2.TabIndex = 7
        Me.TxData2.ValidatingType = GetType(Date)
        '
        'TxData1
        '
        Me.TxData1.Location = New System.Drawing.Point(6, 23)
        Me.TxData1.Mask = "00/00/0000"
        Me.TxData1.Name = "TxData1"
        Me.TxData1.Size = New System.Drawing.Size(73, 20)
        Me.TxData1.TabIndex = 6
        Me.TxData1.ValidatingType = GetType(Date)
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(4, 209)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(144, 21)
        Me.Button5.TabIndex = 5
        Me.Button5.Text = "Limpar"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(82, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Data Final"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Data Inicial"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(4, 187)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(144, 21)
        Me.Button3.TabIndex = 0
        Me.Button3.Text = "Procurar"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.HoraNeemo)
        Me.GroupBox2.Controls.Add(Me.DataNeemo)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(1127, 493)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(150, 36)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data Inicial Procura"
        '
        'HoraNeemo
        '
        Me.HoraNeemo.Enabled = False
        Me.HoraNeemo.Location = New System.Drawing.Point(85, 16)
        Me.HoraNeemo.Mask = "00:00:00"
        Me.HoraNeemo.Name = "HoraNeemo"
        Me.HoraNeemo.Size = New System.Drawing.Size(47, 17)
        Me.HoraNeemo.TabIndex = 1
        Me.HoraNeemo.ValidatingType = GetType(Date)
        '
        'DataNeemo
        '
        Me.DataNeemo.Enabled = False
        Me.DataNeemo.Location = New System.Drawing.Point(11, 16)
        Me.DataNeemo.Mask = "00/00/0000"
        Me.DataNeemo.Name = "DataNeemo"
        Me.DataNeemo.Size = New System.Drawing.Size(70, 17)
        Me.DataNeemo.TabIndex = 0
        Me.DataNeemo.ValidatingType = GetType(Date)
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(1127, 537)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(151, 14)
        Me.CheckBox1.TabIndex = 10
        Me.CheckBox1.Text = "Não Importar/Gravar Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'DataGridProd
        '
        Me.DataGridProd.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DataGridProd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridProd.Location = New System.Drawing.Point(4, 483)
        Me.DataGridProd.Name = "DataGridProd"
        Me.DataGridProd.Size = New System.Drawing.Size(816, 105)
        Me.DataGridProd.TabIndex = 13
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Controls.Add(Me.TxCodigoColeta)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.TxTaxaBigEntrega)
        Me.Panel1.Controls.Add(Me.TxBairro)
        Me.Panel1.Controls.Add(Me.Label27)
        Me.Panel1.Controls.Add(Me.ComboPago)
        Me.Panel1.Controls.Add(Me.Label26)
        Me.Panel1.Controls.Add(Me.Button19)
        Me.Panel1.Controls.Add(Me.Label24)
        Me.Panel1.Controls.Add(Me.TxDisplayId)
        Me.Panel1.Controls.Add(Me.CheckCFe)
        Me.Panel1.Controls.Add(Me.Label23)
        Me.Panel1.Controls.Add(Me.TxDataHoraEntregar)
        Me.Panel1.Controls.Add(Me.Label22)
        Me.Panel1.Controls.Add(Me.TxCPF)
        Me.Panel1.Controls.Add(Me.TxToken)
        Me.Panel1.Controls.Add(Me.ComboBox4)
        Me.Panel1.Controls.Add(Me.Button14)
        Me.Panel1.Controls.Add(Me.ComboBox3)
        Me.Panel1.Controls.Add(Me.Button13)
        Me.Panel1.Controls.Add(Me.ComboBox2)
        Me.Panel1.Controls.Add(Me.TxObs)
        Me.Panel1.Controls.Add(Me.Label20)
        Me.Panel1.Controls.Add(Me.Label19)
        Me.Panel1.Controls.Add(Me.TxCode)
        Me.Panel1.Controls.Add(Me.Label15)
        Me.Panel1.Controls.Add(Me.TxTempoRetirada)
        Me.Panel1.Controls.Add(Me.Label18)
        Me.Panel1.Controls.Add(Me.Button12)
        Me.Panel1.Controls.Add(Me.TxTarifa)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.TxDesconto)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.TxSubTotal)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Button11)
        Me.Panel1.Controls.Add(Me.Button10)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.TxTempoEntrega)
        Me.Panel1.Controls.Add(Me.Label16)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.TxComplement)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.TxReference)
        Me.Panel1.Controls.Add(Me.Button8)
        Me.Panel1.Controls.Add(Me.Button7)
        Me.Panel1.Controls.Add(Me.Button6)
        Me.Panel1.Controls.Add(Me.TxFoneEntrega)
        Me.Panel1.Controls.Add(Me.TxTotal)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.TxNomeCliente)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.TxEnderecoEntrega)
        Me.Panel1.Controls.Add(Me.TxNumEntrega)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(0, 322)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1123, 160)
        Me.Panel1.TabIndex = 15
        '
        'TxCodigoColeta
        '
        Me.TxCodigoColeta.Enabled = False
        Me.TxCodigoColeta.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxCodigoColeta.Location = New System.Drawing.Point(615, 115)
        Me.TxCodigoColeta.Name = "TxCodigoColeta"
        Me.TxCodigoColeta.Size = New System.Drawing.Size(195, 20)
        Me.TxCodigoColeta.TabIndex = 65
        Me.TxCodigoColeta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(536, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 64
        Me.Label5.Text = "Codigo Coleta"
        '
        'TxTaxaBigEntrega
        '
        Me.TxTaxaBigEntrega.Enabled = False
        Me.TxTaxaBigEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxTaxaBigEntrega.Location = New System.Drawing.Point(900, 5)
        Me.TxTaxaBigEntrega.Name = "TxTaxaBigEntrega"
        Me.TxTaxaBigEntrega.Size = New System.Drawing.Size(47, 20)
        Me.TxTaxaBigEntrega.TabIndex = 63
        Me.TxTaxaBigEntrega.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxBairro
        '
        Me.TxBairro.Enabled = False
        Me.TxBairro.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxBairro.Location = New System.Drawing.Point(525, 72)
        Me.TxBairro.Name = "TxBairro"
        Me.TxBairro.Size = New System.Drawing.Size(285, 20)
        Me.TxBairro.TabIndex = 62
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(485, 75)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(34, 13)
        Me.Label27.TabIndex = 61
        Me.Label27.Text = "Bairro"
        '
        'ComboPago
        '
        Me.ComboPago.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboPago.FormattingEnabled = True
        Me.ComboPago.Items.AddRange(New Object() {"", "Não", "Sim"})
        Me.ComboPago.Location = New System.Drawing.Point(461, 137)
        Me.ComboPago.Name = "ComboPago"
        Me.ComboPago.Size = New System.Drawing.Size(69, 21)
        Me.ComboPago.TabIndex = 60
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(427, 142)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(32, 13)
        Me.Label26.TabIndex = 59
        Me.Label26.Text = "Pago"
        '
        'Button19
        '
        Me.Button19.BackColor = System.Drawing.Color.DarkSeaGreen
        Me.Button19.FlatAppearance.BorderColor = System.Drawing.Color.Lime
        Me.Button19.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button19.Location = New System.Drawing.Point(934, 49)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(83, 23)
        Me.Button19.TabIndex = 58
        Me.Button19.Text = "Retirar"
        Me.Button19.UseVisualStyleBackColor = False
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(269, 142)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(50, 13)
        Me.Label24.TabIndex = 57
        Me.Label24.Text = "DisplayId"
        '
        'TxDisplayId
        '
        Me.TxDisplayId.Enabled = False
        Me.TxDisplayId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxDisplayId.Location = New System.Drawing.Point(320, 137)
        Me.TxDisplayId.Name = "TxDisplayId"
        Me.TxDisplayId.Size = New System.Drawing.Size(101, 20)
        Me.TxDisplayId.TabIndex = 56
        '
        'CheckCFe
        '
        Me.CheckCFe.AutoSize = True
        Me.CheckCFe.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCFe.Location = New System.Drawing.Point(812, 54)
        Me.CheckCFe.Name = "CheckCFe"
        Me.CheckCFe.Size = New System.Drawing.Size(39, 14)
        Me.CheckCFe.TabIndex = 55
        Me.CheckCFe.Text = "CFe"
        Me.CheckCFe.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(536, 142)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(110, 13)
        Me.Label23.TabIndex = 54
        Me.Label23.Text = "Data/Hora a Entregar"
        '
        'TxDataHoraEntregar
        '
        Me.TxDataHoraEntregar.Enabled = False
        Me.TxDataHoraEntregar.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxDataHoraEntregar.Location = New System.Drawing.Point(652, 138)
        Me.TxDataHoraEntregar.Name = "TxDataHoraEntregar"
        Me.TxDataHoraEntregar.Size = New System.Drawing.Size(158, 20)
        Me.TxDataHoraEntregar.TabIndex = 53
        Me.TxDataHoraEntregar.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(35, 140)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(59, 13)
        Me.Label22.TabIndex = 52
        Me.Label22.Text = "CPF/CNPJ"
        '
        'TxCPF
        '
        Me.TxCPF.Enabled = False
        Me.TxCPF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxCPF.Location = New System.Drawing.Point(97, 137)
        Me.TxCPF.Name = "TxCPF"
        Me.TxCPF.Size = New System.Drawing.Size(162, 20)
        Me.TxCPF.TabIndex = 51
        '
        'TxToken
        '
        Me.TxToken.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!)
        Me.TxToken.Location = New System.Drawing.Point(812, 138)
        Me.TxToken.Name = "TxToken"
        Me.TxToken.Size = New System.Drawing.Size(302, 17)
        Me.TxToken.TabIndex = 50
        '
        'ComboBox4
        '
        Me.ComboBox4.FormattingEnabled = True
        Me.ComboBox4.Items.AddRange(New Object() {"UaiRango", "Meu Cardapio", "Goomer"})
        Me.ComboBox4.Location = New System.Drawing.Point(1020, 115)
        Me.ComboBox4.Name = "ComboBox4"
        Me.ComboBox4.Size = New System.Drawing.Size(95, 21)
        Me.ComboBox4.TabIndex = 49
        '
        'Button14
        '
        Me.Button14.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button14.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.Button14.FlatAppearance.BorderSize = 0
        Me.Button14.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button14.Location = New System.Drawing.Point(812, 115)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(206, 23)
        Me.Button14.TabIndex = 48
        Me.Button14.Text = "Vincular/Gerar Token à Loja"
        Me.Button14.UseVisualStyleBackColor = False
        '
        'ComboBox3
        '
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Items.AddRange(New Object() {"AiqFome", "UaiRango", "IFoodMerchant"})
        Me.ComboBox3.Location = New System.Drawing.Point(924, 95)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(93, 21)
        Me.ComboBox3.TabIndex = 47
        '
        'Button13
        '
        Me.Button13.BackColor = System.Drawing.Color.Silver
        Me.Button13.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.Button13.FlatAppearance.BorderSize = 0
        Me.Button13.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button13.Location = New System.Drawing.Point(812, 94)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(110, 23)
        Me.Button13.TabIndex = 46
        Me.Button13.Text = "Exibir Lojas"
        Me.Button13.UseVisualStyleBackColor = False
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Produçao", "Desenvolve"})
        Me.ComboBox2.Location = New System.Drawing.Point(1020, 95)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(95, 21)
        Me.ComboBox2.TabIndex = 45
        Me.ComboBox2.Text = "Produçao"
        '
        'TxObs
        '
        Me.TxObs.Enabled = False
        Me.TxObs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxObs.Location = New System.Drawing.Point(97, 115)
        Me.TxObs.Name = "TxObs"
        Me.TxObs.Size = New System.Drawing.Size(422, 20)
        Me.TxObs.TabIndex = 44
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(65, 118)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(26, 13)
        Me.Label20.TabIndex = 43
        Me.Label20.Text = "Obs"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(487, 98)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 13)
        Me.Label19.TabIndex = 42
        Me.Label19.Text = "Code"
        '
        'TxCode
        '
        Me.TxCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxCode.Location = New System.Drawing.Point(525, 93)
        Me.TxCode.Name = "TxCode"
        Me.TxCode.Size = New System.Drawing.Size(285, 20)
        Me.TxCode.TabIndex = 41
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(354, 98)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(43, 13)
        Me.Label15.TabIndex = 40
        Me.Label15.Text = "minutos"
        '
        'TxTempoRetirada
        '
        Me.TxTempoRetirada.Enabled = True
        Me.TxTempoRetirada.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxTempoRetirada.Location = New System.Drawing.Point(320, 93)
        Me.TxTempoRetirada.Name = "TxTempoRetirada"
        Me.TxTempoRetirada.Size = New System.Drawing.Size(28, 20)
        Me.TxTempoRetirada.TabIndex = 39
        Me.TxTempoRetirada.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(239, 98)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(83, 13)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Tempo Retirada"
        '
        'Button12
        '
        Me.Button12.BackColor = System.Drawing.Color.White
        Me.Button12.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button12.FlatAppearance.BorderSize = 0
        Me.Button12.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button12.Location = New System.Drawing.Point(952, 71)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(65, 25)
        Me.Button12.TabIndex = 37
        Me.Button12.Text = "Tempo Entrega"
        Me.Button12.UseVisualStyleBackColor = False
        '
        'TxTarifa
        '
        Me.TxTarifa.Enabled = False
        Me.TxTarifa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxTarifa.Location = New System.Drawing.Point(836, 5)
        Me.TxTarifa.Name = "TxTarifa"
        Me.TxTarifa.Size = New System.Drawing.Size(62, 20)
        Me.TxTarifa.TabIndex = 36
        Me.TxTarifa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(799, 8)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(36, 13)
        Me.Label9.TabIndex = 35
        Me.Label9.Text = "Taxas"
        '
        'TxDesconto
        '
        Me.TxDesconto.Enabled = False
        Me.TxDesconto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxDesconto.Location = New System.Drawing.Point(723, 6)
        Me.TxDesconto.Name = "TxDesconto"
        Me.TxDesconto.Size = New System.Drawing.Size(71, 20)
        Me.TxDesconto.TabIndex = 34
        Me.TxDesconto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(694, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 13)
        Me.Label7.TabIndex = 33
        Me.Label7.Text = "Desc"
        '
        'TxSubTotal
        '
        Me.TxSubTotal.Enabled = False
        Me.TxSubTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxSubTotal.Location = New System.Drawing.Point(591, 6)
        Me.TxSubTotal.Name = "TxSubTotal"
        Me.TxSubTotal.Size = New System.Drawing.Size(93, 20)
        Me.TxSubTotal.TabIndex = 32
        Me.TxSubTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(544, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "SubTotal"
        '
        'Button11
        '
        Me.Button11.BackColor = System.Drawing.Color.DarkOrchid
        Me.Button11.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button11.FlatAppearance.BorderSize = 0
        Me.Button11.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold)
        Me.Button11.Location = New System.Drawing.Point(1018, 71)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(100, 25)
        Me.Button11.TabIndex = 30
        Me.Button11.Text = "Cancelar Logistica"
        Me.Button11.UseVisualStyleBackColor = False
        '
        'Button10
        '
        Me.Button10.BackColor = System.Drawing.Color.SkyBlue
        Me.Button10.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button10.FlatAppearance.BorderSize = 0
        Me.Button10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold)
        Me.Button10.Location = New System.Drawing.Point(1018, 49)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(100, 23)
        Me.Button10.TabIndex = 29
        Me.Button10.Text = "Requisitar Logistica"
        Me.Button10.UseVisualStyleBackColor = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(131, 98)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(43, 13)
        Me.Label17.TabIndex = 29
        Me.Label17.Text = "minutos"
        '
        'TxTempoEntrega
        '
        Me.TxTempoEntrega.Enabled = True
        Me.TxTempoEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxTempoEntrega.Location = New System.Drawing.Point(97, 93)
        Me.TxTempoEntrega.Name = "TxTempoEntrega"
        Me.TxTempoEntrega.Size = New System.Drawing.Size(28, 20)
        Me.TxTempoEntrega.TabIndex = 27
        Me.TxTempoEntrega.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(16, 98)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(80, 13)
        Me.Label16.TabIndex = 26
        Me.Label16.Text = "Tempo Entrega"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(25, 74)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(71, 13)
        Me.Label11.TabIndex = 23
        Me.Label11.Text = "Complemento"
        '
        'TxComplement
        '
        Me.TxComplement.Enabled = False
        Me.TxComplement.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxComplement.Location = New System.Drawing.Point(97, 71)
        Me.TxComplement.Name = "TxComplement"
        Me.TxComplement.Size = New System.Drawing.Size(376, 20)
        Me.TxComplement.TabIndex = 22
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(32, 52)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(59, 13)
        Me.Label10.TabIndex = 21
        Me.Label10.Text = "Referencia"
        '
        'TxReference
        '
        Me.TxReference.Enabled = False
        Me.TxReference.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxReference.Location = New System.Drawing.Point(97, 49)
        Me.TxReference.Name = "TxReference"
        Me.TxReference.Size = New System.Drawing.Size(713, 20)
        Me.TxReference.TabIndex = 20
        '
        'Button8
        '
        Me.Button8.BackColor = System.Drawing.Color.Yellow
        Me.Button8.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button8.FlatAppearance.BorderSize = 0
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button8.Location = New System.Drawing.Point(814, 71)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(65, 23)
        Me.Button8.TabIndex = 19
        Me.Button8.Text = "Finalizar"
        Me.Button8.UseVisualStyleBackColor = False
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.Color.Lime
        Me.Button7.FlatAppearance.BorderColor = System.Drawing.Color.Lime
        Me.Button7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button7.Location = New System.Drawing.Point(850, 49)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(83, 23)
        Me.Button7.TabIndex = 18
        Me.Button7.Text = "Expedir"
        Me.Button7.UseVisualStyleBackColor = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.Red
        Me.Button6.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.Button6.FlatAppearance.BorderSize = 0
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold)
        Me.Button6.Location = New System.Drawing.Point(884, 70)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(65, 25)
        Me.Button6.TabIndex = 17
        Me.Button6.Text = "Cancelar"
        Me.Button6.UseVisualStyleBackColor = False
        '
        'TxFoneEntrega
        '
        Me.TxFoneEntrega.Enabled = False
        Me.TxFoneEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxFoneEntrega.Location = New System.Drawing.Point(800, 27)
        Me.TxFoneEntrega.Name = "TxFoneEntrega"
        Me.TxFoneEntrega.Size = New System.Drawing.Size(313, 20)
        Me.TxFoneEntrega.TabIndex = 16
        '
        'TxTotal
        '
        Me.TxTotal.Enabled = False
        Me.TxTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxTotal.Location = New System.Drawing.Point(994, 5)
        Me.TxTotal.Name = "TxTotal"
        Me.TxTotal.Size = New System.Drawing.Size(119, 20)
        Me.TxTotal.TabIndex = 14
        Me.TxTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(957, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Total"
        '
        'TxNomeCliente
        '
        Me.TxNomeCliente.Enabled = False
        Me.TxNomeCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxNomeCliente.Location = New System.Drawing.Point(146, 6)
        Me.TxNomeCliente.Name = "TxNomeCliente"
        Me.TxNomeCliente.Size = New System.Drawing.Size(384, 20)
        Me.TxNomeCliente.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Endereço Entrega"
        '
        'TxEnderecoEntrega
        '
        Me.TxEnderecoEntrega.Enabled = False
        Me.TxEnderecoEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold)
        Me.TxEnderecoEntrega.Location = New System.Drawing.Point(97, 27)
        Me.TxEnderecoEntrega.Name = "TxEnderecoEntrega"
        Me.TxEnderecoEntrega.Size = New System.Drawing.Size(697, 20)
        Me.TxEnderecoEntrega.TabIndex = 5
        '
        'TxNumEntrega
        '
        Me.TxNumEntrega.Enabled = False
        Me.TxNumEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxNumEntrega.Location = New System.Drawing.Point(78, 5)
        Me.TxNumEntrega.Name = "TxNumEntrega"
        Me.TxNumEntrega.Size = New System.Drawing.Size(60, 20)
        Me.TxNumEntrega.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(75, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Entrega/Mesa"
        '
        'DataGridPgto
        '
        Me.DataGridPgto.BackgroundColor = System.Drawing.Color.White
        Me.DataGridPgto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridPgto.Location = New System.Drawing.Point(820, 506)
        Me.DataGridPgto.Name = "DataGridPgto"
        Me.DataGridPgto.Size = New System.Drawing.Size(303, 84)
        Me.DataGridPgto.TabIndex = 16
        '
        'Button9
        '
        Me.Button9.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.Location = New System.Drawing.Point(1123, 284)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(150, 38)
        Me.Button9.TabIndex = 17
        Me.Button9.Text = "Importar Json"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"IFoodMerchant", "Neemo", "ZENVAFEN", "Wabiz", "Melrelio", "Delivery Direto", "UberEats", "UaiRango", "Delivery Much", "ByFood", "PediZap", "AnotaAi", "Rappi", "ELREBEX", "PedZap", "AiqFome", "PedeAgora", "OiMenu", "GloriaFood", "Meu Cardapio", "Americanas", "FoodyDelivery", "Goomer", "CardapioWeb"})
        Me.ComboBox1.Location = New System.Drawing.Point(1123, 322)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(150, 21)
        Me.ComboBox1.TabIndex = 18
        '
        'DataGridRequisicao
        '
        Me.DataGridRequisicao.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.DataGridRequisicao.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridRequisicao.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Deliver, Me.DataHora, Me.Retorno})
        Me.DataGridRequisicao.Location = New System.Drawing.Point(4, 590)
        Me.DataGridRequisicao.Name = "DataGridRequisicao"
        Me.DataGridRequisicao.Size = New System.Drawing.Size(1285, 145)
        Me.DataGridRequisicao.TabIndex = 19
        '
        'Deliver
        '
        Me.Deliver.HeaderText = "Delivery"
        Me.Deliver.Name = "Deliver"
        Me.Deliver.Width = 150
        '
        'DataHora
        '
        Me.DataHora.HeaderText = "Data/Hora"
        Me.DataHora.Name = "DataHora"
        Me.DataHora.Width = 120
        '
        'Retorno
        '
        Me.Retorno.HeaderText = "Retorno"
        Me.Retorno.Name = "Retorno"
        Me.Retorno.Width = 940
        '
        'Timer2
        '
        Me.Timer2.Interval = 3000
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(1124, 396)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(152, 20)
        Me.Button4.TabIndex = 20
        Me.Button4.Text = "Deletar Interrupção"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ComboBox5
        '
        Me.ComboBox5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox5.FormattingEnabled = True
        Me.ComboBox5.Location = New System.Drawing.Point(1124, 346)
        Me.ComboBox5.Name = "ComboBox5"
        Me.ComboBox5.Size = New System.Drawing.Size(150, 21)
        Me.ComboBox5.TabIndex = 21
        '
        'Button15
        '
        Me.Button15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button15.Location = New System.Drawing.Point(1124, 372)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(152, 20)
        Me.Button15.TabIndex = 22
        Me.Button15.Text = "Listar Interrupções"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(1150, 446)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(19, 16)
        Me.Label25.TabIndex = 23
        Me.Label25.Text = "Id"
        '
        'TxIdInterrupcao
        '
        Me.TxIdInterrupcao.Location = New System.Drawing.Point(1175, 448)
        Me.TxIdInterrupcao.Name = "TxIdInterrupcao"
        Me.TxIdInterrupcao.Size = New System.Drawing.Size(89, 20)
        Me.TxIdInterrupcao.TabIndex = 24
        '
        'Button16
        '
        Me.Button16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button16.Location = New System.Drawing.Point(1124, 470)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(152, 20)
        Me.Button16.TabIndex = 25
        Me.Button16.Text = "Gerar UserCode Manual"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel2.Controls.Add(Me.Button21)
        Me.Panel2.Controls.Add(Me.Button18)
        Me.Panel2.Controls.Add(Me.Button17)
        Me.Panel2.Location = New System.Drawing.Point(820, 482)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(302, 27)
        Me.Panel2.TabIndex = 26
        '
        'Button21
        '
        Me.Button21.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button21.Location = New System.Drawing.Point(204, -2)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(97, 28)
        Me.Button21.TabIndex = 28
        Me.Button21.Text = "Visualizar JSon"
        Me.Button21.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.BackColor = System.Drawing.Color.Cyan
        Me.Button18.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button18.FlatAppearance.BorderSize = 0
        Me.Button18.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold)
        Me.Button18.Location = New System.Drawing.Point(101, -2)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(97, 28)
        Me.Button18.TabIndex = 60
        Me.Button18.Text = "Enviar Pré-Conta Mesa/Cartao"
        Me.Button18.UseVisualStyleBackColor = False
        '
        'Button17
        '
        Me.Button17.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Button17.FlatAppearance.BorderColor = System.Drawing.Color.Yellow
        Me.Button17.FlatAppearance.BorderSize = 0
        Me.Button17.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Bold)
        Me.Button17.Location = New System.Drawing.Point(-2, -3)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(97, 30)
        Me.Button17.TabIndex = 59
        Me.Button17.Text = "Transferir Entrega P/ Mesa/Cartao"
        Me.Button17.UseVisualStyleBackColor = False
        '
        'Button20
        '
        Me.Button20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button20.Location = New System.Drawing.Point(1123, 420)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(152, 20)
        Me.Button20.TabIndex = 27
        Me.Button20.Text = "Detalhes"
        Me.Button20.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(0, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1123, 290)
        Me.TabControl1.TabIndex = 28
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGridView1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1115, 264)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Integração"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DataGridView2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1115, 264)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Taltatix"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sel, Me.Delivery, Me.Situacao, Me.IdEntrega, Me.Serializar, Me.AttrClasse, Me.Inserir, Me.Resultado, Me.NEntrega, Me.Data, Me.IdAPI, Me.Mensagem, Me.Desc, Me.Retirar, Me.Column1, Me.JSon})
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1117, 265)
        Me.DataGridView1.TabIndex = 14
        '
        'Sel
        '
        Me.Sel.HeaderText = "Sel"
        Me.Sel.Name = "Sel"
        Me.Sel.Width = 25
        '
        'Delivery
        '
        Me.Delivery.HeaderText = "Delivery"
        Me.Delivery.Name = "Delivery"
        Me.Delivery.ReadOnly = True
        '
        'Situacao
        '
        Me.Situacao.HeaderText = "Situação"
        Me.Situacao.Name = "Situacao"
        Me.Situacao.ReadOnly = True
        Me.Situacao.Width = 70
        '
        'IdEntrega
        '
        Me.IdEntrega.HeaderText = "Id"
        Me.IdEntrega.Name = "IdEntrega"
        Me.IdEntrega.ReadOnly = True
        Me.IdEntrega.Width = 70
        '
        'Serializar
        '
        Me.Serializar.HeaderText = "Serializar"
        Me.Serializar.Name = "Serializar"
        Me.Serializar.ReadOnly = True
        Me.Serializar.Width = 50
        '
        'AttrClasse
        '
        Me.AttrClasse.HeaderText = "Attr Classe"
        Me.AttrClasse.Name = "AttrClasse"
        Me.AttrClasse.ReadOnly = True
        Me.AttrClasse.Width = 80
        '
        'Inserir
        '
        Me.Inserir.HeaderText = "Inserir"
        Me.Inserir.Name = "Inserir"
        Me.Inserir.ReadOnly = True
        Me.Inserir.Width = 40
        '
        'Resultado
        '
        Me.Resultado.HeaderText = "Resultado"
        Me.Resultado.Name = "Resultado"
        Me.Resultado.ReadOnly = True
        Me.Resultado.Width = 60
        '
        'NEntrega
        '
        Me.NEntrega.HeaderText = "NºEntrega/Mesa"
        Me.NEntrega.Name = "NEntrega"
        Me.NEntrega.ReadOnly = True
        Me.NEntrega.Width = 90
        '
        'Data
        '
        Me.Data.HeaderText = "Data"
        Me.Data.Name = "Data"
        Me.Data.ReadOnly = True
        Me.Data.Width = 120
        '
        'IdAPI
        '
        Me.IdAPI.HeaderText = "Id API"
        Me.IdAPI.Name = "IdAPI"
        Me.IdAPI.ReadOnly = True
        Me.IdAPI.Width = 120
        '
        'Mensagem
        '
        Me.Mensagem.HeaderText = "Mensagem"
        Me.Mensagem.Name = "Mensagem"
        Me.Mensagem.ReadOnly = True
        Me.Mensagem.Width = 270
        '
        'Desc
        '
        Me.Desc.HeaderText = ""
        Me.Desc.Name = "Desc"
        Me.Desc.ReadOnly = True
        Me.Desc.Width = 270
        '
        'Retirar
        '
        Me.Retirar.HeaderText = "Retirar"
        Me.Retirar.Name = "Retirar"
        Me.Retirar.ReadOnly = True
        '
        'Column1
        '
        Me.Column1.HeaderText = ""
        Me.Column1.Name = "Column1"
        '
        'JSon
        '
        Me.JSon.HeaderText = "Json"
        Me.JSon.Name = "JSon"
        Me.JSon.Width = 10000
        '
        'DataGridView2
        '
        Me.DataGridView2.AllowUserToAddRows = False
        Me.DataGridView2.AllowUserToDeleteRows = False
        Me.DataGridView2.AllowUserToResizeRows = False
        Me.DataGridView2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView2.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewCheckBoxColumn1, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.DataGridViewTextBoxColumn5, Me.DataGridViewTextBoxColumn6, Me.DataGridViewTextBoxColumn7, Me.DataGridViewTextBoxColumn8, Me.DataGridViewTextBoxColumn9, Me.DataGridViewTextBoxColumn10, Me.DataGridViewTextBoxColumn11, Me.DataGridViewTextBoxColumn12, Me.DataGridViewCheckBoxColumn2, Me.DataGridViewTextBoxColumn13, Me.DataGridViewTextBoxColumn14})
        Me.DataGridView2.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView2.Name = "DataGridView2"
        Me.DataGridView2.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView2.Size = New System.Drawing.Size(1117, 265)
        Me.DataGridView2.TabIndex = 67
        '
        'DataGridViewCheckBoxColumn1
        '
        Me.DataGridViewCheckBoxColumn1.HeaderText = "Sel"
        Me.DataGridViewCheckBoxColumn1.Name = "DataGridViewCheckBoxColumn1"
        Me.DataGridViewCheckBoxColumn1.Width = 25
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Delivery"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Situação"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 70
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Id"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 70
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Serializar"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.Width = 50
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "Attr Classe"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.Width = 80
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "Inserir"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.Width = 40
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "Resultado"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.ReadOnly = True
        Me.DataGridViewTextBoxColumn7.Width = 60
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "NºEntrega/Mesa"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.ReadOnly = True
        Me.DataGridViewTextBoxColumn8.Width = 90
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = "Data"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.ReadOnly = True
        Me.DataGridViewTextBoxColumn9.Width = 120
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.HeaderText = "Id API"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.ReadOnly = True
        Me.DataGridViewTextBoxColumn10.Width = 120
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.HeaderText = "Mensagem"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.ReadOnly = True
        Me.DataGridViewTextBoxColumn11.Width = 270
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = ""
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.ReadOnly = True
        Me.DataGridViewTextBoxColumn12.Width = 270
        '
        'DataGridViewCheckBoxColumn2
        '
        Me.DataGridViewCheckBoxColumn2.HeaderText = "Retirar"
        Me.DataGridViewCheckBoxColumn2.Name = "DataGridViewCheckBoxColumn2"
        Me.DataGridViewCheckBoxColumn2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.HeaderText = ""
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.HeaderText = "Json"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        Me.DataGridViewTextBoxColumn14.Width = 10000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1276, 737)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button20)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Button16)
        Me.Controls.Add(Me.TxIdInterrupcao)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.ComboBox5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.DataGridRequisicao)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.DataGridPgto)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.DataGridProd)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Integração"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridRequisicao, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
