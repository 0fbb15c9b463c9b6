' Loads a single Observac row into an Observac object, looked up either by Codigo or as the first
' row whose ProdutoEstoque matches a product code. Both methods open a fresh connection from
' ConexaoTaltatix, copy every column through mCstr, mCint and mCdec, and close the connection in
' Finally. When nothing matches, they return a new Observac whose properties keep their type
' defaults: 0 for numbers and Nothing for the strings and IdObservac. Errors are rethrown as a
' plain Exception carrying only the original message.
Imports System.Data.SqlClient


Public Class Observac
    ''' <summary>
    ''' Declared as Object, but the readers store the Integer from mCint in it, so after a read it
    ''' holds a boxed Integer and before one it is Nothing.
    ''' </summary>
    Public Property IdObservac As Object
    Public Property CODIGO As Integer
    Public Property DESCRICAO As String
    Public Property TIPO As String
    Public Property DEFINIC As String
    Public Property PRODUTO As Integer
    Public Property PRODUTE As Integer
    ''' <summary>
    ''' A Double filled through mCdec, as is QtdeVinculoAoProduto.
    ''' </summary>
    Public Property VALOR As Double
    Public Property ABRANGE As String
    Public Property CODLOJA As Integer
    Public Property ProdutoEstoque As Integer
    Public Property QtdeVinculoAoProduto As Double
    Public Property ConfigFracao As String
    Public Property nivel As Integer
    Public Property codGrupoObservac As Integer

    Public Function RetornaObservacao(Cod As Integer) As Observac


        Dim Cmdsql As New SqlCommand
        Dim MPdtobsAcrescimo As New Observac

        Try
            Cmdsql.Connection = New SqlConnection(ConexaoTaltatix)
            Cmdsql.Connection.Open()

            Cmdsql.CommandText = "Set DateFormat DMY Select * From Observac Where " & _
                                "Codigo=@Codigo"
            Cmdsql.Parameters.Clear()

            ' Cod is bound as given, with none of the digit filtering ObsLancada applies to its
            ' code lookup.
            Cmdsql.Parameters.Add("@Codigo", SqlDbType.Int).Value = Cod

            Using dtrsql As SqlDataReader = Cmdsql.ExecuteReader
                ' If several rows share the same Codigo, only the first one read is copied.
                If dtrsql.HasRows Then
                    dtrsql.Read()
                    MPdtobsAcrescimo.ABRANGE = mCstr(dtrsql("Abrange"))
                    MPdtobsAcrescimo.codGrupoObservac = mCint(dtrsql("CodGrupoObservac"), 0)
                    MPdtobsAcrescimo.CODIGO = mCint(dtrsql("Codigo"), 0)
                    MPdtobsAcrescimo.CODLOJA = mCint(dtrsql("Codloja"), 0)
                    MPdtobsAcrescimo.ConfigFracao = mCstr(dtrsql("ConfigFracao"))
                    MPdtobsAcrescimo.DEFINIC = mCstr(dtrsql("Definic"))
                    MPdtobsAcrescimo.DESCRICAO = mCstr(dtrsql("Descricao"))
                    MPdtobsAcrescimo.IdObservac = mCint(dtrsql("IdObservac"), 0)
                    MPdtobsAcrescimo.nivel = mCint(dtrsql("Nivel"), 0)
                    MPdtobsAcrescimo.PRODUTE = mCint(dtrsql("Produte"), 0)
                    MPdtobsAcrescimo.PRODUTO = mCint(dtrsql("Produto"), 0)
                    MPdtobsAcrescimo.ProdutoEstoque = mCint(dtrsql("ProdutoEstoque"), 0)
                    MPdtobsAcrescimo.QtdeVinculoAoProduto = mCdec(dtrsql("QtdeVinculoAoProduto"))
                    MPdtobsAcrescimo.TIPO = mCstr(dtrsql("Tipo"))
                    MPdtobsAcrescimo.VALOR = mCdec(dtrsql("Valor"))
                End If
            End Using

            Return MPdtobsAcrescimo
        Catch Ex As Exception
            Throw New Exception(Ex.Message)
        Finally
            ' The connection is closed whether the read succeeded or threw.
            If Cmdsql.Connection.State Then
                Cmdsql.Connection.Close()
            End If
        End Try

    End Function

    Public Function RetornaPrimeiraObservacao(CodProduto As Integer) As Observac


        Dim Cmdsql As New SqlCommand
        Dim MPdtobsAcrescimo As New Observac

        Try
            Cmdsql.Connection = New SqlConnection(ConexaoTaltatix)
            Cmdsql.Connection.Open()

            Cmdsql.CommandText = "Set DateFormat DMY Select Top 1 * From Observac Where " & _
                                "ProdutoEstoque=@Codigo"
            Cmdsql.Parameters.Clear()

            Cmdsql.Parameters.Add("@Codigo", SqlDbType.Int).Value = CodProduto

            Using dtrsql As SqlDataReader = Cmdsql.ExecuteReader
                If dtrsql.HasRows Then
                    dtrsql.Read()
                    MPdtobsAcrescimo.ABRANGE = mCstr(dtrsql("Abrange"))
                    MPdtobsAcrescimo.codGrupoObservac = mCint(dtrsql("CodGrupoObservac"), 0)
                    MPdtobsAcrescimo.CODIGO = mCint(dtrsql("Codigo"), 0)
                    MPdtobsAcrescimo.CODLOJA = mCint(dtrsql("Codloja"), 0)
                    MPdtobsAcrescimo.ConfigFracao = mCstr(dtrsql("ConfigFracao"))
                    MPdtobsAcrescimo.DEFINIC = mCstr(dtrsql("Definic"))
                    MPdtobsAcrescimo.DESCRICAO = mCstr(dtrsql("Descricao"))
                    MPdtobsAcrescimo.IdObservac = mCint(dtrsql("IdObservac"), 0)
                    MPdtobsAcrescimo.nivel = mCint(dtrsql("Nivel"), 0)
                    MPdtobsAcrescimo.PRODUTE = mCint(dtrsql("Produte"), 0)
                    MPdtobsAcrescimo.PRODUTO = mCint(dtrsql("Produto"), 0)
                    MPdtobsAcrescimo.ProdutoEstoque = mCint(dtrsql("ProdutoEstoque"), 0)
                    MPdtobsAcrescimo.QtdeVinculoAoProduto = mCdec(dtrsql("QtdeVinculoAoProduto"))
                    MPdtobsAcrescimo.TIPO = mCstr(dtrsql("Tipo"))
                    MPdtobsAcrescimo.VALOR = mCdec(dtrsql("Valor"))
                End If
            End Using

            Return MPdtobsAcrescimo
        Catch Ex As Exception
            Throw New Exception(Ex.Message)
        Finally
            If Cmdsql.Connection.State Then
                Cmdsql.Connection.Close()
            End If
        End Try

    End Function
End Class
