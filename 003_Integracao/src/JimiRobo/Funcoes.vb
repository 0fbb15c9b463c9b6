' Finds tables whose UData row is flagged 'S' for sending their closing to JimiRobo, and clears
' that flag one row at a time. Callers list with RetornaListaMesaParaFechamento, then pass each
' handled IdUData to AlteraParaMesaFechada; a row left unmarked shows up again on the next
' listing. Each method opens its own connection from ConexaoTaltatix and closes it in Finally.
Imports Integracao.Integracao
Imports Integracao.Integracao.Integracao
Imports Integracao.JimiRobo
Imports System.Data.SqlClient
Namespace JimiRobo
Public Class Funcoes
    Public Function RetornaListaMesaParaFechamento() As List(Of Mesa)
        Dim com As New SqlCommand
        Try
            ' The inner joins keep only rows whose Caixa date matches a Config CData, and IsNull
            ' makes a null flag count as not 'S'.
            com.CommandText = "Select * from UData A Inner Join Caixa B On (B.IdCaixa=A.IdCaixa) " &
                              "Inner Join Config C On (C.CData=B.DataCaixa) " &
                          "Where IsNull(A.EnviarFechamentoMesaParaJimiRobo,'')='S'"

            com.Connection = New SqlConnection(ConexaoTaltatix)
            com.Connection.Open()
            Dim retorno As New List(Of Mesa)
            Using dr As SqlDataReader = com.ExecuteReader
                If dr.HasRows = True Then
                    While dr.Read
                        Dim Mesa As New Mesa
                        Mesa.EnviadoParaFechamento = False
                        ' Mid is 1-based: a Cartao of "0012ABC" gives "0012", and shorter values
                        ' are kept whole before trimming.
                        Mesa.NumeroMesa = Mid(mCstr(dr("Cartao")), 1, 4).Trim
                        Mesa.IdUData = mCint(dr("IdUData"), 0)

                        retorno.Add(Mesa)
                    End While
                End If
            End Using

            Return retorno


        Catch ex As Exception
            Throw

        Finally
            com.Connection.Close()

        End Try

    End Function
    ''' <summary>
    ''' Any exception is caught and dropped, so the function then returns False, just as when no row
    ''' matched.
    ''' </summary>
    Public Function AlteraParaMesaFechada(IdUdata As Long) As Boolean
        Dim com As New SqlCommand
        Try
            com.CommandText = "Update UData Set EnviarFechamentoMesaParaJimiRobo='N' Where IdUdata=@IdUdata"
            com.Parameters.Clear()
            com.Parameters.Add("@IdUdata", SqlDbType.Int).Value = IdUdata
            com.Connection = New SqlConnection(ConexaoTaltatix)
            com.Connection.Open()
            If com.ExecuteNonQuery() > 0 Then
                Return True
            End If
            Return False

        Catch ex As Exception

        Finally
            com.Connection.Close()

        End Try

    End Function

End Class


End Namespace
