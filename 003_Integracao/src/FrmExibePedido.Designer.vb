<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExibePedido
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
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TxTipo = New System.Windows.Forms.TextBox()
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
        Me.TxIdEntrega = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DataGridProd = New System.Windows.Forms.DataGridView()
        Me.DataGridPgto = New System.Windows.Forms.DataGridView()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Red
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(659, 440)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(147, 34)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Rejeitar"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(506, 440)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(147, 34)
        Me.Button2.TabIndex = 0
        Me.Button2.Text = "Aceitar"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.Controls.Add(Me.TxTipo)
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
        Me.Panel1.Controls.Add(Me.TxIdEntrega)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(1, 1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(805, 193)
        Me.Panel1.TabIndex = 16
        '
        'TxTipo
        '
        Me.TxTipo.Enabled = False
        Me.TxTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTipo.Location = New System.Drawing.Point(47, 166)
        Me.TxTipo.Name = "TxTipo"
        Me.TxTipo.Size = New System.Drawing.Size(752, 20)
        Me.TxTipo.TabIndex = 30
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(3, 168)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(37, 13)
        Me.Label14.TabIndex = 29
        Me.Label14.Text = "Tipo »"
        '
        'TxObs
        '
        Me.TxObs.Enabled = False
        Me.TxObs.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxObs.Location = New System.Drawing.Point(46, 138)
        Me.TxObs.Name = "TxObs"
        Me.TxObs.Size = New System.Drawing.Size(752, 20)
        Me.TxObs.TabIndex = 28
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(2, 143)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(35, 13)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "Obs »"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(3, 64)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(54, 13)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "Delivery »"
        '
        'TxDelivery
        '
        Me.TxDelivery.Enabled = False
        Me.TxDelivery.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDelivery.Location = New System.Drawing.Point(63, 60)
        Me.TxDelivery.Name = "TxDelivery"
        Me.TxDelivery.Size = New System.Drawing.Size(106, 20)
        Me.TxDelivery.TabIndex = 25
        Me.TxDelivery.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(641, 36)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(62, 13)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "Desconto »"
        '
        'TxDesconto
        '
        Me.TxDesconto.Enabled = False
        Me.TxDesconto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxDesconto.Location = New System.Drawing.Point(709, 33)
        Me.TxDesconto.Name = "TxDesconto"
        Me.TxDesconto.Size = New System.Drawing.Size(89, 20)
        Me.TxDesconto.TabIndex = 23
        Me.TxDesconto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(405, 115)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(66, 13)
        Me.Label10.TabIndex = 22
        Me.Label10.Text = "Cidade-UF »"
        '
        'TxCidade
        '
        Me.TxCidade.Enabled = False
        Me.TxCidade.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxCidade.Location = New System.Drawing.Point(477, 112)
        Me.TxCidade.Name = "TxCidade"
        Me.TxCidade.Size = New System.Drawing.Size(321, 20)
        Me.TxCidade.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(2, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Bairro »"
        '
        'TxBairro
        '
        Me.TxBairro.Enabled = False
        Me.TxBairro.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxBairro.Location = New System.Drawing.Point(46, 112)
        Me.TxBairro.Name = "TxBairro"
        Me.TxBairro.Size = New System.Drawing.Size(353, 20)
        Me.TxBairro.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "Telefone »"
        '
        'TxFoneEntrega
        '
        Me.TxFoneEntrega.Enabled = False
        Me.TxFoneEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxFoneEntrega.Location = New System.Drawing.Point(70, 33)
        Me.TxFoneEntrega.Name = "TxFoneEntrega"
        Me.TxFoneEntrega.Size = New System.Drawing.Size(214, 20)
        Me.TxFoneEntrega.TabIndex = 17
        '
        'TxMascaraEntrega
        '
        Me.TxMascaraEntrega.Enabled = False
        Me.TxMascaraEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxMascaraEntrega.Location = New System.Drawing.Point(425, 60)
        Me.TxMascaraEntrega.Name = "TxMascaraEntrega"
        Me.TxMascaraEntrega.Size = New System.Drawing.Size(375, 20)
        Me.TxMascaraEntrega.TabIndex = 16
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(362, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Mascara »"
        '
        'TxTotal
        '
        Me.TxTotal.Enabled = False
        Me.TxTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTotal.Location = New System.Drawing.Point(221, 60)
        Me.TxTotal.Name = "TxTotal"
        Me.TxTotal.Size = New System.Drawing.Size(135, 20)
        Me.TxTotal.TabIndex = 14
        Me.TxTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(175, 64)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 13)
        Me.Label8.TabIndex = 13
        Me.Label8.Text = "Total »"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(484, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Tarifa »"
        '
        'TxTarifa
        '
        Me.TxTarifa.Enabled = False
        Me.TxTarifa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxTarifa.Location = New System.Drawing.Point(533, 33)
        Me.TxTarifa.Name = "TxTarifa"
        Me.TxTarifa.Size = New System.Drawing.Size(102, 20)
        Me.TxTarifa.TabIndex = 11
        Me.TxTarifa.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxSubTotal
        '
        Me.TxSubTotal.Enabled = False
        Me.TxSubTotal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxSubTotal.Location = New System.Drawing.Point(353, 33)
        Me.TxSubTotal.Name = "TxSubTotal"
        Me.TxSubTotal.Size = New System.Drawing.Size(118, 20)
        Me.TxSubTotal.TabIndex = 10
        Me.TxSubTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(297, 36)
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
        Me.TxNomeCliente.Size = New System.Drawing.Size(548, 20)
        Me.TxNomeCliente.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Endereço Entrega »"
        '
        'TxEnderecoEntrega
        '
        Me.TxEnderecoEntrega.Enabled = False
        Me.TxEnderecoEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxEnderecoEntrega.Location = New System.Drawing.Point(105, 86)
        Me.TxEnderecoEntrega.Name = "TxEnderecoEntrega"
        Me.TxEnderecoEntrega.Size = New System.Drawing.Size(694, 20)
        Me.TxEnderecoEntrega.TabIndex = 5
        '
        'TxIdEntrega
        '
        Me.TxIdEntrega.Enabled = False
        Me.TxIdEntrega.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxIdEntrega.Location = New System.Drawing.Point(71, 7)
        Me.TxIdEntrega.Name = "TxIdEntrega"
        Me.TxIdEntrega.Size = New System.Drawing.Size(120, 20)
        Me.TxIdEntrega.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Referencia »"
        '
        'DataGridProd
        '
        Me.DataGridProd.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.DataGridProd.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridProd.Location = New System.Drawing.Point(1, 192)
        Me.DataGridProd.Name = "DataGridProd"
        Me.DataGridProd.Size = New System.Drawing.Size(805, 167)
        Me.DataGridProd.TabIndex = 17
        '
        'DataGridPgto
        '
        Me.DataGridPgto.BackgroundColor = System.Drawing.Color.White
        Me.DataGridPgto.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridPgto.Location = New System.Drawing.Point(1, 363)
        Me.DataGridPgto.Name = "DataGridPgto"
        Me.DataGridPgto.Size = New System.Drawing.Size(805, 77)
        Me.DataGridPgto.TabIndex = 18
        '
        'FrmExibePedido
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(807, 476)
        Me.ControlBox = False
        Me.Controls.Add(Me.DataGridPgto)
        Me.Controls.Add(Me.DataGridProd)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Name = "FrmExibePedido"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pedido"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridProd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridPgto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxFoneEntrega As System.Windows.Forms.TextBox
    Friend WithEvents TxMascaraEntrega As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxTarifa As System.Windows.Forms.TextBox
    Friend WithEvents TxSubTotal As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxNomeCliente As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxEnderecoEntrega As System.Windows.Forms.TextBox
    Friend WithEvents TxIdEntrega As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DataGridProd As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridPgto As System.Windows.Forms.DataGridView
    Friend WithEvents Label2 As Label
    Friend WithEvents TxBairro As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents TxCidade As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents TxDelivery As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TxDesconto As TextBox
    Friend WithEvents TxObs As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents TxTipo As TextBox
    Friend WithEvents Label14 As Label
End Class
