' Loads Codigo and Nome pairs from the Vendas table into a list of Vendas objects, optionally
' filtered by Funcao, and opens a fresh SqlConnection for each query.
Imports System.Data.SqlClient

Public Class Vendas
    Public Property Codigo As Integer
    Public Property Nome As String

    Public Function RetornaFuncionarios(Optional Funcao As String = "") As List(Of Vendas)
        Dim Comm As New SqlCommand
        Dim Funcionarios As List(Of Vendas) = New List(Of Vendas)
        Try
            Comm.Connection = New SqlConnection(ConexaoTaltatix)
            Comm.Connection.Open()
            Comm.CommandText = "Select Codigo,Nome From Vendas "
            ' When Funcao is empty, the WHERE clause is left out, and the @Funcao parameter added
            ' below goes unused by the command text.
            If Funcao.Length > 0 Then
                Comm.CommandText += "Where Funcao=@Funcao"
            End If
            Comm.Parameters.Clear()
            Comm.Parameters.Add("@Funcao", SqlDbType.VarChar).Value = Funcao
            Using R As SqlDataReader = Comm.ExecuteReader
                If R.HasRows Then
                    Do While R.Read
                        Dim Funcionario As New Vendas
                        Funcionario.Codigo = R("Codigo")
                        Funcionario.Nome = mCstr(R("Nome"))
                        Funcionarios.Add(Funcionario)
                    Loop
                End If
                R.Close()
            End Using
            ' If the filter matched nothing, for example Funcao "X" with no such rows, the
            ' connection is replaced and the unfiltered query reloads every row, so only an empty
            ' table yields an empty list.
            If Funcionarios.Count = 0 Then
                Comm.Connection.Close()
                Comm.Connection = New SqlConnection(ConexaoTaltatix)
                Comm.Connection.Open()
                Comm.CommandText = "Select Codigo,Nome From Vendas"
                Using R As SqlDataReader = Comm.ExecuteReader
                    If R.HasRows Then
                        Do While R.Read
                            Dim Funcionario As New Vendas
                            Funcionario.Codigo = R("Codigo")
                            Funcionario.Nome = mCstr(R("Nome"))
                            Funcionarios.Add(Funcionario)
                        Loop
                    End If
                    R.Close()
                End Using
            End If
            Return Funcionarios
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Runs on both success and failure and closes whichever connection is current,
            ' including the one opened for the fallback.
            Comm.Connection.Close()
        End Try
    End Function
End Class
