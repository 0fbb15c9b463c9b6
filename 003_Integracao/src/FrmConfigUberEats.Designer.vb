<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigUberEats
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.TxIdLoja2 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.TxIdLoja = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxClientId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxClientSecret = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CheckBoxX = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CheckBoxX)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.TxIdLoja2)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.TxIdLoja)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.TxClientId)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.TxClientSecret)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(12, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(453, 209)
        Me.Panel1.TabIndex = 24
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(202, 164)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(245, 17)
        Me.CheckBox2.TabIndex = 30
        Me.CheckBox2.Text = "Requisitar Senha Para Aceitar/Rejeitar Pedido"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'TxIdLoja2
        '
        Me.TxIdLoja2.Location = New System.Drawing.Point(6, 138)
        Me.TxIdLoja2.MaxLength = 50
        Me.TxIdLoja2.Name = "TxIdLoja2"
        Me.TxIdLoja2.Size = New System.Drawing.Size(440, 20)
        Me.TxIdLoja2.TabIndex = 29
        Me.TxIdLoja2.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(2, 122)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Id Loja"
        Me.Label4.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 164)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(190, 17)
        Me.CheckBox1.TabIndex = 27
        Me.CheckBox1.Text = "Aprovação Automatica de Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'TxIdLoja
        '
        Me.TxIdLoja.Location = New System.Drawing.Point(5, 99)
        Me.TxIdLoja.MaxLength = 50
        Me.TxIdLoja.Name = "TxIdLoja"
        Me.TxIdLoja.Size = New System.Drawing.Size(440, 20)
        Me.TxIdLoja.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Id Loja"
        '
        'TxClientId
        '
        Me.TxClientId.Location = New System.Drawing.Point(3, 21)
        Me.TxClientId.MaxLength = 50
        Me.TxClientId.Name = "TxClientId"
        Me.TxClientId.Size = New System.Drawing.Size(440, 20)
        Me.TxClientId.TabIndex = 0
        Me.TxClientId.Text = "YOUR_CLIENT_ID"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(2, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Client_Id"
        '
        'TxClientSecret
        '
        Me.TxClientSecret.Location = New System.Drawing.Point(3, 60)
        Me.TxClientSecret.MaxLength = 50
        Me.TxClientSecret.Name = "TxClientSecret"
        Me.TxClientSecret.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxClientSecret.Size = New System.Drawing.Size(442, 20)
        Me.TxClientSecret.TabIndex = 1
        Me.TxClientSecret.Text = "YOUR_CLIENT_SECRET"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(2, 44)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(70, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Client_Secret"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(332, 218)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(133, 35)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(193, 218)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(133, 35)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Salvar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CheckBoxX
        '
        Me.CheckBoxX.AutoSize = True
        Me.CheckBoxX.Location = New System.Drawing.Point(6, 187)
        Me.CheckBoxX.Name = "CheckBoxX"
        Me.CheckBoxX.Size = New System.Drawing.Size(331, 17)
        Me.CheckBoxX.TabIndex = 31
        Me.CheckBoxX.Text = "Agrupar Itens Com Mesmo Codigo/Descrição/Observação/Valor"
        Me.CheckBoxX.UseVisualStyleBackColor = True
        '
        'FrmConfigUberEats
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 256)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "FrmConfigUberEats"
        Me.Text = "Configuração UberEats"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents TxClientId As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxClientSecret As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxIdLoja As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents TxIdLoja2 As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBoxX As CheckBox
End Class
