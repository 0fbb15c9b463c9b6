<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmNegociacao
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    'Ele pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DataGridPgto = New System.Windows.Forms.DataGridView()
        Me.DataGridProd = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxDisplayId = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TxObs1 = New System.Windows.Forms.TextBox()
        Me.TxIdPedido = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxObs = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxDelivery = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxDesconto = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxCidade = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxBairro = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxFoneEntrega = New System.Windows.Forms.TextBox()
        Me.TxMascaraEntrega = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxTotal = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxTarifa = New System.Windows.Forms.TextBox()
        Me.TxSubTotal = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxNomeCliente = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxEnderecoEntrega = New System.Windows.Forms.TextBox()
        Me.TxNumeroEntrega = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.LabelCreatedAt = New System.Windows.Forms.Label()
        Me.LabelExpiredAt = New System.Windows.Forms.Label()
        Me.TxAction = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxIdDispute = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxType = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxGroup = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxMessage = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TxTimeOutAction = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TxEvidences = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TxDataCriacao = New System.Windows.Forms.TextBox()
        Me.TxDataExpiracao = New System.Windows.Forms.TextBox()
        Me.TxItensCancelar = New System.Windows.Forms.TextBox()
        Me.TxSubItensCancelar = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.TxValorPropostaInicial = New System.Windows.Forms.TextBox()
        Me.TxIdAlternative = New System.Windows.Forms.TextBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TxValorProposta = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TxMessageResposta = New System.Windows.Forms.TextBox()
        Me.ComboAlternatives = New System.Windows.Forms.CheckedListBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.CheckedListRazoes = New System.Windows.Forms.CheckedListBox()
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridPgto
        '
        Me.DataGridPgto.BackgroundColor = System.Drawing.Color.White
        Me.DataGridPgto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridPgto.Location = New System.Drawing.Point(0, 248)
        Me.DataGridPgto.Name = "DataGridPgto"
        Me.DataGridPgto.Size = New System.Drawing.Size(980, 77)
        Me.DataGridPgto.TabIndex = 23
        '
        'DataGridProd
        '
        Me.DataGridProd.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DataGridProd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridProd.Location = New System.Drawing.Point(0, 141)
        Me.DataGridProd.Name = "DataGridProd"
        Me.DataGridProd.Size = New System.Drawing.Size(980, 110)
        Me.DataGridProd.TabIndex = 22
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Controls.Add(Me.TxDisplayId)
        Me.Panel1.Controls.Add(Me.Label32)
        Me.Panel1.Controls.Add(Me.TxObs1)
        Me.Panel1.Controls.Add(Me.TxIdPedido)
        Me.Panel1.Controls.Add(Me.Label14)
        Me.Panel1.Controls.Add(Me.TxObs)
        Me.Panel1.Controls.Add(Me.Label13)
        Me.Panel1.Controls.Add(Me.Label12)
        Me.Panel1.Controls.Add(Me.TxDelivery)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.TxDesconto)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.TxCidade)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.TxBairro)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TxFoneEntrega)
        Me.Panel1.Controls.Add(Me.TxMascaraEntrega)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.TxTotal)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.TxTarifa)
        Me.Panel1.Controls.Add(Me.TxSubTotal)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.TxNomeCliente)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.TxEnderecoEntrega)
        Me.Panel1.Controls.Add(Me.TxNumeroEntrega)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(0, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(980, 141)
        Me.Panel1.TabIndex = 21
        '
        'TxDisplayId
        '
        Me.TxDisplayId.Enabled = False
        Me.TxDisplayId.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDisplayId.Location = New System.Drawing.Point(459, 86)
        Me.TxDisplayId.Name = "TxDisplayId"
        Me.TxDisplayId.Size = New System.Drawing.Size(82, 20)
        Me.TxDisplayId.TabIndex = 33
        Me.TxDisplayId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(400, 91)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(59, 13)
        Me.Label32.TabIndex = 32
        Me.Label32.Text = "DisplayId »"
        '
        'TxObs1
        '
        Me.TxObs1.Enabled = False
        Me.TxObs1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxObs1.Location = New System.Drawing.Point(550, 112)
        Me.TxObs1.Name = "TxObs1"
        Me.TxObs1.Size = New System.Drawing.Size(411, 20)
        Me.TxObs1.TabIndex = 31
        '
        'TxIdPedido
        '
        Me.TxIdPedido.Enabled = False
        Me.TxIdPedido.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxIdPedido.Location = New System.Drawing.Point(611, 88)
        Me.TxIdPedido.Name = "TxIdPedido"
        Me.TxIdPedido.Size = New System.Drawing.Size(350, 20)
        Me.TxIdPedido.TabIndex = 30
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(547, 88)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(58, 13)
        Me.Label14.TabIndex = 29
        Me.Label14.Text = "IdPedido »"
        '
        'TxObs
        '
        Me.TxObs.Enabled = False
        Me.TxObs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxObs.Location = New System.Drawing.Point(46, 112)
        Me.TxObs.Name = "TxObs"
        Me.TxObs.Size = New System.Drawing.Size(498, 20)
        Me.TxObs.TabIndex = 28
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(2, 112)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(35, 13)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "Obs »"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(464, 37)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "Delivery »"
        '
        'TxDelivery
        '
        Me.TxDelivery.Enabled = False
        Me.TxDelivery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDelivery.Location = New System.Drawing.Point(524, 34)
        Me.TxDelivery.Name = "TxDelivery"
        Me.TxDelivery.Size = New System.Drawing.Size(82, 20)
        Me.TxDelivery.TabIndex = 25
        Me.TxDelivery.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(314, 37)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 13)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "Desconto »"
        '
        'TxDesconto
        '
        Me.TxDesconto.Enabled = False
        Me.TxDesconto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDesconto.Location = New System.Drawing.Point(382, 34)
        Me.TxDesconto.Name = "TxDesconto"
        Me.TxDesconto.Size = New System.Drawing.Size(67, 20)
        Me.TxDesconto.TabIndex = 23
        Me.TxDesconto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(2, 88)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 13)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "Cidade-UF »"
        '
        'TxCidade
        '
        Me.TxCidade.Enabled = False
        Me.TxCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxCidade.Location = New System.Drawing.Point(74, 86)
        Me.TxCidade.Name = "TxCidade"
        Me.TxCidade.Size = New System.Drawing.Size(318, 20)
        Me.TxCidade.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(565, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Bairro »"
        '
        'TxBairro
        '
        Me.TxBairro.Enabled = False
        Me.TxBairro.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxBairro.Location = New System.Drawing.Point(614, 61)
        Me.TxBairro.Name = "TxBairro"
        Me.TxBairro.Size = New System.Drawing.Size(347, 20)
        Me.TxBairro.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(683, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Telefone »"
        '
        'TxFoneEntrega
        '
        Me.TxFoneEntrega.Enabled = False
        Me.TxFoneEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxFoneEntrega.Location = New System.Drawing.Point(747, 7)
        Me.TxFoneEntrega.Name = "TxFoneEntrega"
        Me.TxFoneEntrega.Size = New System.Drawing.Size(214, 20)
        Me.TxFoneEntrega.TabIndex = 17
        '
        'TxMascaraEntrega
        '
        Me.TxMascaraEntrega.Enabled = False
        Me.TxMascaraEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxMascaraEntrega.Location = New System.Drawing.Point(826, 33)
        Me.TxMascaraEntrega.Name = "TxMascaraEntrega"
        Me.TxMascaraEntrega.Size = New System.Drawing.Size(135, 20)
        Me.TxMascaraEntrega.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(763, 37)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Mascara »"
        '
        'TxTotal
        '
        Me.TxTotal.Enabled = False
        Me.TxTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTotal.Location = New System.Drawing.Point(668, 34)
        Me.TxTotal.Name = "TxTotal"
        Me.TxTotal.Size = New System.Drawing.Size(87, 20)
        Me.TxTotal.TabIndex = 14
        Me.TxTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(622, 37)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Total »"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(173, 37)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Tarifa »"
        '
        'TxTarifa
        '
        Me.TxTarifa.Enabled = False
        Me.TxTarifa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTarifa.Location = New System.Drawing.Point(222, 34)
        Me.TxTarifa.Name = "TxTarifa"
        Me.TxTarifa.Size = New System.Drawing.Size(86, 20)
        Me.TxTarifa.TabIndex = 11
        Me.TxTarifa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxSubTotal
        '
        Me.TxSubTotal.Enabled = False
        Me.TxSubTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxSubTotal.Location = New System.Drawing.Point(63, 34)
        Me.TxSubTotal.Name = "TxSubTotal"
        Me.TxSubTotal.Size = New System.Drawing.Size(103, 20)
        Me.TxSubTotal.TabIndex = 10
        Me.TxSubTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "SubTotal »"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(197, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Cliente »"
        '
        'TxNomeCliente
        '
        Me.TxNomeCliente.Enabled = False
        Me.TxNomeCliente.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxNomeCliente.Location = New System.Drawing.Point(251, 7)
        Me.TxNomeCliente.Name = "TxNomeCliente"
        Me.TxNomeCliente.Size = New System.Drawing.Size(413, 20)
        Me.TxNomeCliente.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(1, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Endereço Entrega »"
        '
        'TxEnderecoEntrega
        '
        Me.TxEnderecoEntrega.Enabled = False
        Me.TxEnderecoEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxEnderecoEntrega.Location = New System.Drawing.Point(109, 60)
        Me.TxEnderecoEntrega.Name = "TxEnderecoEntrega"
        Me.TxEnderecoEntrega.Size = New System.Drawing.Size(435, 20)
        Me.TxEnderecoEntrega.TabIndex = 5
        '
        'TxNumeroEntrega
        '
        Me.TxNumeroEntrega.Enabled = False
        Me.TxNumeroEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxNumeroEntrega.Location = New System.Drawing.Point(62, 7)
        Me.TxNumeroEntrega.Name = "TxNumeroEntrega"
        Me.TxNumeroEntrega.Size = New System.Drawing.Size(129, 20)
        Me.TxNumeroEntrega.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Numero »"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(686, 540)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(147, 44)
        Me.Button2.TabIndex = 19
        Me.Button2.Text = "Aceitar Proposta"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Red
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(839, 540)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(147, 44)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "Rejeitar Proposta"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'LabelCreatedAt
        '
        Me.LabelCreatedAt.AutoSize = True
        Me.LabelCreatedAt.Location = New System.Drawing.Point(683, 348)
        Me.LabelCreatedAt.Name = "LabelCreatedAt"
        Me.LabelCreatedAt.Size = New System.Drawing.Size(97, 13)
        Me.LabelCreatedAt.TabIndex = 25
        Me.LabelCreatedAt.Text = "Data/Hora Criação"
        '
        'LabelExpiredAt
        '
        Me.LabelExpiredAt.AutoSize = True
        Me.LabelExpiredAt.Location = New System.Drawing.Point(844, 348)
        Me.LabelExpiredAt.Name = "LabelExpiredAt"
        Me.LabelExpiredAt.Size = New System.Drawing.Size(108, 13)
        Me.LabelExpiredAt.TabIndex = 26
        Me.LabelExpiredAt.Text = "Data/Hora Expiração"
        '
        'TxAction
        '
        Me.TxAction.Enabled = False
        Me.TxAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxAction.Location = New System.Drawing.Point(307, 328)
        Me.TxAction.Name = "TxAction"
        Me.TxAction.Size = New System.Drawing.Size(211, 18)
        Me.TxAction.TabIndex = 28
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(260, 328)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(41, 13)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "Ação »"
        '
        'TxIdDispute
        '
        Me.TxIdDispute.Enabled = False
        Me.TxIdDispute.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxIdDispute.Location = New System.Drawing.Point(38, 328)
        Me.TxIdDispute.Name = "TxIdDispute"
        Me.TxIdDispute.Size = New System.Drawing.Size(216, 18)
        Me.TxIdDispute.TabIndex = 30
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(10, 328)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(25, 13)
        Me.Label16.TabIndex = 29
        Me.Label16.Text = "Id »"
        '
        'TxType
        '
        Me.TxType.Enabled = False
        Me.TxType.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxType.Location = New System.Drawing.Point(566, 328)
        Me.TxType.Name = "TxType"
        Me.TxType.Size = New System.Drawing.Size(189, 18)
        Me.TxType.TabIndex = 32
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(523, 328)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(37, 13)
        Me.Label17.TabIndex = 31
        Me.Label17.Text = "Tipo »"
        '
        'TxGroup
        '
        Me.TxGroup.Enabled = False
        Me.TxGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxGroup.Location = New System.Drawing.Point(809, 328)
        Me.TxGroup.Name = "TxGroup"
        Me.TxGroup.Size = New System.Drawing.Size(173, 18)
        Me.TxGroup.TabIndex = 34
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(762, 328)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(45, 13)
        Me.Label18.TabIndex = 33
        Me.Label18.Text = "Grupo »"
        '
        'TxMessage
        '
        Me.TxMessage.Enabled = False
        Me.TxMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxMessage.Location = New System.Drawing.Point(74, 350)
        Me.TxMessage.Multiline = True
        Me.TxMessage.Name = "TxMessage"
        Me.TxMessage.Size = New System.Drawing.Size(568, 42)
        Me.TxMessage.TabIndex = 36
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 364)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(68, 13)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "Mensagem »"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(2, 409)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(71, 13)
        Me.Label20.TabIndex = 37
        Me.Label20.Text = "Alterantivas »"
        '
        'TxTimeOutAction
        '
        Me.TxTimeOutAction.Enabled = False
        Me.TxTimeOutAction.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTimeOutAction.Location = New System.Drawing.Point(648, 395)
        Me.TxTimeOutAction.Multiline = True
        Me.TxTimeOutAction.Name = "TxTimeOutAction"
        Me.TxTimeOutAction.Size = New System.Drawing.Size(335, 39)
        Me.TxTimeOutAction.TabIndex = 40
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(601, 395)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(41, 13)
        Me.Label21.TabIndex = 39
        Me.Label21.Text = "Ação »"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(0, 454)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(39, 13)
        Me.Label22.TabIndex = 41
        Me.Label22.Text = "Itens à"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(1, 515)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(68, 13)
        Me.Label23.TabIndex = 43
        Me.Label23.Text = "Evidencias »"
        '
        'TxEvidences
        '
        Me.TxEvidences.Enabled = False
        Me.TxEvidences.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxEvidences.Location = New System.Drawing.Point(71, 506)
        Me.TxEvidences.Multiline = True
        Me.TxEvidences.Name = "TxEvidences"
        Me.TxEvidences.Size = New System.Drawing.Size(909, 31)
        Me.TxEvidences.TabIndex = 44
        '
        'Label24
        '
        Me.Label24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(484, 454)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(58, 13)
        Me.Label24.TabIndex = 46
        Me.Label24.Text = "SubItens à"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(-1, 467)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(49, 13)
        Me.Label25.TabIndex = 50
        Me.Label25.Text = "Cancelar"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(484, 467)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(49, 13)
        Me.Label26.TabIndex = 51
        Me.Label26.Text = "Cancelar"
        '
        'TxDataCriacao
        '
        Me.TxDataCriacao.Enabled = False
        Me.TxDataCriacao.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDataCriacao.Location = New System.Drawing.Point(648, 364)
        Me.TxDataCriacao.Name = "TxDataCriacao"
        Me.TxDataCriacao.Size = New System.Drawing.Size(164, 18)
        Me.TxDataCriacao.TabIndex = 52
        '
        'TxDataExpiracao
        '
        Me.TxDataExpiracao.Enabled = False
        Me.TxDataExpiracao.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDataExpiracao.Location = New System.Drawing.Point(818, 364)
        Me.TxDataExpiracao.Name = "TxDataExpiracao"
        Me.TxDataExpiracao.Size = New System.Drawing.Size(164, 18)
        Me.TxDataExpiracao.TabIndex = 53
        '
        'TxItensCancelar
        '
        Me.TxItensCancelar.Enabled = False
        Me.TxItensCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxItensCancelar.Location = New System.Drawing.Point(46, 440)
        Me.TxItensCancelar.Multiline = True
        Me.TxItensCancelar.Name = "TxItensCancelar"
        Me.TxItensCancelar.Size = New System.Drawing.Size(432, 60)
        Me.TxItensCancelar.TabIndex = 54
        '
        'TxSubItensCancelar
        '
        Me.TxSubItensCancelar.Enabled = False
        Me.TxSubItensCancelar.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxSubItensCancelar.Location = New System.Drawing.Point(548, 440)
        Me.TxSubItensCancelar.Multiline = True
        Me.TxSubItensCancelar.Name = "TxSubItensCancelar"
        Me.TxSubItensCancelar.Size = New System.Drawing.Size(430, 60)
        Me.TxSubItensCancelar.TabIndex = 55
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.TxValorPropostaInicial)
        Me.Panel2.Controls.Add(Me.TxIdAlternative)
        Me.Panel2.Controls.Add(Me.ComboBox2)
        Me.Panel2.Controls.Add(Me.Label29)
        Me.Panel2.Controls.Add(Me.Label28)
        Me.Panel2.Controls.Add(Me.ComboBox1)
        Me.Panel2.Controls.Add(Me.TxValorProposta)
        Me.Panel2.Controls.Add(Me.Label27)
        Me.Panel2.Location = New System.Drawing.Point(6, 541)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(674, 43)
        Me.Panel2.TabIndex = 56
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(572, 1)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(92, 38)
        Me.Button3.TabIndex = 25
        Me.Button3.Text = "Enviar Proposta"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'TxValorPropostaInicial
        '
        Me.TxValorPropostaInicial.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxValorPropostaInicial.Location = New System.Drawing.Point(584, 15)
        Me.TxValorPropostaInicial.Name = "TxValorPropostaInicial"
        Me.TxValorPropostaInicial.Size = New System.Drawing.Size(51, 18)
        Me.TxValorPropostaInicial.TabIndex = 44
        '
        'TxIdAlternative
        '
        Me.TxIdAlternative.Enabled = False
        Me.TxIdAlternative.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxIdAlternative.Location = New System.Drawing.Point(162, 13)
        Me.TxIdAlternative.Name = "TxIdAlternative"
        Me.TxIdAlternative.Size = New System.Drawing.Size(223, 18)
        Me.TxIdAlternative.TabIndex = 43
        '
        'ComboBox2
        '
        Me.ComboBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Reembolso", "Beneficio", "Tempo Adicional"})
        Me.ComboBox2.Location = New System.Drawing.Point(4, 13)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(152, 20)
        Me.ComboBox2.TabIndex = 42
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(1, 0)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(80, 13)
        Me.Label29.TabIndex = 41
        Me.Label29.Text = "ContraProposta"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(384, 0)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(109, 13)
        Me.Label28.TabIndex = 40
        Me.Label28.Text = "Tempo Adicional(Min)"
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"10", "15", "20", "30", "40", "50", "60"})
        Me.ComboBox1.Location = New System.Drawing.Point(391, 13)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(102, 20)
        Me.ComboBox1.TabIndex = 39
        '
        'TxValorProposta
        '
        Me.TxValorProposta.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxValorProposta.Location = New System.Drawing.Point(499, 13)
        Me.TxValorProposta.Name = "TxValorProposta"
        Me.TxValorProposta.Size = New System.Drawing.Size(67, 18)
        Me.TxValorProposta.TabIndex = 33
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(504, 0)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(31, 13)
        Me.Label27.TabIndex = 28
        Me.Label27.Text = "Valor"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(3, 585)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(68, 13)
        Me.Label30.TabIndex = 57
        Me.Label30.Text = "Mensagem »"
        '
        'TxMessageResposta
        '
        Me.TxMessageResposta.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxMessageResposta.Location = New System.Drawing.Point(74, 587)
        Me.TxMessageResposta.Name = "TxMessageResposta"
        Me.TxMessageResposta.Size = New System.Drawing.Size(904, 18)
        Me.TxMessageResposta.TabIndex = 58
        '
        'ComboAlternatives
        '
        Me.ComboAlternatives.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboAlternatives.FormattingEnabled = True
        Me.ComboAlternatives.Location = New System.Drawing.Point(74, 394)
        Me.ComboAlternatives.Name = "ComboAlternatives"
        Me.ComboAlternatives.Size = New System.Drawing.Size(277, 43)
        Me.ComboAlternatives.TabIndex = 59
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(586, 409)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(60, 13)
        Me.Label31.TabIndex = 60
        Me.Label31.Text = "Automatica"
        '
        'CheckedListRazoes
        '
        Me.CheckedListRazoes.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckedListRazoes.FormattingEnabled = True
        Me.CheckedListRazoes.Items.AddRange(New Object() {"Alta demanda na loja", "Problemas de sistema na loja", "Falta de entregadores", "Problemas operacionais", "Pedido saiu para entrega", "Entregador já está no endereço", "Outros motivos"})
        Me.CheckedListRazoes.Location = New System.Drawing.Point(357, 395)
        Me.CheckedListRazoes.Name = "CheckedListRazoes"
        Me.CheckedListRazoes.Size = New System.Drawing.Size(223, 43)
        Me.CheckedListRazoes.TabIndex = 61
        '
        'FrmNegociacao
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 607)
        Me.ControlBox = False
        Me.Controls.Add(Me.CheckedListRazoes)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.ComboAlternatives)
        Me.Controls.Add(Me.TxMessageResposta)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.TxSubItensCancelar)
        Me.Controls.Add(Me.TxItensCancelar)
        Me.Controls.Add(Me.TxDataExpiracao)
        Me.Controls.Add(Me.TxDataCriacao)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label24)
        Me.Controls.Add(Me.TxEvidences)
        Me.Controls.Add(Me.Label23)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.TxTimeOutAction)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.TxMessage)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.TxGroup)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.TxType)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.TxIdDispute)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.TxAction)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.LabelExpiredAt)
        Me.Controls.Add(Me.LabelCreatedAt)
        Me.Controls.Add(Me.DataGridPgto)
        Me.Controls.Add(Me.DataGridProd)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Name = "FrmNegociacao"
        Me.Text = "FrmNegociacao"
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DataGridPgto As DataGridView
    Friend WithEvents DataGridProd As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxIdPedido As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents TxObs As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents TxDelivery As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TxDesconto As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TxCidade As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxBairro As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxFoneEntrega As TextBox
    Friend WithEvents TxMascaraEntrega As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents TxTotal As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents TxTarifa As TextBox
    Friend WithEvents TxSubTotal As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TxNomeCliente As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxEnderecoEntrega As TextBox
    Friend WithEvents TxNumeroEntrega As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents LabelCreatedAt As Label
    Friend WithEvents LabelExpiredAt As Label
    Friend WithEvents TxAction As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TxIdDispute As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents TxType As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents TxGroup As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents TxMessage As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents Label20 As Label
    Friend WithEvents TxTimeOutAction As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents Label22 As Label
    Friend WithEvents Label23 As Label
    Friend WithEvents TxEvidences As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents TxObs1 As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents TxDataCriacao As TextBox
    Friend WithEvents TxDataExpiracao As TextBox
    Friend WithEvents TxItensCancelar As TextBox
    Friend WithEvents TxSubItensCancelar As TextBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents Label29 As Label
    Friend WithEvents Label28 As Label
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents TxValorProposta As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents Label30 As Label
    Friend WithEvents TxMessageResposta As TextBox
    Friend WithEvents ComboAlternatives As CheckedListBox
    Friend WithEvents Label31 As Label
    Friend WithEvents TxIdAlternative As TextBox
    Friend WithEvents TxDisplayId As TextBox
    Friend WithEvents Label32 As Label
    Friend WithEvents TxValorPropostaInicial As TextBox
    Friend WithEvents CheckedListRazoes As CheckedListBox
End Class
