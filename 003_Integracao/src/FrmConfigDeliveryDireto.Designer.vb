<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigDeliveryDireto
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
        Me.TxClientSecret = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TxClientId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxIdLoja = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxX = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxLogin = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxSenha = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxIdPedido = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TxClientSecret
        '
        Me.TxClientSecret.Location = New System.Drawing.Point(72, 39)
        Me.TxClientSecret.MaxLength = 50
        Me.TxClientSecret.Name = "TxClientSecret"
        Me.TxClientSecret.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxClientSecret.Size = New System.Drawing.Size(408, 20)
        Me.TxClientSecret.TabIndex = 27
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(-1, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Client Secret"
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(373, 235)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(108, 35)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(374, 194)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(108, 35)
        Me.Button2.TabIndex = 24
        Me.Button2.Text = "Salvar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TxClientId
        '
        Me.TxClientId.Location = New System.Drawing.Point(72, 6)
        Me.TxClientId.MaxLength = 50
        Me.TxClientId.Name = "TxClientId"
        Me.TxClientId.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxClientId.Size = New System.Drawing.Size(410, 20)
        Me.TxClientId.TabIndex = 23
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(21, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Client Id"
        '
        'TxIdLoja
        '
        Me.TxIdLoja.Location = New System.Drawing.Point(72, 73)
        Me.TxIdLoja.MaxLength = 50
        Me.TxIdLoja.Name = "TxIdLoja"
        Me.TxIdLoja.Size = New System.Drawing.Size(410, 20)
        Me.TxIdLoja.TabIndex = 29
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "ID Loja"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(24, 212)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(190, 17)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "Aprovação Automatica de Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(24, 235)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(245, 17)
        Me.CheckBox2.TabIndex = 31
        Me.CheckBox2.Text = "Requisitar Senha Para Aceitar/Rejeitar Pedido"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBoxX
        '
        Me.CheckBoxX.AutoSize = True
        Me.CheckBoxX.Location = New System.Drawing.Point(24, 258)
        Me.CheckBoxX.Name = "CheckBoxX"
        Me.CheckBoxX.Size = New System.Drawing.Size(331, 17)
        Me.CheckBoxX.TabIndex = 32
        Me.CheckBoxX.Text = "Agrupar Itens Com Mesmo Codigo/Descrição/Observação/Valor"
        Me.CheckBoxX.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 105)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 13)
        Me.Label4.TabIndex = 33
        Me.Label4.Text = "Login/Email"
        '
        'TxLogin
        '
        Me.TxLogin.Location = New System.Drawing.Point(72, 102)
        Me.TxLogin.MaxLength = 50
        Me.TxLogin.Name = "TxLogin"
        Me.TxLogin.Size = New System.Drawing.Size(408, 20)
        Me.TxLogin.TabIndex = 34
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 133)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 13)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "PassWord"
        '
        'TxSenha
        '
        Me.TxSenha.Location = New System.Drawing.Point(72, 133)
        Me.TxSenha.MaxLength = 50
        Me.TxSenha.Name = "TxSenha"
        Me.TxSenha.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxSenha.Size = New System.Drawing.Size(410, 20)
        Me.TxSenha.TabIndex = 36
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(17, 166)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "IdPedido"
        '
        'TxIdPedido
        '
        Me.TxIdPedido.Location = New System.Drawing.Point(72, 163)
        Me.TxIdPedido.MaxLength = 50
        Me.TxIdPedido.Name = "TxIdPedido"
        Me.TxIdPedido.Size = New System.Drawing.Size(61, 20)
        Me.TxIdPedido.TabIndex = 38
        '
        'FrmConfigDeliveryDireto
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 277)
        Me.Controls.Add(Me.TxIdPedido)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxSenha)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxLogin)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CheckBoxX)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.TxIdLoja)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxClientSecret)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TxClientId)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FrmConfigDeliveryDireto"
        Me.Text = "FrmConfigDeliveryDireto"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxClientSecret As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents TxClientId As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxIdLoja As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBoxX As CheckBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxLogin As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxSenha As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxIdPedido As TextBox
End Class
