' Payments (Module1.Finalizadoras.vb): a platform payment code with no Ticket row is registered by
' InsereTicket under tender 05, and the next order with the same code finds that row.
<Collection("Programa")>
Public Class FinalizadoraTests

    <Fact>
    Public Sub UnknownCodeIsRegisteredOnceUnderTender05()
        Programa.Inicia()
        Dim Codigo = "VR" & Now.Ticks Mod 100000
        Dim Proximo = CInt(Programa.Valor("Select Max(Codigo) + 1 From Ticket Where CodFinalizadora='05'"))
        Dim CodTicket = "", Desconto As Double = 0, OnLine As Boolean = False

        Assert.Equal("05", PegaCodigoFinalizadora(Codigo, CodTicket, "IFood", 10, Desconto, OnLine))
        Assert.Equal(Proximo.ToString("000"), CodTicket)
        Assert.Equal(Codigo & " - IFOOD", CStr(Programa.Valor("Select Nome From Ticket Where CodFinalizadora='05' And Codigo=@p0", Proximo)).ToUpper)

        Dim Outra = ""
        Assert.Equal("05", PegaCodigoFinalizadora(Codigo, Outra, "IFood", 10, Desconto, OnLine))
        Assert.Equal(CodTicket, Outra)
        Assert.Equal(1, CInt(Programa.Valor("Select Count(*) From Ticket Where CodFinalizadoraIFood Like @p0", "%" & Codigo & "%")))
    End Sub

End Class
