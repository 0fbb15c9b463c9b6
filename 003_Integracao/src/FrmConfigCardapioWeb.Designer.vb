<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfigCardapioWeb
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxToken = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(38, 36)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Token"
        '
        'TxToken
        '
        Me.TxToken.Location = New System.Drawing.Point(41, 52)
        Me.TxToken.Name = "TxToken"
        Me.TxToken.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxToken.Size = New System.Drawing.Size(444, 20)
        Me.TxToken.TabIndex = 0
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(309, 100)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(112, 59)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Gravar"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(427, 100)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 59)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Sair"
        '
        'FrmConfigCardapioWeb
        '
        Me.ClientSize = New System.Drawing.Size(551, 175)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxToken)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Name = "FrmConfigCardapioWeb"
        Me.Text = "FrmConfigCardapioWeb"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxToken As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
