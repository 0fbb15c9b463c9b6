<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPedidosIntegrados
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxDataFinal = New System.Windows.Forms.MaskedTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxDataInicial = New System.Windows.Forms.MaskedTextBox()
        Me.Data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Plataforma = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Situacao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NumeroEntrega = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IdDelivery = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Descricao = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(983, 20)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(145, 30)
        Me.Button2.TabIndex = 17
        Me.Button2.Text = "Sair"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Data, Me.Plataforma, Me.Situacao, Me.NumeroEntrega, Me.IdDelivery, Me.Descricao})
        Me.DataGridView1.Location = New System.Drawing.Point(12, 79)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(1114, 484)
        Me.DataGridView1.TabIndex = 16
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.TxDataFinal)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TxDataInicial)
        Me.Panel1.Location = New System.Drawing.Point(12, 11)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(671, 53)
        Me.Panel1.TabIndex = 15
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(520, 9)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(145, 30)
        Me.Button1.TabIndex = 11
        Me.Button1.Text = "Procurar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(92, 19)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(13, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "a"
        '
        'TxDataFinal
        '
        Me.TxDataFinal.Location = New System.Drawing.Point(109, 19)
        Me.TxDataFinal.Mask = "00/00/0000"
        Me.TxDataFinal.Name = "TxDataFinal"
        Me.TxDataFinal.Size = New System.Drawing.Size(73, 20)
        Me.TxDataFinal.TabIndex = 9
        Me.TxDataFinal.ValidatingType = GetType(Date)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(143, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Periodo - Pedidos Integrados"
        '
        'TxDataInicial
        '
        Me.TxDataInicial.Location = New System.Drawing.Point(13, 19)
        Me.TxDataInicial.Mask = "00/00/0000"
        Me.TxDataInicial.Name = "TxDataInicial"
        Me.TxDataInicial.Size = New System.Drawing.Size(73, 20)
        Me.TxDataInicial.TabIndex = 7
        Me.TxDataInicial.ValidatingType = GetType(Date)
        '
        'Data
        '
        Me.Data.HeaderText = "Data"
        Me.Data.Name = "Data"
        Me.Data.ReadOnly = True
        Me.Data.Width = 120
        '
        'Plataforma
        '
        Me.Plataforma.HeaderText = "Plataforma"
        Me.Plataforma.Name = "Plataforma"
        Me.Plataforma.ReadOnly = True
        Me.Plataforma.Width = 150
        '
        'Situacao
        '
        Me.Situacao.HeaderText = "Situação"
        Me.Situacao.Name = "Situacao"
        Me.Situacao.ReadOnly = True
        Me.Situacao.Width = 110
        '
        'NumeroEntrega
        '
        Me.NumeroEntrega.HeaderText = "Num.Entrega"
        Me.NumeroEntrega.Name = "NumeroEntrega"
        Me.NumeroEntrega.ReadOnly = True
        Me.NumeroEntrega.Width = 80
        '
        'IdDelivery
        '
        Me.IdDelivery.HeaderText = "IdDelivery"
        Me.IdDelivery.Name = "IdDelivery"
        Me.IdDelivery.ReadOnly = True
        Me.IdDelivery.Width = 220
        '
        'Descricao
        '
        Me.Descricao.HeaderText = "Descrição"
        Me.Descricao.Name = "Descricao"
        Me.Descricao.ReadOnly = True
        Me.Descricao.Width = 10000
        '
        'FrmPedidosIntegrados
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1138, 574)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FrmPedidosIntegrados"
        Me.Text = "Pedidos Integrados"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button2 As Button
    Friend WithEvents DataGridView1 As DataGridView
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Button1 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents TxDataFinal As MaskedTextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxDataInicial As MaskedTextBox
    Friend WithEvents Data As DataGridViewTextBoxColumn
    Friend WithEvents Plataforma As DataGridViewTextBoxColumn
    Friend WithEvents Situacao As DataGridViewTextBoxColumn
    Friend WithEvents NumeroEntrega As DataGridViewTextBoxColumn
    Friend WithEvents IdDelivery As DataGridViewTextBoxColumn
    Friend WithEvents Descricao As DataGridViewTextBoxColumn
End Class
