' The main window opened as FrmLogin opens it once the licence check has passed: the platform's
' letter in FonteDeIntegracao, the operator, the store and the Config values PegaPastasConfig reads
' (the stand-ins themselves are reached through Plataformas).
Public Class ApiPlataforma

    ' Config columns (name, value, ...) written, then read back into the globals by PegaPastasConfig.
    Public Shared Sub Configura(ParamArray Colunas() As Object)
        For I = 0 To Colunas.Length - 1 Step 2
            Programa.Executa("Update Config Set " & Colunas(I) & "=@p0", Colunas(I + 1))
        Next
        PegaPastasConfig()
    End Sub

    ' Form1 with only the platform at Posicao (1-26) ticked, its timer left off.
    Public Shared Function Principal(Posicao As Integer, Letra As String) As Form1
        Programa.Inicia()
        For Each F In Application.OpenForms.OfType(Of Form1).ToList : F.Dispose() : Next
        FonteDeIntegracao = Space(Posicao - 1) & Letra & Space(26 - Posicao)
        Operador = "1" : NomeOperador = "Operador" : VCodLoja = 2300
        IntegrarPedidos = False
        Dim Frm As New Form1
        Frm.Show()
        Programa.Espera(200)
        Return Frm
    End Function

    ' A button of the main window pressed; the timer its handler turns back on is turned off again.
    Public Shared Sub Pressiona(Frm As Form1, Botao As Button)
        Botao.PerformClick()
        Programa.Espera(200)
        Frm.Timer1.Enabled = False
    End Sub

    ' An order saved in the platform's folder as the program saves it on Windows (lines ending in
    ' CRLF), read back as Button9 ("Importar Json") reads the chosen file.
    Public Shared Function Arquivo(Pasta As String, Nome As String, Texto As String) As String
        Dim Caminho = IO.Path.Combine(Application.StartupPath, Pasta, Nome)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Caminho))
        IO.File.WriteAllText(Caminho, Texto & vbCrLf)
        Using Leitura As New IO.StreamReader(Caminho)
            Return Leitura.ReadToEnd
        End Using
    End Function

End Class
