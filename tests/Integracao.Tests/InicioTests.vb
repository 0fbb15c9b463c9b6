Imports System.IO
Imports System.Threading

' The start (JOBS.md A1 and G): the program finds its SQL Server in TALTATIX.UDL beside its executable.
<Collection("Programa")>
Public Class InicioTests

    Private ReadOnly Pasta As String = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
    Private ReadOnly Udl As String = Path.Combine(Pasta, "TALTATIX.UDL")

    <Fact>
    Public Sub PegaServidorUdl_TakesDataSourceOfTheProviderLine()
        Dim Guardado As String = File.ReadAllText(Udl)
        Try
            File.WriteAllText(Udl, "[oledb]" & vbCrLf & "; initstring" & vbCrLf &
                              "Provider=SQLOLEDB.1;User ID=sa;Initial Catalog=x;Data Source=SRV01\SQL")
            Assert.Equal("SRV01\SQL", PegaServidorUdl())
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=taltatix2005", cnmySQL)
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=PreVendaConfianca", cxmySQL)
        Finally
            File.WriteAllText(Udl, Guardado)
            PegaServidorUdl()
        End Try
    End Sub

    ' Without the file, or with a provider line that has no Data Source, the program shows its
    ' message and ends (End), before the login window; the test answers the message with Enter.
    <Theory>
    <InlineData(Nothing)>
    <InlineData("Provider=SQLOLEDB.1;User ID=sa;Initial Catalog=x")>
    Public Sub Program_EndsWhenUdlIsMissingOrIncomplete(Conteudo As String)
        Dim Destino As String = Path.Combine(Path.GetTempPath(), "udl" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Destino)
        For Each Arquivo In Directory.GetFiles(Pasta)
            If Not Path.GetFileName(Arquivo).StartsWith("xunit") And Not Arquivo.EndsWith(".UDL") Then
                File.Copy(Arquivo, Path.Combine(Destino, Path.GetFileName(Arquivo)))
            End If
        Next
        If Conteudo IsNot Nothing Then File.WriteAllText(Path.Combine(Destino, "TALTATIX.UDL"), Conteudo)
        Dim Programa = Process.Start(New ProcessStartInfo("mono", "Integracao.exe") With {.WorkingDirectory = Destino, .UseShellExecute = False})
        Try
            Dim Janela As String = ""
            For Tentativa = 1 To 60
                If Programa.HasExited Then Exit For
                Janela = Xdotool("search --name ^Integracao$").Trim
                If Janela.Length > 0 Then Exit For
                Thread.Sleep(500)
            Next
            Assert.NotEqual("", Janela)
            Xdotool("windowfocus --sync " & Janela.Split(vbLf)(0) & " key Return")
            Assert.True(Programa.WaitForExit(20000))
        Finally
            If Not Programa.HasExited Then Programa.Kill()
            Directory.Delete(Destino, True)
        End Try
    End Sub

    Private Function Xdotool(Argumentos As String) As String
        Dim P = Process.Start(New ProcessStartInfo("xdotool", Argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Saida = P.StandardOutput.ReadToEnd
        P.WaitForExit()
        Return Saida
    End Function

End Class
