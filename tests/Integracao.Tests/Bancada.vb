Imports Newtonsoft.Json.Linq

' The calls the program made on a stand-in (https://host or http://host) whose path holds Parte,
' with their query strings, as the ZENVAFEN, Neemo, Melrelio, OiMenu and Delivery Direto tests read
' them: "METHOD path?query status body".
Public Class Bancada

    Public Shared Function Chamadas(Url As String, Parte As String) As List(Of String)
        Return Plataformas.Stub("GET", Url & "/_stub/calls?path=" & Uri.EscapeDataString(Parte)).
            Select(Function(C) $"{C("method")} {C("path")}{C("query")} {C("status")} {C("body")}").ToList
    End Function

    ' C8: "Importar Json" with the daily password, the platform chosen in ComboBox1, the file picked.
    Public Shared Sub ImportaArquivo(Frm As Form1, Plataforma As String, Arquivo As String)
        Programa.Senha = RetornaSenhaSuperRestrita(CNPJ)
        Programa.Arquivo = Arquivo
        Frm.ComboBox1.Text = Plataforma
        Frm.Button9.PerformClick()
    End Sub

End Class
