Imports System.Reflection

' The platform jobs begin behind the licence check (the seed licenses no integration): Form1 is
' opened with Module1's globals as FrmLogin sets them after the check, and its job methods are
' called as Timer1_Tick calls them, against the stand-ins of stubs/platforms.
Public Module Integracoes

    Private ReadOnly Colunas As New List(Of String)

    Public Function Novo() As String
        Return Guid.NewGuid.ToString
    End Function

    ' ApiPlataforma.Configura, the columns kept for Fecha to put back.
    Public Sub Configura(ParamArray Valores() As Object)
        ApiPlataforma.Configura(Valores)
        For I = 0 To Valores.Length - 1 Step 2
            If Not Colunas.Contains(Valores(I)) Then Colunas.Add(Valores(I))
        Next
    End Sub

    ' Form1 as FrmLogin opens it after the licence check, with the platform codes at their places
    ' in FonteDeIntegracao; its timer is left to the test.
    Public Function Principal(Codigos As String, ParamArray Config() As Object) As Form1
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        If Config.Length > 0 Then Programa.ConfigDoInicio() Else Programa.Inicia()
        Operador = "1" : NomeOperador = "Operador" : VCodLoja = 2300 : VMaquina = "1"
        CNPJ = CStr(Programa.Valor("Select CGC From Empresa")) : XFrmSenha = ""
        FonteDeIntegracao = ""
        For Each C In "123456789ABCDEFGHIJKLMNOPQ"
            FonteDeIntegracao &= If(Codigos.Contains(C), C, " ")
        Next
        Configura(Config)
        Dim Frm As New Form1
        Form1.DataInicialImportacaoDePedidos = Today
        Frm.DataNeemo.Text = Today.ToShortDateString
        Frm.Show()
        Frm.Timer1.Interval = 3600000
        Programa.Espera(300)
        Return Frm
    End Function

    ' Closes the form and leaves the program's globals, the watcher and Config as the seed has them.
    Public Sub Fecha(Frm As Form1)
        Frm.Dispose()
        Programa.Atende = Nothing
        Programa.AceitarPedido = True
        Programa.Senha = ""
        For Each C In Colunas.Union({"AccessTokenIFoodMerchant", "RefreshTokenIFoodMerchant"})
            Programa.Executa("Update Config Set " & C & "=NULL")
        Next
        Colunas.Clear()
        PegaPastasConfig()
        FonteDeIntegracao = ""
    End Sub

    ' Answers the Interaction.InputBox (a plain Form) with Texto, and OpenFileDialog with Arquivo.
    Public Function Responde(F As Form, Texto As String, Optional Arquivo As String = "") As Boolean
        If F.GetType Is GetType(Form) Then
            F.BeginInvoke(Sub()
                              F.Controls.OfType(Of TextBox).First.Text = Texto
                              F.DialogResult = DialogResult.OK
                          End Sub)
            Return True
        ElseIf F.GetType.Name = "DialogForm" Then
            Dim Dialogo = F.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)
            Dim Campo = Function(Nome As String) GetType(FileDialog).GetField(Nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialogo)
            F.BeginInvoke(Sub()
                              DirectCast(Campo("fileNameComboBox"), ComboBox).Text = Arquivo
                              DirectCast(Campo("openSaveButton"), Button).PerformClick()
                          End Sub)
            Return True
        End If
        Return False
    End Function

    ' Timer1_Tick, as the timer runs it.
    Public Sub Tique(Frm As Form1)
        GetType(Form1).GetMethod("Timer1_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Frm, {Frm.Timer1, EventArgs.Empty})
    End Sub

End Module
