<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLogin
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TxLogin = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxSenha = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.CheckIFood = New System.Windows.Forms.CheckBox()
        Me.CheckZENVAFEN = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckNeemo = New System.Windows.Forms.CheckBox()
        Me.CheckMelrelio = New System.Windows.Forms.CheckBox()
        Me.CheckImpressao = New System.Windows.Forms.CheckBox()
        Me.CheckWabiz = New System.Windows.Forms.CheckBox()
        Me.CheckOiMenu = New System.Windows.Forms.CheckBox()
        Me.CheckDeliveryDireto = New System.Windows.Forms.CheckBox()
        Me.CheckValvonex = New System.Windows.Forms.CheckBox()
        Me.CheckUberEats = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckUaiRango = New System.Windows.Forms.CheckBox()
        Me.CheckDeliveryMuch = New System.Windows.Forms.CheckBox()
        Me.CheckByFood = New System.Windows.Forms.CheckBox()
        Me.CheckPediZap = New System.Windows.Forms.CheckBox()
        Me.CheckAnotaAi = New System.Windows.Forms.CheckBox()
        Me.CheckRappi = New System.Windows.Forms.CheckBox()
        Me.CheckELREBEX = New System.Windows.Forms.CheckBox()
        Me.CheckPedZap = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.HoraProcuraPedido = New System.Windows.Forms.MaskedTextBox()
        Me.DataProcuraPedido = New System.Windows.Forms.MaskedTextBox()
        Me.CheckFoodyDelivery = New System.Windows.Forms.CheckBox()
        Me.CheckAiqFome = New System.Windows.Forms.CheckBox()
        Me.CheckPedeAgora = New System.Windows.Forms.CheckBox()
        Me.CheckGloriaFood = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.RMicrosoftEdge = New System.Windows.Forms.RadioButton()
        Me.RMozilla = New System.Windows.Forms.RadioButton()
        Me.RGoogleChome = New System.Windows.Forms.RadioButton()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.CheckMeuCardapio = New System.Windows.Forms.CheckBox()
        Me.CheckAmericanas = New System.Windows.Forms.CheckBox()
        Me.CheckGoomer = New System.Windows.Forms.CheckBox()
        Me.LVmx = New System.Windows.Forms.Label()
        Me.CheckJimiRobo = New System.Windows.Forms.CheckBox()
        Me.CheckCardapioWeb = New System.Windows.Forms.CheckBox()
        Me.GroupBox2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxLogin
        '
        Me.TxLogin.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxLogin.Location = New System.Drawing.Point(6, 16)
        Me.TxLogin.MaxLength = 6
        Me.TxLogin.Name = "TxLogin"
        Me.TxLogin.Size = New System.Drawing.Size(111, 26)
        Me.TxLogin.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Login"
        '
        'TxSenha
        '
        Me.TxSenha.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxSenha.Location = New System.Drawing.Point(6, 59)
        Me.TxSenha.MaxLength = 6
        Me.TxSenha.Name = "TxSenha"
        Me.TxSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxSenha.Size = New System.Drawing.Size(109, 26)
        Me.TxSenha.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Senha"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(111, 308)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(119, 33)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(236, 308)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(119, 33)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Cancelar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 393)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Porta Impressora"
        Me.Label4.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Red
        Me.Label5.Location = New System.Drawing.Point(262, 79)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Resolução Tela"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(269, 92)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(70, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "1280 x 800"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(5, 406)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(294, 21)
        Me.ComboBox1.TabIndex = 10
        Me.ComboBox1.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 443)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(192, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Nº Impressora/Comando Entrega"
        Me.Label3.Visible = False
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(5, 459)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(195, 21)
        Me.ComboBox2.TabIndex = 12
        Me.ComboBox2.Visible = False
        '
        'CheckIFood
        '
        Me.CheckIFood.AutoSize = True
        Me.CheckIFood.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckIFood.Location = New System.Drawing.Point(3, 151)
        Me.CheckIFood.Name = "CheckIFood"
        Me.CheckIFood.Size = New System.Drawing.Size(66, 17)
        Me.CheckIFood.TabIndex = 15
        Me.CheckIFood.Tag = ""
        Me.CheckIFood.Text = "IFood-I"
        Me.CheckIFood.UseVisualStyleBackColor = True
        '
        'CheckZENVAFEN
        '
        Me.CheckZENVAFEN.AutoSize = True
        Me.CheckZENVAFEN.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckZENVAFEN.Location = New System.Drawing.Point(67, 151)
        Me.CheckZENVAFEN.Name = "CheckZENVAFEN"
        Me.CheckZENVAFEN.Size = New System.Drawing.Size(64, 17)
        Me.CheckZENVAFEN.TabIndex = 16
        Me.CheckZENVAFEN.Text = "ZENVAFEN-C"
        Me.CheckZENVAFEN.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CheckBox1.Location = New System.Drawing.Point(4, 285)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(292, 17)
        Me.CheckBox1.TabIndex = 17
        Me.CheckBox1.Text = "Iniciar a Aplicação Não Importando os Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckNeemo
        '
        Me.CheckNeemo.AutoSize = True
        Me.CheckNeemo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckNeemo.Location = New System.Drawing.Point(130, 151)
        Me.CheckNeemo.Name = "CheckNeemo"
        Me.CheckNeemo.Size = New System.Drawing.Size(78, 17)
        Me.CheckNeemo.TabIndex = 18
        Me.CheckNeemo.Text = "Neemo-N"
        Me.CheckNeemo.UseVisualStyleBackColor = True
        '
        'CheckMelrelio
        '
        Me.CheckMelrelio.AutoSize = True
        Me.CheckMelrelio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckMelrelio.Location = New System.Drawing.Point(208, 151)
        Me.CheckMelrelio.Name = "CheckMelrelio"
        Me.CheckMelrelio.Size = New System.Drawing.Size(74, 17)
        Me.CheckMelrelio.TabIndex = 19
        Me.CheckMelrelio.Text = "Melrelio-A"
        Me.CheckMelrelio.UseVisualStyleBackColor = True
        '
        'CheckImpressao
        '
        Me.CheckImpressao.AutoSize = True
        Me.CheckImpressao.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckImpressao.Location = New System.Drawing.Point(246, 459)
        Me.CheckImpressao.Name = "CheckImpressao"
        Me.CheckImpressao.Size = New System.Drawing.Size(96, 17)
        Me.CheckImpressao.TabIndex = 20
        Me.CheckImpressao.Text = "Não Imprimir"
        Me.CheckImpressao.UseVisualStyleBackColor = True
        Me.CheckImpressao.Visible = False
        '
        'CheckWabiz
        '
        Me.CheckWabiz.AutoSize = True
        Me.CheckWabiz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckWabiz.Location = New System.Drawing.Point(282, 151)
        Me.CheckWabiz.Name = "CheckWabiz"
        Me.CheckWabiz.Size = New System.Drawing.Size(77, 17)
        Me.CheckWabiz.TabIndex = 21
        Me.CheckWabiz.Text = "Wabiz-W"
        Me.CheckWabiz.UseVisualStyleBackColor = True
        '
        'CheckOiMenu
        '
        Me.CheckOiMenu.AutoSize = True
        Me.CheckOiMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckOiMenu.Location = New System.Drawing.Point(354, 151)
        Me.CheckOiMenu.Name = "CheckOiMenu"
        Me.CheckOiMenu.Size = New System.Drawing.Size(81, 17)
        Me.CheckOiMenu.TabIndex = 22
        Me.CheckOiMenu.Text = "OiMenu-E"
        Me.CheckOiMenu.UseVisualStyleBackColor = True
        '
        'CheckDeliveryDireto
        '
        Me.CheckDeliveryDireto.AutoSize = True
        Me.CheckDeliveryDireto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckDeliveryDireto.Location = New System.Drawing.Point(2, 174)
        Me.CheckDeliveryDireto.Name = "CheckDeliveryDireto"
        Me.CheckDeliveryDireto.Size = New System.Drawing.Size(119, 17)
        Me.CheckDeliveryDireto.TabIndex = 23
        Me.CheckDeliveryDireto.Text = "DeliveryDireto-D"
        Me.CheckDeliveryDireto.UseVisualStyleBackColor = True
        '
        'CheckValvonex
        '
        Me.CheckValvonex.AutoSize = True
        Me.CheckValvonex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckValvonex.Location = New System.Drawing.Point(121, 174)
        Me.CheckValvonex.Name = "CheckValvonex"
        Me.CheckValvonex.Size = New System.Drawing.Size(102, 17)
        Me.CheckValvonex.TabIndex = 24
        Me.CheckValvonex.Text = "FoodCrowd-O"
        Me.CheckValvonex.UseVisualStyleBackColor = True
        '
        'CheckUberEats
        '
        Me.CheckUberEats.AutoSize = True
        Me.CheckUberEats.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckUberEats.Location = New System.Drawing.Point(227, 174)
        Me.CheckUberEats.Name = "CheckUberEats"
        Me.CheckUberEats.Size = New System.Drawing.Size(91, 17)
        Me.CheckUberEats.TabIndex = 25
        Me.CheckUberEats.Text = "UberEats-U"
        Me.CheckUberEats.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(137, 87)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(73, 13)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Maquina »»"
        '
        'CheckUaiRango
        '
        Me.CheckUaiRango.AutoSize = True
        Me.CheckUaiRango.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckUaiRango.Location = New System.Drawing.Point(324, 174)
        Me.CheckUaiRango.Name = "CheckUaiRango"
        Me.CheckUaiRango.Size = New System.Drawing.Size(95, 17)
        Me.CheckUaiRango.TabIndex = 27
        Me.CheckUaiRango.Text = "UaiRango-R"
        Me.CheckUaiRango.UseVisualStyleBackColor = True
        '
        'CheckDeliveryMuch
        '
        Me.CheckDeliveryMuch.AutoSize = True
        Me.CheckDeliveryMuch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckDeliveryMuch.Location = New System.Drawing.Point(2, 197)
        Me.CheckDeliveryMuch.Name = "CheckDeliveryMuch"
        Me.CheckDeliveryMuch.Size = New System.Drawing.Size(121, 17)
        Me.CheckDeliveryMuch.TabIndex = 28
        Me.CheckDeliveryMuch.Text = "Delivery Much-M"
        Me.CheckDeliveryMuch.UseVisualStyleBackColor = True
        '
        'CheckByFood
        '
        Me.CheckByFood.AutoSize = True
        Me.CheckByFood.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckByFood.Location = New System.Drawing.Point(121, 196)
        Me.CheckByFood.Name = "CheckByFood"
        Me.CheckByFood.Size = New System.Drawing.Size(80, 17)
        Me.CheckByFood.TabIndex = 29
        Me.CheckByFood.Text = "ByFood-B"
        Me.CheckByFood.UseVisualStyleBackColor = True
        '
        'CheckPediZap
        '
        Me.CheckPediZap.AutoSize = True
        Me.CheckPediZap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPediZap.Location = New System.Drawing.Point(207, 196)
        Me.CheckPediZap.Name = "CheckPediZap"
        Me.CheckPediZap.Size = New System.Drawing.Size(85, 17)
        Me.CheckPediZap.TabIndex = 30
        Me.CheckPediZap.Text = "PediZap-Z"
        Me.CheckPediZap.UseVisualStyleBackColor = True
        '
        'CheckAnotaAi
        '
        Me.CheckAnotaAi.AutoSize = True
        Me.CheckAnotaAi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckAnotaAi.Location = New System.Drawing.Point(298, 196)
        Me.CheckAnotaAi.Name = "CheckAnotaAi"
        Me.CheckAnotaAi.Size = New System.Drawing.Size(88, 17)
        Me.CheckAnotaAi.TabIndex = 31
        Me.CheckAnotaAi.Text = "Anota Aí-T"
        Me.CheckAnotaAi.UseVisualStyleBackColor = True
        '
        'CheckRappi
        '
        Me.CheckRappi.AutoSize = True
        Me.CheckRappi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckRappi.Location = New System.Drawing.Point(2, 220)
        Me.CheckRappi.Name = "CheckRappi"
        Me.CheckRappi.Size = New System.Drawing.Size(71, 17)
        Me.CheckRappi.TabIndex = 32
        Me.CheckRappi.Text = "Rappi-X"
        Me.CheckRappi.UseVisualStyleBackColor = True
        '
        'CheckELREBEX
        '
        Me.CheckELREBEX.AutoSize = True
        Me.CheckELREBEX.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckELREBEX.Location = New System.Drawing.Point(78, 220)
        Me.CheckELREBEX.Name = "CheckELREBEX"
        Me.CheckELREBEX.Size = New System.Drawing.Size(82, 17)
        Me.CheckELREBEX.TabIndex = 33
        Me.CheckELREBEX.Text = "ELREBEX-Q"
        Me.CheckELREBEX.UseVisualStyleBackColor = True
        '
        'CheckPedZap
        '
        Me.CheckPedZap.AutoSize = True
        Me.CheckPedZap.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPedZap.Location = New System.Drawing.Point(168, 219)
        Me.CheckPedZap.Name = "CheckPedZap"
        Me.CheckPedZap.Size = New System.Drawing.Size(81, 17)
        Me.CheckPedZap.TabIndex = 34
        Me.CheckPedZap.Text = "PedZap-L"
        Me.CheckPedZap.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.HoraProcuraPedido)
        Me.GroupBox2.Controls.Add(Me.DataProcuraPedido)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(6, 103)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(337, 45)
        Me.GroupBox2.TabIndex = 35
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Data/Hora Inicial de Procura de Pedidos"
        '
        'HoraProcuraPedido
        '
        Me.HoraProcuraPedido.Enabled = False
        Me.HoraProcuraPedido.Location = New System.Drawing.Point(93, 19)
        Me.HoraProcuraPedido.Mask = "00:00:00"
        Me.HoraProcuraPedido.Name = "HoraProcuraPedido"
        Me.HoraProcuraPedido.Size = New System.Drawing.Size(47, 17)
        Me.HoraProcuraPedido.TabIndex = 1
        Me.HoraProcuraPedido.Text = "000000"
        Me.HoraProcuraPedido.ValidatingType = GetType(Date)
        '
        'DataProcuraPedido
        '
        Me.DataProcuraPedido.Location = New System.Drawing.Point(11, 19)
        Me.DataProcuraPedido.Mask = "00/00/0000"
        Me.DataProcuraPedido.Name = "DataProcuraPedido"
        Me.DataProcuraPedido.Size = New System.Drawing.Size(70, 17)
        Me.DataProcuraPedido.TabIndex = 0
        Me.DataProcuraPedido.ValidatingType = GetType(Date)
        '
        'CheckFoodyDelivery
        '
        Me.CheckFoodyDelivery.AutoSize = True
        Me.CheckFoodyDelivery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckFoodyDelivery.Location = New System.Drawing.Point(258, 219)
        Me.CheckFoodyDelivery.Name = "CheckFoodyDelivery"
        Me.CheckFoodyDelivery.Size = New System.Drawing.Size(122, 17)
        Me.CheckFoodyDelivery.TabIndex = 36
        Me.CheckFoodyDelivery.Text = "Foody Delivery-Y"
        Me.CheckFoodyDelivery.UseVisualStyleBackColor = True
        '
        'CheckAiqFome
        '
        Me.CheckAiqFome.AutoSize = True
        Me.CheckAiqFome.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckAiqFome.Location = New System.Drawing.Point(2, 243)
        Me.CheckAiqFome.Name = "CheckAiqFome"
        Me.CheckAiqFome.Size = New System.Drawing.Size(85, 17)
        Me.CheckAiqFome.TabIndex = 37
        Me.CheckAiqFome.Text = "AiqFome-F"
        Me.CheckAiqFome.UseVisualStyleBackColor = True
        '
        'CheckPedeAgora
        '
        Me.CheckPedeAgora.AutoSize = True
        Me.CheckPedeAgora.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckPedeAgora.Location = New System.Drawing.Point(86, 242)
        Me.CheckPedeAgora.Name = "CheckPedeAgora"
        Me.CheckPedeAgora.Size = New System.Drawing.Size(101, 17)
        Me.CheckPedeAgora.TabIndex = 38
        Me.CheckPedeAgora.Text = "PedeAgora-G"
        Me.CheckPedeAgora.UseVisualStyleBackColor = True
        '
        'CheckGloriaFood
        '
        Me.CheckGloriaFood.AutoSize = True
        Me.CheckGloriaFood.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckGloriaFood.Location = New System.Drawing.Point(193, 242)
        Me.CheckGloriaFood.Name = "CheckGloriaFood"
        Me.CheckGloriaFood.Size = New System.Drawing.Size(99, 17)
        Me.CheckGloriaFood.TabIndex = 39
        Me.CheckGloriaFood.Text = "GloriaFood-K"
        Me.CheckGloriaFood.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.RMicrosoftEdge)
        Me.Panel3.Controls.Add(Me.RMozilla)
        Me.Panel3.Controls.Add(Me.RGoogleChome)
        Me.Panel3.Controls.Add(Me.Label25)
        Me.Panel3.Location = New System.Drawing.Point(210, 2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(144, 65)
        Me.Panel3.TabIndex = 40
        '
        'RMicrosoftEdge
        '
        Me.RMicrosoftEdge.AutoSize = True
        Me.RMicrosoftEdge.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RMicrosoftEdge.Location = New System.Drawing.Point(8, 48)
        Me.RMicrosoftEdge.Name = "RMicrosoftEdge"
        Me.RMicrosoftEdge.Size = New System.Drawing.Size(74, 13)
        Me.RMicrosoftEdge.TabIndex = 35
        Me.RMicrosoftEdge.Text = "Microsoft Edge"
        Me.RMicrosoftEdge.UseVisualStyleBackColor = True
        '
        'RMozilla
        '
        Me.RMozilla.AutoSize = True
        Me.RMozilla.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RMozilla.Location = New System.Drawing.Point(8, 32)
        Me.RMozilla.Name = "RMozilla"
        Me.RMozilla.Size = New System.Drawing.Size(74, 13)
        Me.RMozilla.TabIndex = 34
        Me.RMozilla.Text = "Mozilla Firefox"
        Me.RMozilla.UseVisualStyleBackColor = True
        '
        'RGoogleChome
        '
        Me.RGoogleChome.AutoSize = True
        Me.RGoogleChome.Checked = True
        Me.RGoogleChome.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RGoogleChome.Location = New System.Drawing.Point(8, 16)
        Me.RGoogleChome.Name = "RGoogleChome"
        Me.RGoogleChome.Size = New System.Drawing.Size(77, 13)
        Me.RGoogleChome.TabIndex = 33
        Me.RGoogleChome.TabStop = True
        Me.RGoogleChome.Text = "Google Chrome"
        Me.RGoogleChome.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.ForeColor = System.Drawing.Color.Fuchsia
        Me.Label25.Location = New System.Drawing.Point(6, 3)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(125, 9)
        Me.Label25.TabIndex = 32
        Me.Label25.Text = "Navegador Padrão Desta Aplicação"
        '
        'CheckMeuCardapio
        '
        Me.CheckMeuCardapio.AutoSize = True
        Me.CheckMeuCardapio.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckMeuCardapio.Location = New System.Drawing.Point(298, 242)
        Me.CheckMeuCardapio.Name = "CheckMeuCardapio"
        Me.CheckMeuCardapio.Size = New System.Drawing.Size(114, 17)
        Me.CheckMeuCardapio.TabIndex = 41
        Me.CheckMeuCardapio.Text = "Meu Cardapio-J"
        Me.CheckMeuCardapio.UseVisualStyleBackColor = True
        '
        'CheckAmericanas
        '
        Me.CheckAmericanas.AutoSize = True
        Me.CheckAmericanas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckAmericanas.Location = New System.Drawing.Point(2, 266)
        Me.CheckAmericanas.Name = "CheckAmericanas"
        Me.CheckAmericanas.Size = New System.Drawing.Size(103, 17)
        Me.CheckAmericanas.TabIndex = 42
        Me.CheckAmericanas.Text = "Americanas-S"
        Me.CheckAmericanas.UseVisualStyleBackColor = True
        '
        'CheckGoomer
        '
        Me.CheckGoomer.AutoSize = True
        Me.CheckGoomer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckGoomer.Location = New System.Drawing.Point(106, 265)
        Me.CheckGoomer.Name = "CheckGoomer"
        Me.CheckGoomer.Size = New System.Drawing.Size(81, 17)
        Me.CheckGoomer.TabIndex = 43
        Me.CheckGoomer.Text = "Goomer-V"
        Me.CheckGoomer.UseVisualStyleBackColor = True
        '
        'LVmx
        '
        Me.LVmx.AutoSize = True
        Me.LVmx.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LVmx.Location = New System.Drawing.Point(3, 88)
        Me.LVmx.Name = "LVmx"
        Me.LVmx.Size = New System.Drawing.Size(30, 13)
        Me.LVmx.TabIndex = 44
        Me.LVmx.Text = "Vmx"
        Me.LVmx.Visible = False
        '
        'CheckJimiRobo
        '
        Me.CheckJimiRobo.AutoSize = True
        Me.CheckJimiRobo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckJimiRobo.Location = New System.Drawing.Point(193, 265)
        Me.CheckJimiRobo.Name = "CheckJimiRobo"
        Me.CheckJimiRobo.Size = New System.Drawing.Size(88, 17)
        Me.CheckJimiRobo.TabIndex = 45
        Me.CheckJimiRobo.Text = "JimiRobo-0"
        Me.CheckJimiRobo.UseVisualStyleBackColor = True
        '
        'CheckCardapioWeb
        '
        Me.CheckCardapioWeb.AutoSize = True
        Me.CheckCardapioWeb.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckCardapioWeb.Location = New System.Drawing.Point(290, 265)
        Me.CheckCardapioWeb.Name = "CheckCardapioWeb"
        Me.CheckCardapioWeb.Size = New System.Drawing.Size(113, 17)
        Me.CheckCardapioWeb.TabIndex = 46
        Me.CheckCardapioWeb.Text = "CardapioWeb-1"
        Me.CheckCardapioWeb.UseVisualStyleBackColor = True
        '
        'FrmLogin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(431, 346)
        Me.Controls.Add(Me.CheckCardapioWeb)
        Me.Controls.Add(Me.CheckJimiRobo)
        Me.Controls.Add(Me.LVmx)
        Me.Controls.Add(Me.CheckGoomer)
        Me.Controls.Add(Me.CheckAmericanas)
        Me.Controls.Add(Me.CheckMeuCardapio)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.CheckGloriaFood)
        Me.Controls.Add(Me.CheckPedeAgora)
        Me.Controls.Add(Me.CheckAiqFome)
        Me.Controls.Add(Me.CheckFoodyDelivery)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.CheckPedZap)
        Me.Controls.Add(Me.CheckELREBEX)
        Me.Controls.Add(Me.CheckRappi)
        Me.Controls.Add(Me.CheckAnotaAi)
        Me.Controls.Add(Me.CheckPediZap)
        Me.Controls.Add(Me.CheckByFood)
        Me.Controls.Add(Me.CheckDeliveryMuch)
        Me.Controls.Add(Me.CheckUaiRango)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CheckUberEats)
        Me.Controls.Add(Me.CheckValvonex)
        Me.Controls.Add(Me.CheckDeliveryDireto)
        Me.Controls.Add(Me.CheckOiMenu)
        Me.Controls.Add(Me.CheckWabiz)
        Me.Controls.Add(Me.CheckImpressao)
        Me.Controls.Add(Me.CheckMelrelio)
        Me.Controls.Add(Me.CheckNeemo)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.CheckZENVAFEN)
        Me.Controls.Add(Me.CheckIFood)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxSenha)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxLogin)
        Me.Name = "FrmLogin"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Login"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxLogin As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxSenha As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents CheckIFood As CheckBox
    Friend WithEvents CheckZENVAFEN As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckNeemo As CheckBox
    Friend WithEvents CheckMelrelio As CheckBox
    Friend WithEvents CheckImpressao As CheckBox
    Friend WithEvents CheckWabiz As CheckBox
    Friend WithEvents CheckOiMenu As CheckBox
    Friend WithEvents CheckDeliveryDireto As CheckBox
    Friend WithEvents CheckValvonex As CheckBox
    Friend WithEvents CheckUberEats As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents CheckUaiRango As CheckBox
    Friend WithEvents CheckDeliveryMuch As CheckBox
    Friend WithEvents CheckByFood As CheckBox
    Friend WithEvents CheckPediZap As CheckBox
    Friend WithEvents CheckAnotaAi As CheckBox
    Friend WithEvents CheckRappi As CheckBox
    Friend WithEvents CheckELREBEX As CheckBox
    Friend WithEvents CheckPedZap As CheckBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents HoraProcuraPedido As MaskedTextBox
    Friend WithEvents DataProcuraPedido As MaskedTextBox
    Friend WithEvents CheckFoodyDelivery As CheckBox
    Friend WithEvents CheckAiqFome As CheckBox
    Friend WithEvents CheckPedeAgora As CheckBox
    Friend WithEvents CheckGloriaFood As CheckBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents RMozilla As RadioButton
    Friend WithEvents RGoogleChome As RadioButton
    Friend WithEvents Label25 As Label
    Friend WithEvents RMicrosoftEdge As RadioButton
    Friend WithEvents CheckMeuCardapio As CheckBox
    Friend WithEvents CheckAmericanas As CheckBox
    Friend WithEvents CheckGoomer As CheckBox
    Friend WithEvents LVmx As Label
    Friend WithEvents CheckJimiRobo As CheckBox
    Friend WithEvents CheckCardapioWeb As CheckBox
End Class
