''' <summary>
''' Stores observation entries in the ObsLancada table and reads them back as ObsLancada objects.
''' InsereObsLancada writes a list, optionally on a caller's connection and transaction.
''' RetornaObsLancada fetches one entry by CodObs, and RetornaListaObsLancadaNaEntrega fetches every
''' entry for an IdMoventra or, failing that, an IdTermin1. Each read opens and closes its own
''' connection from ConexaoTaltatix and copies columns through mCint, mCstr and mCdec. Neither read
''' fills idtermin1 or idmoventra, so those stay 0 on returned objects.
''' </summary>
Public Class ObsLancada
    ''' <summary>
    ''' Filled only by the read methods from the idObsLancada column. InsereObsLancada does not send
    ''' it, so its value on an item being inserted is ignored.
    ''' </summary>
    Public Property idObsLancada As Integer = 0
    Public Property idtermin1 As Integer = 0
    Public Property idmoventra As Integer = 0
    Public Property CodObs As Integer = 0
    Public Property CodProduto As Integer = 0
    Public Property Descricao As String = ""
    ''' <summary>
    ''' Kept as Double here but bound as a Decimal through mCdec on insert and read back the same
    ''' way, like Valor and DosagemVinculadaObs.
    ''' </summary>
    Public Property Quantidade As Double = 0
    Public Property Valor As Double = 0
    Public Property DosagemVinculadaObs As Double = 0
    Public Property Situacao As String = ""
    Public Property configFracao As String = ""
    Public Property idProdutoGrupoObs As Integer = 0
    Public Property vinculo As Integer = 0


    ''' <summary>
    ''' Inserts the items one by one, using one command on one connection. It returns False at the
    ''' first insert that affects no rows. Without a caller's command, rows already inserted stay in
    ''' the table because no transaction wraps the loop. With one, the inserts run on its connection
    ''' and inside its transaction, and that connection is left open. An empty list returns True and
    ''' inserts nothing.
    ''' </summary>
    Public Function InsereObsLancada(XObsLancada As List(Of ObsLancada), Optional cmd As SqlClient.SqlCommand = Nothing) As Boolean

        Dim cmdSql As New SqlClient.SqlCommand
        Dim mCartao As New Cartao


        Try


            If cmd Is Nothing Then
                cmdSql.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)

                cmdSql.Connection.Open()
            Else
                ' Setting Transaction as well as Connection is required, because ADO.NET refuses
                ' to run a command on a connection with a pending local transaction unless the
                ' command is enlisted in it.
                cmdSql.Connection = cmd.Connection
                cmdSql.Transaction = cmd.Transaction
            End If

            For Each Item In XObsLancada

                cmdSql.CommandText = "Set DateFormat DMY Insert Into ObsLancada(idtermin1,idmoventra,CodObs,CodProduto,Descricao,Quantidade,Valor,DosagemVinculadaObs,Situacao,configFracao,idProdutoGrupoObs,vinculo) Values " & _
                                    "(@idtermin1,@idmoventra,@CodObs,@CodProduto,@Descricao,@Quantidade,@Valor,@DosagemVinculadaObs,@Situacao,@configFracao,@idProdutoGrupoObs,@vinculo)"

                ' Clearing is needed because one command is reused for every item. Without it,
                ' each pass would add another full set of parameters with the same names.
                cmdSql.Parameters.Clear()

                With cmdSql.Parameters
                    ' The conversion helpers run even where the property already has the target
                    ' type, so inserted values pass through the same mCint, mCstr and mCdec the
                    ' readers use.
                    .Add("@idtermin1", SqlDbType.Int).Value = mCint(Item.idtermin1, 0)
                    .Add("@idmoventra", SqlDbType.Int).Value = mCint(Item.idmoventra, 0)
                    .Add("@CodObs", SqlDbType.Int).Value = mCint(Item.CodObs, 0)
                    .Add("@CodProduto", SqlDbType.Int).Value = mCint(Item.CodProduto, 0)
                    .Add("@Descricao", SqlDbType.VarChar).Value = mCstr(Item.Descricao)
                    .Add("@Quantidade", SqlDbType.Decimal).Value = mCdec(Item.Quantidade)
                    .Add("@Valor", SqlDbType.Decimal).Value = mCdec(Item.Valor)
                    .Add("@DosagemVinculadaObs", SqlDbType.Decimal).Value = mCdec(Item.DosagemVinculadaObs)
                    .Add("@Situacao", SqlDbType.Char).Value = mCstr(Item.Situacao)
                    .Add("@configFracao", SqlDbType.Char).Value = mCstr(Item.configFracao)
                    .Add("@idProdutoGrupoObs", SqlDbType.Int).Value = mCint(Item.idProdutoGrupoObs, 0)
                    .Add("@vinculo", SqlDbType.Int).Value = mCint(Item.vinculo, 0)
                End With

                ' ExecuteNonQuery returns the rows affected, normally 1 per insert here, and only
                ' 0 stops the loop. A -1, as returned when row counts are suppressed, is not 0 and
                ' counts as success.
                If cmdSql.ExecuteNonQuery = 0 Then Return False

            Next

            Return True

        Catch exSql As Exception
            ' Only the message is kept. The original exception type, inner exception and stack
            ' trace are not passed on.
            Throw New Exception(exSql.Message)
        Finally
            ' A nonzero State means the connection is not Closed. A caller's connection stays open.
            If cmd Is Nothing AndAlso cmdSql.Connection.State Then cmdSql.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' The code text goes through RetornaSomenteNumero and then mCint, with 0 as the fallback,
    ''' before it is bound as an Int. Only the first matching row is copied. If nothing matches, a
    ''' new ObsLancada with its defaults is returned. MObsLancada is given the same result.
    ''' </summary>
    Public Function RetornaObsLancada(XCodObsLancada As String, Optional ByRef MObsLancada As ObsLancada = Nothing) As ObsLancada

        Dim cmdSql As New SqlClient.SqlCommand
        Dim mCartao As New Cartao
        Dim mObsLancadaRetorno As New ObsLancada

        Try

            ' A new connection is opened on every call, so this lookup never joins a caller's
            ' transaction.
            cmdSql.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)

            cmdSql.Connection.Open()

            cmdSql.CommandText = "Select * From ObsLancada Where CodObs=@CodObs"

            cmdSql.Parameters.Clear()

            cmdSql.Parameters.Add("@CodObs", SqlDbType.Int).Value = mCint(RetornaSomenteNumero(XCodObsLancada), 0)

            Using dtrReader As SqlClient.SqlDataReader = cmdSql.ExecuteReader

                If dtrReader.HasRows Then

                    dtrReader.Read()

                    mObsLancadaRetorno.CodObs = mCint(dtrReader("CodObs"), 0)
                    mObsLancadaRetorno.CodProduto = mCint(dtrReader("CodProduto"), 0)
                    mObsLancadaRetorno.configFracao = mCstr(dtrReader("configFracao"))
                    mObsLancadaRetorno.Descricao = mCstr(dtrReader("Descricao"))
                    mObsLancadaRetorno.DosagemVinculadaObs = mCdec(dtrReader("DosagemVinculadaObs"))
                    mObsLancadaRetorno.idObsLancada = mCint(dtrReader("idObsLancada"), 0)
                    mObsLancadaRetorno.idProdutoGrupoObs = mCint(dtrReader("idProdutoGrupoObs"), 0)
                    mObsLancadaRetorno.Quantidade = mCdec(dtrReader("Quantidade"))
                    mObsLancadaRetorno.Situacao = mCstr(dtrReader("Situacao"))
                    mObsLancadaRetorno.Valor = mCdec(dtrReader("Valor"))
                    mObsLancadaRetorno.vinculo = mCint(dtrReader("vinculo"), 0)

                End If

            End Using

            MObsLancada = mObsLancadaRetorno
            Return mObsLancadaRetorno

        Catch exSql As Exception
            Throw New Exception(exSql.Message)
        Finally
            If cmdSql.Connection.State Then cmdSql.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns every ObsLancada row for one IdMoventra, or, when IdMoventra is not positive, for
    ''' one IdTermin1. If neither is positive, no connection is opened and an empty list comes back.
    ''' The list is also empty when no row matches.
    ''' </summary>
    Public Function RetornaListaObsLancadaNaEntrega(IdMoventra As Integer, IdTermin1 As Integer) As List(Of ObsLancada)

        Dim cmdSql As New SqlClient.SqlCommand
        Dim mCartao As New Cartao
        Dim mObsLanc As ObsLancada
        Dim mRetornaListaObObsLancada As New List(Of ObsLancada)


        Try

            If IdMoventra > 0 Or IdTermin1 > 0 Then
                cmdSql.Connection = New SqlClient.SqlConnection(ConexaoTaltatix)

                cmdSql.Connection.Open()

                ' IdMoventra wins when both are positive. With IdMoventra 5 and IdTermin1 9, the
                ' query filters on IdMoventra = 5 and ignores the terminal.
                If IdMoventra > 0 Then
                    cmdSql.CommandText = "Select * From ObsLancada Where IdMoventra=@IdMoventra"
                ElseIf IdTermin1 > 0 Then
                    cmdSql.CommandText = "Select * From ObsLancada Where IdTermin1=@IdTermin1"
                End If

                cmdSql.Parameters.Clear()

                ' Both parameters are always added although the text names only one. SQL Server
                ' accepts the unused one, so no branch is needed here.
                With cmdSql.Parameters
                    .Add("@IdMoventra", SqlDbType.Int).Value = mCint(RetornaSomenteNumero(IdMoventra), 0)
                    .Add("@IdTermin1", SqlDbType.Int).Value = mCint(RetornaSomenteNumero(IdTermin1), 0)

                End With


                ' The query has no ORDER BY, so the list follows whatever row order the server
                ' returns.
                Using dtrReader As SqlClient.SqlDataReader = cmdSql.ExecuteReader

                    If dtrReader.HasRows Then
                        While dtrReader.Read()

                            ' A fresh instance per row is needed. Reusing one object would fill
                            ' the list with the same reference repeated, every entry showing the
                            ' last row.
                            mObsLanc = New ObsLancada

                            mObsLanc.CodObs = mCint(dtrReader("CodObs"), 0)
                            mObsLanc.CodProduto = mCint(dtrReader("CodProduto"), 0)
                            mObsLanc.configFracao = mCstr(dtrReader("configFracao"))
                            mObsLanc.Descricao = mCstr(dtrReader("Descricao"))
                            mObsLanc.DosagemVinculadaObs = mCdec(dtrReader("DosagemVinculadaObs"))
                            mObsLanc.idObsLancada = mCint(dtrReader("idObsLancada"), 0)
                            mObsLanc.idProdutoGrupoObs = mCint(dtrReader("idProdutoGrupoObs"), 0)
                            mObsLanc.Quantidade = mCdec(dtrReader("Quantidade"))
                            mObsLanc.Situacao = mCstr(dtrReader("Situacao"))
                            mObsLanc.Valor = mCdec(dtrReader("Valor"))
                            mObsLanc.vinculo = mCint(dtrReader("vinculo"), 0)

                            mRetornaListaObObsLancada.Add(mObsLanc)

                        End While

                    End If

                End Using


            End If

                Return mRetornaListaObObsLancada
        Catch exSql As Exception
            Throw New Exception(exSql.Message)
        Finally
            ' The IsNot Nothing check matters because no connection is ever assigned when neither
            ' id is positive.
            If cmdSql.Connection IsNot Nothing AndAlso cmdSql.Connection.State Then cmdSql.Connection.Close()
        End Try

    End Function

End Class
