' Decides whether a password grants one permission: it finds the matching Vendas row and tests a
' single flag character in its Acesso text.
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports JWT
Imports Newtonsoft.Json
Imports RestSharp

Partial Module Module1

    Public Function VerificaSenhaFuncionarioParaCancelarPedidoDeliveryOnLine(Senha As String) As Boolean
        Dim CmdSQL As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Try
            Dim result As Boolean = False
            CmdSQL.Connection = New SqlConnection(ConexaoTaltatix)
            CmdSQL.Connection.Open()
            CmdSQL.CommandText = "select Acesso From Vendas where Senha=@Senha"
            CmdSQL.Parameters.Clear()
            CmdSQL.Parameters.Add("@Senha", SqlDbType.Char).Value = Senha

            Using SDR As SqlDataReader = CmdSQL.ExecuteReader()
                ' Only the first matching row is read, so duplicate passwords use whichever row
                ' comes first; no match returns False.
                If SDR.HasRows Then
                    SDR.Read()
                    ' Mid is 1-based, so this tests the 61st character; a shorter Acesso gives an
                    ' empty string and so False.
                    If Mid(mCstr(SDR("Acesso")), 61, 1) = "X" Then
                        result = True
                    End If
                End If
            End Using
            Return result
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Closing here releases the connection on both the success and the error paths.
            CmdSQL.Connection.Close()
        End Try
    End Function


End Module
