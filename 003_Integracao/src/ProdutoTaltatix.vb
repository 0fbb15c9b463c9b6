' Reads and creates rows of the Produto table and maps a row onto the public properties of
' ProdutoTaltatix. Every statement runs on a new SqlConnection built from the shared
' ConexaoTaltatix string. RetornaProduto looks a product up by internal code, bar code or the
' CodProdutoIFood column. For Tipo 1 it can insert a default product when nothing matches and then
' read that row back by IdProduto. InsereProduto inserts a product with the next Codigo and
' returns that Codigo. Both methods read the shared VCodLoja and ConexaoTaltatix, so these must
' hold usable values before any call.
Imports System.Data.SqlClient
''' <summary>
''' Each instance holds one product row and also exposes the two database methods. RetornaProduto
''' builds and returns a new instance rather than filling the one it is called on.
''' </summary>
Public Class ProdutoTaltatix
    ''' <summary>
    ''' These defaults (0, empty string, False) are what callers see for any product that
    ''' RetornaProduto did not find.
    ''' </summary>
    Public Property CODIGO As Long = 0
    Public Property NOME As String = ""
    Public Property TIPO As String = ""
    Public Property PVENDA As Double = 0
    Public Property DEPART As String = ""
    Public Property FISCAL As String = ""
    Public Property COZINHA As String = ""
    Public Property COZINHE As String = ""
    Public Property COZINHI As String = ""
    Public Property BARRA As String = ""
    Public Property FINALIDADE As String = ""
    Public Property IMPRESSO As String = ""
    Public Property IMPRESSE As String = ""
    Public Property IMPRESSI As String = ""
    Public Property COMISSAO As String = ""
    Public Property COMPUTADOR As String = ""
    Public Property COMPUTADOE As String = ""
    Public Property PRECOE As Double = 0
    Public Property USOIMP1 As String = ""
    Public Property USOIMP2 As String = ""
    Public Property USOIMP3 As String = ""
    Public Property FIDELIZACAO As Double = 0
    ''' <summary>
    ''' RetornaProduto never fills this property, and both inserts take the store code from VCodLoja
    ''' rather than from here.
    ''' </summary>
    Public Property CODLOJA As Integer = 0
    ''' <summary>
    ''' This is the identity of the row. Both insert paths use the identity returned after the
    ''' INSERT to read the new row back.
    ''' </summary>
    Public Property IDPRODUTO As Long = 0
    Public Property Maior As String = ""
    Public Property FIDELIZADO As String = ""
    Public Property Fidelizacao1x10 As String = ""
    Public Property Vinculo As String = ""
    Public Property FidelizacaoDescValor As Double = 0
    ''' <summary>
    ''' Holds five characters, one per fraction flag, in the order half, third, quarter, fifth, 75%.
    ''' An 'S' at a position enables that fraction: for example 'SNSNN' sets VendaFracaoMeio and
    ''' VendaFracaoQuarto to True.
    ''' </summary>
    Public Property VendaPorFracao As String = ""
    ''' <summary>
    ''' The five booleans are derived from VendaPorFracao only when a row is read. Setting them
    ''' afterwards does not change VendaPorFracao.
    ''' </summary>
    Public Property VendaFracaoMeio As Boolean = False
    Public Property VendaFracaoTerco As Boolean = False
    Public Property VendaFracaoQuarto As Boolean = False
    Public Property VendaFracaoQuinto As Boolean = False
    Public Property VendaFracao75PorCento As Boolean = False

    'COLOCA FLAG AQUI PARA NÃO SABER SE O PRODUTO FOI VENDIDO APENAS A QUANTIDADE OU DESCRITO NA DESCRICAO
    'CASO JA TENHA SIDO DESCRITO NA DESCRICAO ENTAO DEVE NAO USAR QUANTIDADE CARREGADO POR EXEMPLO O UpdateITEM
    Public Property QtdeDescritaSubItemAuxilioIntegracao As String = ""
    ''' <summary>
    ''' Read verbatim from the column of the same name, alongside the flag above.
    ''' </summary>
    Public Property CodSubProdutosQtdeDescritaAuxilioIntegracao As String = ""

    ''' <summary>
    ''' Tipo chooses the search: 1 uses the digits of Codigo, 2 uses the CodProdutoIFood column, and
    ''' any other value runs no query. When RetornarCodigoPrimeiroProduto is set, Codigo is ignored
    ''' in both cases. The result is always a ProdutoTaltatix and never Nothing. The found row is
    ''' also copied into the ByRef MProduto.
    ''' </summary>
    Public Function RetornaProduto(Codigo As String, Tipo As Integer,
                                       Optional NomeProduto As String = "", Optional PrecoVenda As Double = 0,
                                       Optional FormChamou As String = "", Optional ByRef MProduto As ProdutoTaltatix = Nothing,
                                       Optional CadastrarNovoProdutoSeNaoExistir As Boolean = False,
                                       Optional RetornarCodigoPrimeiroProduto As Boolean = False) As ProdutoTaltatix

        ' One command serves every statement of a call. Its connection is opened only inside the
        ' Tipo branches, so a Tipo other than 1 or 2 returns a default instance without touching
        ' the database.
        Dim CMD As New SqlCommand
        CMD.Connection = New SqlConnection(ConexaoTaltatix)
        Dim VProduto As New ProdutoTaltatix
        Try
            If Tipo = 1 Then
                If RetornarCodigoPrimeiroProduto Then
                    ' Returns the product with the lowest Codigo among those whose Finalidade is
                    ' 'VENDA/PRODUÇAO'.
                    CMD.CommandText = "Select Top 1 * from Produto Where Finalidade='VENDA/PRODUÇAO' Order By Codigo"
                Else
                    ' Only the digits of Codigo count. More than seven digits is treated as a bar
                    ' code, otherwise as the internal code. For example, '7891234567890' (13
                    ' digits) searches Barra, while 'Prod 00123' reduces to '00123' (5 digits) and
                    ' searches Codigo.
                    If RetornaSomenteNumero(Codigo).Length > 7 Then
                        CMD.CommandText = "Select * from Produto Where Barra = " & mCint(RetornaSomenteNumero(Codigo), 0)
                    Else
                        CMD.CommandText = "Select * from Produto Where Codigo = " & mCint(RetornaSomenteNumero(Codigo), 0)
                    End If
                End If

                CMD.Connection.Open()
                Using dtsql As SqlDataReader = CMD.ExecuteReader
                    ' Only the first row the reader returns is mapped, even when several rows
                    ' match the same Barra.
                    If dtsql.HasRows Then
                        dtsql.Read()
                        VProduto.BARRA = mCstr(dtsql("Barra"))
                        VProduto.CODIGO = mCint(dtsql("Codigo"), 0)
                        VProduto.COMISSAO = mCstr(dtsql("Comissao"))
                        VProduto.COMPUTADOE = mCstr(dtsql("COMPUTADOE"))
                        VProduto.COMPUTADOR = mCstr(dtsql("COMPUTADOR"))
                        VProduto.COZINHA = mCstr(dtsql("Cozinha"))
                        VProduto.COZINHE = mCstr(dtsql("Cozinhe"))
                        VProduto.COZINHI = mCstr(dtsql("Cozinhi"))
                        VProduto.DEPART = mCstr(dtsql("Depart"))
                        VProduto.FIDELIZACAO = mCdec(dtsql("Fidelizacao"))
                        VProduto.Fidelizacao1x10 = mCstr(dtsql("Fidelizacao1x10"))
                        VProduto.FidelizacaoDescValor = mCdec(dtsql("FidelizacaoDescValor"))
                        VProduto.FIDELIZADO = mCstr(dtsql("Fidelizado"))
                        VProduto.FINALIDADE = mCstr(dtsql("Finalidade"))
                        VProduto.FISCAL = mCstr(dtsql("Fiscal"))
                        VProduto.IDPRODUTO = mCint(dtsql("IdProduto"), 0)
                        VProduto.IMPRESSE = mCstr(dtsql("Impresse"))
                        VProduto.IMPRESSO = mCstr(dtsql("Impresso"))
                        VProduto.IMPRESSI = mCstr(dtsql("Impressi"))
                        VProduto.NOME = mCstr(dtsql("Nome"))
                        VProduto.PRECOE = mCdec(dtsql("PrecoE"))
                        VProduto.PVENDA = mCdec(dtsql("PVenda"))
                        VProduto.TIPO = mCstr(dtsql("Tipo"))
                        VProduto.USOIMP1 = mCstr(dtsql("UsoImp1"))
                        VProduto.USOIMP2 = mCstr(dtsql("UsoImp2"))
                        VProduto.USOIMP3 = mCstr(dtsql("UsoImp3"))
                        VProduto.Maior = mCstr(dtsql("Maior"))
                        VProduto.Vinculo = mCstr(dtsql("Vinculado"))
                        VProduto.VendaPorFracao = mCstr(dtsql("VENDAPORFRACAO"))
                        ' Mid returns an empty string when the position lies past the end of the
                        ' text. A shorter or empty VENDAPORFRACAO therefore leaves the remaining
                        ' flags False.
                        VProduto.VendaFracaoMeio = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 1, 1) = "S", True, False)
                        VProduto.VendaFracaoTerco = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 2, 1) = "S", True, False)
                        VProduto.VendaFracaoQuarto = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 3, 1) = "S", True, False)
                        VProduto.VendaFracaoQuinto = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 4, 1) = "S", True, False)
                        VProduto.VendaFracao75PorCento = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 5, 1) = "S", True, False)
                        VProduto.QtdeDescritaSubItemAuxilioIntegracao = mCstr(dtsql("QtdeDescritaSubItemAuxilioIntegracao"))
                        VProduto.CodSubProdutosQtdeDescritaAuxilioIntegracao = mCstr(dtsql("CodSubProdutosQtdeDescritaAuxilioIntegracao"))
                        dtsql.Close()
                        ' MProduto is assigned only when a row is found. On a miss, the caller's
                        ' variable keeps whatever it held.
                        MProduto = VProduto
                    Else
                        ' For the store codes listed in this condition, a missing product is never
                        ' created, and the method returns the default instance.
                        If VCodLoja <> 2327 And VCodLoja <> 2143 And VCodLoja <> 1787 And VCodLoja <> 2367 And
                            VCodLoja <> 2412 And VCodLoja <> 1782 And VCodLoja <> 1954 And VCodLoja <> 315 And
                            VCodLoja <> 2543 And VCodLoja <> 2147 And VCodLoja <> 2561 Then
                            If CadastrarNovoProdutoSeNaoExistir Then
                                ' VErroDesc is shared state and is set before the insert runs. If
                                ' the insert throws, it still records the calling form and the
                                ' digits that were searched.
                                VErroDesc = "Form: " & FormChamou & "  -  Erro1: " & RetornaSomenteNumero(Codigo) & "  -  Erro2: Passo-7"
                                ' The reader must be closed before the same connection can execute
                                ' the INSERT.
                                dtsql.Close()
                                ' Codigo is sent reduced to its digits, as in the lookup. The
                                ' trailing Select @@Identity returns
                                ' the new IdProduto that is used to read the row back.
                                CMD.CommandText = "INSERT INTO PRODUTO(CODIGO,NOME,TIPO,FISCAL,PVENDA,FINALIDADE,CODLOJA,Cozinha,Cozinhe,Cozinhi,Impresso,Impresse,Impressi,UsoImp1,UsoImp2,UsoImp3,VENDAPORFRACAO) Values (@Codigo,@Nome,@Tipo,@Fiscal,@PVenda,@FINALIDADE,@CODLOJA,@Cozinha,@Cozinhe,@Cozinhi,@Impresso,@Impresse,@Impressi,@UsoImp1,@UsoImp2,@UsoImp3,@VENDAPORFRACAO); Select @@Identity"
                                CMD.Parameters.Clear()
                                CMD.Parameters.Add("@Codigo", SqlDbType.BigInt).Value = RetornaSomenteNumero(Codigo)
                                ' Names longer than 50 characters are cut to their first 50.
                                CMD.Parameters.Add("@Nome", SqlDbType.VarChar).Value = Mid(NomeProduto, 1, 50)
                                CMD.Parameters.Add("@Tipo", SqlDbType.VarChar).Value = "UNI"
                                CMD.Parameters.Add("@Fiscal", SqlDbType.VarChar).Value = "F  "
                                CMD.Parameters.Add("@PVenda", SqlDbType.Decimal).Value = PrecoVenda
                                CMD.Parameters.Add("@FINALIDADE", SqlDbType.VarChar).Value = "VENDA/PRODUÇAO"
                                CMD.Parameters.Add("@CODLOJA", SqlDbType.Int).Value = VCodLoja
                                CMD.Parameters.Add("@Cozinha", SqlDbType.Char).Value = "S"
                                CMD.Parameters.Add("@Cozinhe", SqlDbType.Char).Value = "N"
                                CMD.Parameters.Add("@Cozinhi", SqlDbType.Char).Value = "N"
                                CMD.Parameters.Add("@Impresso", SqlDbType.Char).Value = "1"
                                CMD.Parameters.Add("@Impresse", SqlDbType.Char).Value = ""
                                CMD.Parameters.Add("@Impressi", SqlDbType.Char).Value = ""
                                CMD.Parameters.Add("@UsoImp1", SqlDbType.Char).Value = "P"
                                CMD.Parameters.Add("@UsoImp2", SqlDbType.Char).Value = "P"
                                CMD.Parameters.Add("@UsoImp3", SqlDbType.Char).Value = "P"
                                ' All five fraction flags are off, so the product read back has
                                ' every VendaFracao property False.
                                CMD.Parameters.Add("@VENDAPORFRACAO", SqlDbType.Char).Value = "NNNNN"
                                ' ExecuteScalar returns the value of the trailing Select. An ID of
                                ' 0 or less skips the read-back, which leaves the default instance
                                ' as the result.
                                Dim ID As Long = CLng(CMD.ExecuteScalar())
                                If ID > 0 Then
                                    CMD.CommandText = "Select * from Produto Where IdProduto = " & ID
                                    ' The first connection is closed and replaced here. Finally
                                    ' later closes whichever connection CMD holds at that point.
                                    CMD.Connection.Close()
                                    CMD.Connection = New SqlConnection(ConexaoTaltatix)
                                    CMD.Connection.Open()
                                    Using dtsql1 As SqlDataReader = CMD.ExecuteReader
                                        If dtsql1.HasRows Then
                                            dtsql1.Read()
                                            ' The INSERT does not set Barra, so this path fills it
                                            ' with an empty string instead of reading the column.
                                            VProduto.BARRA = ""
                                            VProduto.CODIGO = mCint(dtsql1("Codigo"), 0)
                                            VProduto.COMISSAO = mCstr(dtsql1("Comissao"))
                                            VProduto.COMPUTADOE = mCstr(dtsql1("COMPUTADOE"))
                                            VProduto.COMPUTADOR = mCstr(dtsql1("COMPUTADOR"))
                                            VProduto.COZINHA = mCstr(dtsql1("Cozinha"))
                                            VProduto.COZINHE = mCstr(dtsql1("Cozinhe"))
                                            VProduto.COZINHI = mCstr(dtsql1("Cozinhi"))
                                            VProduto.DEPART = mCstr(dtsql1("Depart"))
                                            VProduto.FIDELIZACAO = mCdec(dtsql1("Fidelizacao"))
                                            VProduto.Fidelizacao1x10 = mCstr(dtsql1("Fidelizacao1x10"))
                                            VProduto.FidelizacaoDescValor = mCdec(dtsql1("FidelizacaoDescValor"))
                                            VProduto.FIDELIZADO = mCstr(dtsql1("Fidelizado"))
                                            VProduto.FINALIDADE = mCstr(dtsql1("Finalidade"))
                                            VProduto.FISCAL = mCstr(dtsql1("Fiscal"))
                                            VProduto.IDPRODUTO = mCint(dtsql1("IdProduto"), 0)
                                            VProduto.IMPRESSE = mCstr(dtsql1("Impresse"))
                                            VProduto.IMPRESSO = mCstr(dtsql1("Impresso"))
                                            VProduto.IMPRESSI = mCstr(dtsql1("Impressi"))
                                            VProduto.NOME = mCstr(dtsql1("Nome"))
                                            VProduto.PRECOE = mCdec(dtsql1("PrecoE"))
                                            VProduto.PVENDA = mCdec(dtsql1("PVenda"))
                                            VProduto.TIPO = mCstr(dtsql1("Tipo"))
                                            VProduto.USOIMP1 = mCstr(dtsql1("UsoImp1"))
                                            VProduto.USOIMP2 = mCstr(dtsql1("UsoImp2"))
                                            VProduto.USOIMP3 = mCstr(dtsql1("UsoImp3"))
                                            VProduto.Maior = mCstr(dtsql1("Maior"))
                                            VProduto.Vinculo = mCstr(dtsql1("Vinculado"))
                                            VProduto.VendaPorFracao = mCstr(dtsql1("VENDAPORFRACAO"))
                                            VProduto.VendaFracaoMeio = IIf(Mid(mCstr(dtsql1("VENDAPORFRACAO")), 1, 1) = "S", True, False)
                                            VProduto.VendaFracaoTerco = IIf(Mid(mCstr(dtsql1("VENDAPORFRACAO")), 2, 1) = "S", True, False)
                                            VProduto.VendaFracaoQuarto = IIf(Mid(mCstr(dtsql1("VENDAPORFRACAO")), 3, 1) = "S", True, False)
                                            VProduto.VendaFracaoQuinto = IIf(Mid(mCstr(dtsql1("VENDAPORFRACAO")), 4, 1) = "S", True, False)
                                            VProduto.VendaFracao75PorCento = IIf(Mid(mCstr(dtsql1("VENDAPORFRACAO")), 5, 1) = "S", True, False)
                                            VProduto.QtdeDescritaSubItemAuxilioIntegracao = mCstr(dtsql1("QtdeDescritaSubItemAuxilioIntegracao"))
                                            VProduto.CodSubProdutosQtdeDescritaAuxilioIntegracao = mCstr(dtsql1("CodSubProdutosQtdeDescritaAuxilioIntegracao"))
                                            dtsql1.Close()
                                            MProduto = VProduto
                                        End If
                                    End Using
                                End If
                            End If
                        End If
                    End If
                End Using
            End If
            ' Tipo 2 matches the raw Codigo text without reducing it to digits. It never creates a
            ' product when nothing matches.
            If Tipo = 2 Then
                If RetornarCodigoPrimeiroProduto Then
                    CMD.CommandText = "Select Top 1 * from Produto Where Finalidade='VENDA/PRODUÇAO' Order By Codigo"
                Else
                    CMD.CommandText = "Select * from Produto Where CodProdutoIFood = @CodProdutoIFood"
                    CMD.Parameters.Clear()
                    ' Unlike the Tipo 1 lookup, the code travels as a parameter, so any characters
                    ' in it are compared as plain text.
                    CMD.Parameters.Add("@CodProdutoIFood", SqlDbType.VarChar).Value = mCstr(Codigo)
                End If

                CMD.Connection.Open()
                Using dtsql As SqlDataReader = CMD.ExecuteReader
                    If dtsql.HasRows Then
                        dtsql.Read()
                        VProduto.BARRA = mCstr(dtsql("Barra"))
                        VProduto.CODIGO = mCint(dtsql("Codigo"), 0)
                        VProduto.COMISSAO = mCstr(dtsql("Comissao"))
                        VProduto.COMPUTADOE = mCstr(dtsql("COMPUTADOE"))
                        VProduto.COMPUTADOR = mCstr(dtsql("COMPUTADOR"))
                        VProduto.COZINHA = mCstr(dtsql("Cozinha"))
                        VProduto.COZINHE = mCstr(dtsql("Cozinhe"))
                        VProduto.COZINHI = mCstr(dtsql("Cozinhi"))
                        VProduto.DEPART = mCstr(dtsql("Depart"))
                        VProduto.FIDELIZACAO = mCdec(dtsql("Fidelizacao"))
                        VProduto.Fidelizacao1x10 = mCstr(dtsql("Fidelizacao1x10"))
                        VProduto.FidelizacaoDescValor = mCdec(dtsql("FidelizacaoDescValor"))
                        VProduto.FIDELIZADO = mCstr(dtsql("Fidelizado"))
                        VProduto.FINALIDADE = mCstr(dtsql("Finalidade"))
                        VProduto.FISCAL = mCstr(dtsql("Fiscal"))
                        VProduto.IDPRODUTO = mCint(dtsql("IdProduto"), 0)
                        VProduto.IMPRESSE = mCstr(dtsql("Impresse"))
                        VProduto.IMPRESSO = mCstr(dtsql("Impresso"))
                        VProduto.IMPRESSI = mCstr(dtsql("Impressi"))
                        VProduto.NOME = mCstr(dtsql("Nome"))
                        VProduto.PRECOE = mCdec(dtsql("PrecoE"))
                        VProduto.PVENDA = mCdec(dtsql("PVenda"))
                        VProduto.TIPO = mCstr(dtsql("Tipo"))
                        VProduto.USOIMP1 = mCstr(dtsql("UsoImp1"))
                        VProduto.USOIMP2 = mCstr(dtsql("UsoImp2"))
                        VProduto.USOIMP3 = mCstr(dtsql("UsoImp3"))
                        VProduto.Maior = mCstr(dtsql("Maior"))
                        VProduto.Vinculo = mCstr(dtsql("Vinculado"))
                        VProduto.VendaPorFracao = mCstr(dtsql("VENDAPORFRACAO"))
                        VProduto.VendaFracaoMeio = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 1, 1) = "S", True, False)
                        VProduto.VendaFracaoTerco = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 2, 1) = "S", True, False)
                        VProduto.VendaFracaoQuarto = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 3, 1) = "S", True, False)
                        VProduto.VendaFracaoQuinto = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 4, 1) = "S", True, False)
                        VProduto.VendaFracao75PorCento = IIf(Mid(mCstr(dtsql("VENDAPORFRACAO")), 5, 1) = "S", True, False)
                        VProduto.QtdeDescritaSubItemAuxilioIntegracao = mCstr(dtsql("QtdeDescritaSubItemAuxilioIntegracao"))
                        VProduto.CodSubProdutosQtdeDescritaAuxilioIntegracao = mCstr(dtsql("CodSubProdutosQtdeDescritaAuxilioIntegracao"))

                        dtsql.Close()
                        MProduto = VProduto
                    End If
                End Using
            End If

            ' When nothing matched, this is a fresh instance with all defaults. Callers can
            ' recognise a miss by CODIGO or IDPRODUTO being 0.
            RetornaProduto = VProduto
        Catch ex As Exception
            ' Any failure, whether in opening, reading or inserting, reaches the caller as a plain
            ' Exception that carries only the original message.
            Throw New Exception(ex.Message)
        Finally
            ' Runs on both success and failure. It closes the connection that CMD holds now, which
            ' in the insert path is the replacement connection.
            If CMD.Connection.State <> ConnectionState.Closed Then
                CMD.Connection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Only NOME and PVENDA are taken from XPRODUTO; every other column gets a fixed value and the
    ''' store code comes from VCodLoja. Returns the Codigo that the database assigned, or 0 when the
    ''' new row could not be read back.
    ''' </summary>
    Public Function InsereProduto(XPRODUTO As ProdutoTaltatix) As Long
        Dim CMD As New SqlCommand
        Try
            ' Codigo is computed inside the same statement as one more than the highest existing
            ' Codigo: with 41 as the highest, the new row gets 42. On an empty Produto table Max
            ' yields NULL, so Codigo would be NULL. Scope_Identity returns the IdProduto of the
            ' row this statement inserted.
            CMD.CommandText = "Insert Into Produto(Codigo,Nome,Barra,Comissao,Computador,Computadoe,Cozinha,Cozinhe,Depart,Fidelizacao,Finalidade,Fiscal,Impresso,Impresse,Pvenda,Tipo,UsoImp1,UsoImp2,Maior,Codloja) Select Max(IsNull(Codigo,0)) + 1,@Nome,@Barra,@Comissao,@Computador,@Computadoe,@Cozinha,@Cozinhe,@Depart,@Fidelizacao,@Finalidade,@Fiscal,@Impresso,@Impresse,@Pvenda,@Tipo,@UsoImp1,@UsoImp2,@Maior,@Codloja From Produto; Select Scope_Identity()"
            CMD.Parameters.Clear()
            ' Names longer than 50 characters are cut to their first 50, as in RetornaProduto's
            ' insert.
            CMD.Parameters.Add("@Nome", SqlDbType.VarChar).Value = Mid(XPRODUTO.NOME, 1, 50)
            CMD.Parameters.Add("@Barra", SqlDbType.VarChar).Value = ""
            CMD.Parameters.Add("@Comissao", SqlDbType.VarChar).Value = "N"
            CMD.Parameters.Add("@Computador", SqlDbType.VarChar).Value = ""
            CMD.Parameters.Add("@Computadoe", SqlDbType.VarChar).Value = ""
            CMD.Parameters.Add("@Cozinha", SqlDbType.VarChar).Value = "N"
            CMD.Parameters.Add("@Cozinhe", SqlDbType.VarChar).Value = "N"
            CMD.Parameters.Add("@Depart", SqlDbType.VarChar).Value = ""
            CMD.Parameters.Add("@Fidelizacao", SqlDbType.Decimal).Value = 0
            ' 'Venda' differs from 'VENDA/PRODUÇAO', so products inserted here are not found by
            ' RetornaProduto's first-product query.
            CMD.Parameters.Add("@Finalidade", SqlDbType.VarChar).Value = "Venda"
            CMD.Parameters.Add("@Fiscal", SqlDbType.VarChar).Value = "F  "
            CMD.Parameters.Add("@Impresso", SqlDbType.VarChar).Value = "1"
            CMD.Parameters.Add("@Impresse", SqlDbType.VarChar).Value = "1"
            CMD.Parameters.Add("@Pvenda", SqlDbType.Decimal).Value = XPRODUTO.PVENDA
            CMD.Parameters.Add("@Tipo", SqlDbType.VarChar).Value = "Uni"
            CMD.Parameters.Add("@UsoImp1", SqlDbType.VarChar).Value = "P"
            CMD.Parameters.Add("@UsoImp2", SqlDbType.VarChar).Value = "P"
            CMD.Parameters.Add("@Maior", SqlDbType.VarChar).Value = "N"
            CMD.Parameters.Add("@Codloja", SqlDbType.Int).Value = VCodLoja
            ' The connection is created only after the parameters have been set.
            CMD.Connection = New SqlConnection(ConexaoTaltatix)
            CMD.Connection.Open()
            Dim CODIGONOVO As Long = 0
            ' The identity comes back as a numeric scalar and is converted to Long before the
            ' check below.
            Dim ID As Long = CLng(CMD.ExecuteScalar())
            If ID > 0 Then
                ' Codigo was generated by SQL rather than passed in, so it has to be read back by
                ' the new IdProduto on a fresh connection.
                CMD.CommandText = "Select Codigo from Produto Where IdProduto = " & ID
                CMD.Connection.Close()
                CMD.Connection = New SqlConnection(ConexaoTaltatix)
                CMD.Connection.Open()
                Using dtsql1 As SqlDataReader = CMD.ExecuteReader
                    If dtsql1.HasRows Then
                        dtsql1.Read()
                        ' Only the first row is read; IdProduto identifies one row, so at most one
                        ' is expected.
                        CODIGONOVO = CLng(dtsql1("Codigo"))
                    End If
                End Using
            End If
            ' Stays 0 when the identity was not positive or no row was found for it.
            InsereProduto = CODIGONOVO
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' Closes the read-back connection on success, or whichever connection was open when an
            ' error occurred.
            If CMD.Connection.State <> ConnectionState.Closed Then
                CMD.Connection.Close()
            End If
        End Try
    End Function

End Class
