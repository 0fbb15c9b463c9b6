' Example of the IntegracaowsNFe library: asks the NFe service for the document of one access key
' and prints it, or the SOAP fault's message. The service's address is the library's setting
' Integracao_wsNFe_wsDalratorService, which app.config points at the stand-in (stubs/nfe, port 9090);
' a third argument sets the client's Url instead.
'
' Usage: mono ExemploWsNFe.exe TOKEN CHAVE [URL]
Imports System.Web.Services.Protocols
Imports Integracao.wsNFe

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.WriteLine("uso: ExemploWsNFe.exe TOKEN CHAVE [URL]")
            Return 2
        End If
        Dim Servico As New wsDalratorNFeService
        If args.Length > 2 Then Servico.Url = args(2)
        Try
            Console.WriteLine(Servico.getNFe(args(0), args(1)))
            Return 0
        Catch ex As SoapException
            Console.WriteLine("Falha: " & ex.Message)
            Return 1
        End Try
    End Function
End Module
