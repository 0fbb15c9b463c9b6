<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigUaiRango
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
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TxToken = New System.Windows.Forms.TextBox()
        Me.Api_key = New System.Windows.Forms.Label()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxX = New System.Windows.Forms.CheckBox()
        Me.TxTokenEstabelecimento = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxIdEstabelecimento = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxIdEstabelecimento1 = New System.Windows.Forms.TextBox()
        Me.TxTokenEstabelecimento1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(11, 129)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(190, 17)
        Me.CheckBox1.TabIndex = 21
        Me.CheckBox1.Text = "Aprovação Automatica de Pedidos"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(180, 175)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(133, 35)
        Me.Button2.TabIndex = 20
        Me.Button2.Text = "Salvar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(319, 175)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(133, 35)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TxToken
        '
        Me.TxToken.Location = New System.Drawing.Point(12, 16)
        Me.TxToken.MaxLength = 80
        Me.TxToken.Name = "TxToken"
        Me.TxToken.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxToken.Size = New System.Drawing.Size(440, 20)
        Me.TxToken.TabIndex = 18
        Me.TxToken.Text = "YOUR_ACCESS_TOKEN"
        '
        'Api_key
        '
        Me.Api_key.AutoSize = True
        Me.Api_key.Location = New System.Drawing.Point(12, 2)
        Me.Api_key.Name = "Api_key"
        Me.Api_key.Size = New System.Drawing.Size(91, 13)
        Me.Api_key.TabIndex = 17
        Me.Api_key.Text = "Token de Acesso"
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(207, 129)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(245, 17)
        Me.CheckBox2.TabIndex = 22
        Me.CheckBox2.Text = "Requisitar Senha Para Aceitar/Rejeitar Pedido"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBoxX
        '
        Me.CheckBoxX.AutoSize = True
        Me.CheckBoxX.Location = New System.Drawing.Point(11, 152)
        Me.CheckBoxX.Name = "CheckBoxX"
        Me.CheckBoxX.Size = New System.Drawing.Size(331, 17)
        Me.CheckBoxX.TabIndex = 23
        Me.CheckBoxX.Text = "Agrupar Itens Com Mesmo Codigo/Descrição/Observação/Valor"
        Me.CheckBoxX.UseVisualStyleBackColor = True
        '
        'TxTokenEstabelecimento
        '
        Me.TxTokenEstabelecimento.Location = New System.Drawing.Point(12, 55)
        Me.TxTokenEstabelecimento.MaxLength = 80
        Me.TxTokenEstabelecimento.Name = "TxTokenEstabelecimento"
        Me.TxTokenEstabelecimento.Size = New System.Drawing.Size(370, 20)
        Me.TxTokenEstabelecimento.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Token Estabelecimento"
        '
        'TxIdEstabelecimento
        '
        Me.TxIdEstabelecimento.Location = New System.Drawing.Point(388, 54)
        Me.TxIdEstabelecimento.MaxLength = 80
        Me.TxIdEstabelecimento.Name = "TxIdEstabelecimento"
        Me.TxIdEstabelecimento.Size = New System.Drawing.Size(64, 20)
        Me.TxIdEstabelecimento.TabIndex = 26
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(388, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 27
        Me.Label2.Text = "IdEstabelec."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(386, 78)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(66, 13)
        Me.Label3.TabIndex = 31
        Me.Label3.Text = "IdEstabelec."
        Me.Label3.Visible = False
        '
        'TxIdEstabelecimento1
        '
        Me.TxIdEstabelecimento1.Location = New System.Drawing.Point(386, 92)
        Me.TxIdEstabelecimento1.MaxLength = 80
        Me.TxIdEstabelecimento1.Name = "TxIdEstabelecimento1"
        Me.TxIdEstabelecimento1.Size = New System.Drawing.Size(66, 20)
        Me.TxIdEstabelecimento1.TabIndex = 30
        Me.TxIdEstabelecimento1.Visible = False
        '
        'TxTokenEstabelecimento1
        '
        Me.TxTokenEstabelecimento1.Location = New System.Drawing.Point(12, 92)
        Me.TxTokenEstabelecimento1.MaxLength = 80
        Me.TxTokenEstabelecimento1.Name = "TxTokenEstabelecimento1"
        Me.TxTokenEstabelecimento1.Size = New System.Drawing.Size(370, 20)
        Me.TxTokenEstabelecimento1.TabIndex = 29
        Me.TxTokenEstabelecimento1.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 77)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(119, 13)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Token Estabelecimento"
        Me.Label4.Visible = False
        '
        'FrmConfigUaiRango
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 211)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxIdEstabelecimento1)
        Me.Controls.Add(Me.TxTokenEstabelecimento1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxIdEstabelecimento)
        Me.Controls.Add(Me.TxTokenEstabelecimento)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckBoxX)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxToken)
        Me.Controls.Add(Me.Api_key)
        Me.Name = "FrmConfigUaiRango"
        Me.Text = "FrmConfigUaiRango"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents Button2 As Button
    Friend WithEvents Button1 As Button
    Friend WithEvents TxToken As TextBox
    Friend WithEvents Api_key As Label
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBoxX As CheckBox
    Friend WithEvents TxTokenEstabelecimento As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TxIdEstabelecimento As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxIdEstabelecimento1 As TextBox
    Friend WithEvents TxTokenEstabelecimento1 As TextBox
    Friend WithEvents Label4 As Label
End Class
