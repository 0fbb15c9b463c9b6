<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigAiqFome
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
        Me.CheckBoxX = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TxClientSecret = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TxClientID = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxUserName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxPassWord = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxIdLoja = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxIdLoja1 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxPassWord1 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxUserName1 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBoxX
        '
        Me.CheckBoxX.AutoSize = True
        Me.CheckBoxX.Location = New System.Drawing.Point(44, 248)
        Me.CheckBoxX.Name = "CheckBoxX"
        Me.CheckBoxX.Size = New System.Drawing.Size(331, 17)
        Me.CheckBoxX.TabIndex = 29
        Me.CheckBoxX.Text = "Agrupar Itens Com Mesmo Codigo/Descrição/Observação/Valor"
        Me.CheckBoxX.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(246, 225)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(245, 17)
        Me.CheckBox2.TabIndex = 28
        Me.CheckBox2.Text = "Requisitar Senha Para Aceitar/Rejeitar Pedido"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(44, 225)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(190, 17)
        Me.CheckBox1.TabIndex = 27
        Me.CheckBox1.Text = "Aprovação Automatica de Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(348, 273)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(133, 35)
        Me.Button1.TabIndex = 24
        Me.Button1.Text = "Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TxClientSecret
        '
        Me.TxClientSecret.Location = New System.Drawing.Point(37, 53)
        Me.TxClientSecret.MaxLength = 50
        Me.TxClientSecret.Name = "TxClientSecret"
        Me.TxClientSecret.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxClientSecret.Size = New System.Drawing.Size(440, 20)
        Me.TxClientSecret.TabIndex = 23
        Me.TxClientSecret.Text = "YOUR_CLIENT_SECRET"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(36, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Client Secret"
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(209, 273)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(133, 35)
        Me.Button2.TabIndex = 21
        Me.Button2.Text = "Salvar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TxClientID
        '
        Me.TxClientID.Location = New System.Drawing.Point(39, 15)
        Me.TxClientID.MaxLength = 100
        Me.TxClientID.Name = "TxClientID"
        Me.TxClientID.Size = New System.Drawing.Size(440, 20)
        Me.TxClientID.TabIndex = 20
        Me.TxClientID.Text = "YOUR_CLIENT_ID"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(36, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(47, 13)
        Me.Label1.TabIndex = 19
        Me.Label1.Text = "Client ID"
        '
        'TxUserName
        '
        Me.TxUserName.Location = New System.Drawing.Point(39, 90)
        Me.TxUserName.MaxLength = 100
        Me.TxUserName.Name = "TxUserName"
        Me.TxUserName.Size = New System.Drawing.Size(440, 20)
        Me.TxUserName.TabIndex = 31
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(36, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 30
        Me.Label3.Text = "Usuario"
        '
        'TxPassWord
        '
        Me.TxPassWord.Location = New System.Drawing.Point(41, 127)
        Me.TxPassWord.MaxLength = 100
        Me.TxPassWord.Name = "TxPassWord"
        Me.TxPassWord.Size = New System.Drawing.Size(333, 20)
        Me.TxPassWord.TabIndex = 33
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(38, 113)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 13)
        Me.Label4.TabIndex = 32
        Me.Label4.Text = "PassWord"
        '
        'TxIdLoja
        '
        Me.TxIdLoja.Location = New System.Drawing.Point(396, 127)
        Me.TxIdLoja.MaxLength = 10
        Me.TxIdLoja.Name = "TxIdLoja"
        Me.TxIdLoja.Size = New System.Drawing.Size(85, 20)
        Me.TxIdLoja.TabIndex = 35
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(402, 113)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "Id Loja"
        '
        'TxIdLoja1
        '
        Me.TxIdLoja1.Location = New System.Drawing.Point(396, 199)
        Me.TxIdLoja1.MaxLength = 10
        Me.TxIdLoja1.Name = "TxIdLoja1"
        Me.TxIdLoja1.Size = New System.Drawing.Size(85, 20)
        Me.TxIdLoja1.TabIndex = 41
        Me.TxIdLoja1.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(402, 185)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 40
        Me.Label6.Text = "Id Loja"
        Me.Label6.Visible = False
        '
        'TxPassWord1
        '
        Me.TxPassWord1.Location = New System.Drawing.Point(41, 199)
        Me.TxPassWord1.MaxLength = 100
        Me.TxPassWord1.Name = "TxPassWord1"
        Me.TxPassWord1.Size = New System.Drawing.Size(333, 20)
        Me.TxPassWord1.TabIndex = 39
        Me.TxPassWord1.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(38, 185)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 13)
        Me.Label7.TabIndex = 38
        Me.Label7.Text = "PassWord"
        Me.Label7.Visible = False
        '
        'TxUserName1
        '
        Me.TxUserName1.Location = New System.Drawing.Point(39, 162)
        Me.TxUserName1.MaxLength = 100
        Me.TxUserName1.Name = "TxUserName1"
        Me.TxUserName1.Size = New System.Drawing.Size(440, 20)
        Me.TxUserName1.TabIndex = 37
        Me.TxUserName1.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(36, 147)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(43, 13)
        Me.Label8.TabIndex = 36
        Me.Label8.Text = "Usuario"
        Me.Label8.Visible = False
        '
        'FrmConfigAiqFome
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(489, 309)
        Me.Controls.Add(Me.TxIdLoja1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxPassWord1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxUserName1)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.TxIdLoja)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxPassWord)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxUserName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CheckBoxX)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxClientSecret)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TxClientID)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FrmConfigAiqFome"
        Me.Text = "FrmConfigAiqFome"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CheckBoxX As CheckBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents TxClientSecret As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Button2 As Button
    Friend WithEvents TxClientID As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxUserName As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxPassWord As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TxIdLoja As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TxIdLoja1 As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TxPassWord1 As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxUserName1 As TextBox
    Friend WithEvents Label8 As Label
End Class
