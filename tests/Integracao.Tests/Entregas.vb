' What the platforms' tests read back from the point of sale's database for a platform order id
' (ids are unique across runs, see Plataformas.Novo).
Public Class Entregas

    ' The ledger row's situation (IFood.Situacao) for the platform's letter.
    Public Shared Function Situacao(App As String, Id As String) As String
        Return CStr(Programa.Valor("Select Situacao From IFood Where App=@p0 And IdDelivery=@p1", App, Id))
    End Function

    ' Baixa of the order's delivery, and how many of its items are not cancelled: "N 1", "C 0".
    Public Shared Function Estado(Id As String) As String
        Return CStr(Programa.Valor("Select Baixa From Entrega Where NumeroPedidoDelivery=@p0", Id)) & " " &
               CStr(Programa.Valor("Select Count(*) From Moventra M Join Entrega E On E.IdEntrega=M.Id_Entrega Where E.NumeroPedidoDelivery=@p0 And IsNull(M.Cancela,'')<>'C'", Id))
    End Function

End Class
