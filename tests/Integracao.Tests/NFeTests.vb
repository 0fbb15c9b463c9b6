Imports System.Net
Imports System.Web.Services.Protocols

' The SOAP client libraries 001_IntegracaowsTeste and 002_IntegracaowsNFe, through their generated
' clients, against the NFe stand-in of stubs/nfe (127.0.0.1:9090): the document put in comes back
' for its access key, and a key not put in gets the service's SOAP fault.
<Collection("Programa")>
Public Class NFeTests

    Private Const Url As String = "http://127.0.0.1:9090"

    ' Puts a document in under Token and Chave, as a tester does; returns the document.
    Private Shared Function PoeNFe(Token As String, Chave As String) As String
        Dim Nota = $"<NFe><infNFe Id=""NFe{Chave}""><total>12,50</total></infNFe></NFe>"
        Using Cliente As New WebClient
            Cliente.UploadString($"{Url}/_stub/nfe?token={Token}&chave={Chave}", Nota)
        End Using
        Return Nota
    End Function

    <Fact>
    Public Sub WsTeste_CallgetNFeReturnsTheDocumentOfTheKey()
        Dim Chave = Now.Ticks.ToString
        Dim Nota = PoeNFe("teste" & Chave, Chave)
        Dim Servico As New Integracao.wsTeste.getNFe With {.Url = Url & "/ws/teste.php"}
        Assert.Equal(Nota, Servico.CallgetNFe("teste" & Chave, Chave))
        Assert.Contains("não encontrada", Assert.Throws(Of SoapException)(Function() Servico.CallgetNFe("teste" & Chave, "0")).Message)
    End Sub

    <Fact>
    Public Sub WsNFe_getNFeReturnsTheDocumentOfTheKey()
        Dim Chave = Now.Ticks.ToString
        Dim Nota = PoeNFe("nfe" & Chave, Chave)
        Dim Servico As New Integracao.wsNFe.wsDalratorNFeService With {.Url = Url & "/ws/nfe.php"}
        Assert.Equal(Nota, Servico.getNFe("nfe" & Chave, Chave))
        Assert.Contains("não encontrada", Assert.Throws(Of SoapException)(Function() Servico.getNFe("nfe" & Chave, "0")).Message)
    End Sub

End Class
