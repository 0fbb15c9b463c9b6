<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmConfigJimiRobo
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
    'Pode ser modificado usando o designer do Windows Form.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TxIPPorta = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxToken = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.DataGridItensJimiRobo = New System.Windows.Forms.DataGridView()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.DataGridItens = New System.Windows.Forms.DataGridView()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Sel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Codigo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Nome = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UND = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Unitario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Barras = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sel1 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CodBarras = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.DataGridItensJimiRobo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridItens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxIPPorta
        '
        Me.TxIPPorta.Location = New System.Drawing.Point(12, 22)
        Me.TxIPPorta.MaxLength = 100
        Me.TxIPPorta.Name = "TxIPPorta"
        Me.TxIPPorta.Size = New System.Drawing.Size(307, 20)
        Me.TxIPPorta.TabIndex = 10
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "IP:Porta"
        '
        'TxToken
        '
        Me.TxToken.Location = New System.Drawing.Point(325, 22)
        Me.TxToken.MaxLength = 100
        Me.TxToken.Name = "TxToken"
        Me.TxToken.Size = New System.Drawing.Size(149, 20)
        Me.TxToken.TabIndex = 12
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(197, 48)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(133, 35)
        Me.Button2.TabIndex = 13
        Me.Button2.Text = "Salvar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(345, 48)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(133, 35)
        Me.Button1.TabIndex = 14
        Me.Button1.Text = "Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(338, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Token"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.DataGridItensJimiRobo)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.DataGridItens)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(3, 89)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(475, 446)
        Me.Panel1.TabIndex = 16
        '
        'DataGridItensJimiRobo
        '
        Me.DataGridItensJimiRobo.BackgroundColor = System.Drawing.Color.White
        Me.DataGridItensJimiRobo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridItensJimiRobo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sel1, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2, Me.DataGridViewTextBoxColumn3, Me.DataGridViewTextBoxColumn4, Me.CodBarras})
        Me.DataGridItensJimiRobo.Location = New System.Drawing.Point(3, 215)
        Me.DataGridItensJimiRobo.Name = "DataGridItensJimiRobo"
        Me.DataGridItensJimiRobo.Size = New System.Drawing.Size(467, 191)
        Me.DataGridItensJimiRobo.TabIndex = 21
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(59, 412)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(133, 29)
        Me.Button5.TabIndex = 20
        Me.Button5.Text = "Listar Itens"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(198, 412)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(133, 29)
        Me.Button4.TabIndex = 19
        Me.Button4.Text = "Excluir Itens"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(337, 412)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(133, 29)
        Me.Button3.TabIndex = 18
        Me.Button3.Text = "Transferir Itens"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'DataGridItens
        '
        Me.DataGridItens.BackgroundColor = System.Drawing.Color.White
        Me.DataGridItens.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridItens.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Sel, Me.Codigo, Me.Nome, Me.UND, Me.Unitario, Me.Barras})
        Me.DataGridItens.Location = New System.Drawing.Point(3, 16)
        Me.DataGridItens.Name = "DataGridItens"
        Me.DataGridItens.Size = New System.Drawing.Size(467, 193)
        Me.DataGridItens.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(163, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Itens a Transferir/Excluir JimiRobo"
        '
        'Sel
        '
        Me.Sel.HeaderText = "Sel"
        Me.Sel.Name = "Sel"
        Me.Sel.Width = 30
        '
        'Codigo
        '
        Me.Codigo.HeaderText = "Codigo"
        Me.Codigo.Name = "Codigo"
        Me.Codigo.Width = 50
        '
        'Nome
        '
        Me.Nome.HeaderText = "Nome"
        Me.Nome.Name = "Nome"
        Me.Nome.Width = 220
        '
        'UND
        '
        Me.UND.HeaderText = "UND"
        Me.UND.Name = "UND"
        Me.UND.Width = 45
        '
        'Unitario
        '
        Me.Unitario.HeaderText = "Unitário"
        Me.Unitario.Name = "Unitario"
        Me.Unitario.Width = 80
        '
        'Barras
        '
        Me.Barras.HeaderText = "Barras"
        Me.Barras.Name = "Barras"
        '
        'Sel1
        '
        Me.Sel1.HeaderText = "Sel"
        Me.Sel1.Name = "Sel1"
        Me.Sel1.Width = 30
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Codigo"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 50
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Nome"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 220
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "UND"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.Width = 45
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Unitário"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 80
        '
        'CodBarras
        '
        Me.CodBarras.HeaderText = "Barras"
        Me.CodBarras.Name = "CodBarras"
        '
        'FrmConfigJimiRobo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 539)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TxToken)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxIPPorta)
        Me.Name = "FrmConfigJimiRobo"
        Me.Text = "FrmConfigJimiRobo"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGridItensJimiRobo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridItens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxIPPorta As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxToken As TextBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label3 As Label
    Friend WithEvents Button5 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents DataGridItens As DataGridView
    Friend WithEvents DataGridItensJimiRobo As DataGridView
    Friend WithEvents Sel1 As DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As DataGridViewTextBoxColumn
    Friend WithEvents CodBarras As DataGridViewTextBoxColumn
    Friend WithEvents Sel As DataGridViewCheckBoxColumn
    Friend WithEvents Codigo As DataGridViewTextBoxColumn
    Friend WithEvents Nome As DataGridViewTextBoxColumn
    Friend WithEvents UND As DataGridViewTextBoxColumn
    Friend WithEvents Unitario As DataGridViewTextBoxColumn
    Friend WithEvents Barras As DataGridViewTextBoxColumn
End Class
