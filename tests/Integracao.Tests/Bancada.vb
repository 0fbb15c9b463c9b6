Public Class Bancada

    ' "Importar Json" with the daily password, the platform chosen in ComboBox1, the file picked.
    Public Shared Sub ImportaArquivo(Frm As Form1, Plataforma As String, Arquivo As String)
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Programa.Arquivo = Arquivo
        Frm.ComboBox1.Text = Plataforma
        Frm.Button9.PerformClick()
    End Sub

End Class
