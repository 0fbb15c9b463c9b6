Imports System.IO
Imports System.Threading

' The start: the program finds its SQL Server in TALTATIX.UDL beside its executable.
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
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=taltatix2005", ConexaoTaltatix)
            Assert.Equal("server=SRV01\SQL; user id=SA; password=<senha>; database=PreVendaConfianca", ConexaoPreVenda)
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

    ' This machine's adapters that are up, read from the kernel, as WMI writes their MACs.
    Public Shared Function MacsDaMaquina() As List(Of String)
        Return (From Pasta In Directory.GetDirectories("/sys/class/net")
                Where File.ReadAllText(Path.Combine(Pasta, "operstate")).Trim = "up"
                Select File.ReadAllText(Path.Combine(Pasta, "address")).Trim.ToUpper).ToList
    End Function

    ' EnderecoMac asks WMI through GetObject("winmgmts:"); the login looks the machine up by it.
    <Fact>
    Public Sub EnderecoMac_IsAMacOfThisMachine()
        Assert.Contains(EnderecoMac(), MacsDaMaquina())
    End Sub

    ' On a local server GetMACAddressServidor takes the MAC from Win32_NetworkAdapterConfiguration
    ' (System.Management), hyphenated; asked for the list, it gives each adapter's IP and MAC.
    <Fact>
    Public Sub GetMACAddressServidor_LocalServerGivesThisMachinesMac()
        Dim Guardado As String = File.ReadAllText(Udl)
        Try
            File.WriteAllText(Udl, "Provider=SQLOLEDB.1;User ID=sa;Initial Catalog=x;Data Source=(local)")
            Dim Lista As New List(Of EnderecoIP)
            Dim Mac = GetMACAddressServidor("", True, Lista)
            Assert.Contains(Mac.Replace("-", ":"), MacsDaMaquina())
            Assert.Contains(Lista, Function(E) E.MacAddress.Replace(":", "-") = Mac And Net.IPAddress.TryParse(E.IP, Nothing))
        Finally
            File.WriteAllText(Udl, Guardado)
            PegaServidorUdl()
        End Try
    End Sub

    Private Function Xdotool(Argumentos As String) As String
        Dim P = Process.Start(New ProcessStartInfo("xdotool", Argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Saida = P.StandardOutput.ReadToEnd
        P.WaitForExit()
        Return Saida
    End Function

End Class
