' Holds the integration program's shared state and three helpers. The shared state covers database
' connection strings, per-channel credentials and tokens, store and operator data, and behaviour
' flags. PegaServidorUdl reads a server name from TALTATIX.UDL beside the executable and rewrites
' the two local connection strings, so it has to run before code that opens ConexaoTaltatix or
' ConexaoPreVenda. InsereLogOperacional writes an audit row through ConexaoTaltatix and takes the
' store code from the Config table. ProcuraSequenciaJaInseridaNoPedido tests whether a sequence is
' already in a list, ignoring surrounding spaces.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Imports System.Management

Partial Module Module1
    ''' <summary>
    ''' These defaults point at the local server. PegaServidorUdl replaces this string and
    ''' ConexaoPreVenda when it finds a non-empty Data Source; ConexaoSmallOffice is not touched by
    ''' it.
    ''' </summary>
    Public ConexaoTaltatix As String = "server=(LOCAL); user id=SA; password=<senha>; database=taltatix2005"
    Public ConexaoPreVenda As String = "server=(LOCAL); user id=SA; password=<senha>; database=PreVendaConfianca"
    Public ConexaoSmallOffice As String = "server=servidor.example; user id=SA; password=<senha>; database=SmallOffice"
    Public VTokenPedZap As String = ""
    Public VCINNDIChave As String = ""
    Public LetrasDeDeliveryNaLinhaDoExecutavel As String = ""
    ''' <summary>
    ''' Created empty at module load and shared by every caller, so entries added anywhere stay for
    ''' the life of the process.
    ''' </summary>
    Public VTabCodLojasComMaisDeUmaLojaIFoodMerchant As New List(Of IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant)
    Public NumVmx As String = ""
    Public Vmx As Boolean = False
    Public VPrazoMinutosEntregaAposExpedicaoIntegracao As Integer
    Public VTokenPediZap As String = ""
    Public VURLPediZap As String = ""
    Public VTokenPediZap1 As String = ""
    Public VURLPediZap1 As String = ""
    Public VRappiClienteId As String = ""
    Public VRappiClientSecret As String = ""
    Public VRappiAudience As String = ""
    Public VRappiStoreID As String = ""
    Public VTokenFoodyDelivery As String = ""
    Public VFoodDeliveryEnviarEntregaAposExpedicao As Boolean = False
    Public VPedeAgoraUserName As String = ""
    Public VPedeAgoraPassWord As String = ""
    Public VClientIDAiqFome As String = ""
    Public VClientSecretAiqFome As String = ""
    Public VUserNameAiqFome As String = ""
    Public VPassWordAiqFome As String = ""
    Public VIdLojaAiqFome As String = ""
    Public VUserName1AiqFome As String = ""
    Public VPassWord1AiqFome As String = ""
    Public VIdLoja1AiqFome As String = ""
    ''' <summary>
    ''' Both token objects are created when the module loads, so they are not Nothing unless code
    ''' reassigns them.
    ''' </summary>
    Public VToken As New AiqFome.TokenResposta
    Public VToken1 As New AiqFome.TokenResposta
    Public VSenhaMelrelio As String
    Public VProdImpComissaoNoCF As Integer
    Public VDeliveryMuchClientID As String = ""
    Public VDeliveryMuchClientSecret As String = ""
    Public VDeliveryMuchUserName As String = ""
    Public VDeliveryMuchPassword As String = ""
    Public VByFoodClienteId As String = ""
    Public VByFoodClientSecret As String = ""
    Public VByFoodUserName As String = ""
    Public VByFoodPassword As String = ""
    Public VVersaoAPIIFood As String = ""
    Public VIfoodPastaPedPendente As String = ""
    Public VIFoodPastaPedImportadoSucesso As String = ""
    Public VIFoodPastaPedImportadoErro As String = ""
    Public AprovacaoAutomaticaIntegracao As Boolean = False
    Public RejeicaoAutomaticaIntegracao As Boolean = False
    Public VMacAddress As String = ""
    Public VIFoodFormatoArquivo As String = ""
    Public VIFoodApiUserName As String = ""
    Public VIFoodApiPassWord As String = ""
    Public VIFoodApiUserName2 As String = ""
    Public VIFoodApiPassWord2 As String = ""
    Public VClientIdIFoodMerchant As String = ""
    Public VClientSecretIFoodMerchant As String = ""
    Public VIdLoja1IFoodMerchant As String = ""
    Public VIdLoja2IFoodMerchant As String = ""
    Public VIdLoja3IFoodMerchant As String = ""
    Public VIdLoja4IFoodMerchant As String = ""
    Public VCodigoAutorizacaoIFoodMerchant As String = ""
    Public VUsercodeIFoodMerchant As String = ""
    Public VAuthorizationCodeVerifierIFoodMerchant As String = ""
    Public VRefreshTokenIFoodMerchant As String = ""
    '-----------------------ANOTA AI
    Public VAnotaAiIdEstabelecimento As String = ""
    Public VAnotaAiToken As String = ""
    Public VAnotaAiIdExternoRestaurante As String = ""
    Public VCCMToken As String = ""
    Public VCodigoFilialZENVAFEN As String = ""
    Public VClient_Id_Americanas As String = ""
    Public VClient_Secret_Americanas As String = ""
    Public VStore_Id1_Americanas As String = ""
    Public Vclient_idMeuCardapio As String = ""
    Public Vclient_secretMeuCardapio As String = ""
    Public VUrlMeuCardapio As String = ""
    ''' <summary>
    ''' Starts at 0 until assigned.
    ''' </summary>
    Public VNumeroUltimoPedidoMeuCardapio As Integer = 0
    Public VGloriaFoodAuthorization As String = ""
    Public VNeemoToken As String = ""
    Public VNeemoToken1 As String = ""
    Public VNeemoToken2 As String = ""

    Public VNotificarNeemoExpedicaoAppLogistica As Boolean = False
    Public VNotificarIFoodMerchantExpedicaoAppLogistica As Boolean = False
    Public VMelrelio As String = ""
    Public VIdLojaMelrelio As String = ""
    Public VMelrelioPainelControle As String = ""
    Public VEmailMelrelio As String = ""
    Public VMelrelioNetwork As String = ""
    ''' <summary>
    ''' The initial, final and current numbers form a range, but nothing here keeps the current
    ''' number between the other two.
    ''' </summary>
    Public VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega As Integer
    Public VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega As Integer
    Public VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega As Integer
    Public VEmailLoginWabiz As String = ""
    Public VSenhaLoginWabiz As String = ""
    Public VEmailLoginWabiz2 As String = ""
    Public VSenhaLoginWabiz2 As String = ""
    Public VOiMenuToken As String = ""
    Public VOiMenuIPPorta As String = ""
    Public VUtilizaOiMenuNaMesa As Boolean = False
    Public VTagJsonIdentificaMesaOuComanda As String = ""
    Public VStoreIdGoomer As String = ""
    Public VClientSecretGoomer As String = ""
    Public VClientIdGoomer As String = ""
    Public VClientTokenJimiRobo As String = ""
    Public VIpPortaJimiRobo As String = ""
    Public VLoginDeliveryDireto As String = ""
    Public VSenhaDeliveryDireto As String = ""
    Public VIdFrnDeliveryDireto As String = ""
    Public VClientIdDeliveryDireto As String = ""
    Public VClientSecretDeliveryDireto As String = ""
    Public VXDeliveryDiretoID As String = ""
    Public VIdPedidoDeliveryDireto As Integer = 0
    Public XFrmSenha As String = ""
    Public VTokenValvonex As String = ""
    Public VTokenCardapioWeb As String
    Public VTokenUaiRango As String = ""
    Public VTokenEstabelecimentoUaiRango As String = ""
    Public VIdEstabelecimentoUaiRango As String = ""
    Public VTokenEstabelecimento1UaiRango As String = ""
    Public VIdEstabelecimento1UaiRango As String = ""
    Public VEstabelecimentoVinculadoUaiRango As Boolean = False
    Public VEstabelecimentoVinculado1UaiRango As Boolean = False
    Public VTokenByFood As String = ""
    Public VTokenPedeAgora As String = ""
    Public Vclient_id_UberEats As String = ""
    Public Vclient_secret_UberEats As String = ""
    Public Vid_loja_UberEats As String = ""
    Public Vid_loja_UberEats2 As String = ""
    Public DataPedidoMelrelio As String = ""
    Public Operador As String = ""
    Public VCodLoja As Integer = 0
    Public NomeOperador As String = ""
    Public CaminhoImpressora As String = ""
    Public NumeroImpressoraParaImpressaoComandoEntrega As String = ""
    ''' <summary>
    ''' Defaults to True, so orders are integrated unless something turns this off.
    ''' </summary>
    Public IntegrarPedidos As Boolean = True
    Public RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine As Boolean = False
    Public AgruparItensIntegracaoMesmoCodigoValorObsDescritivo As Boolean = False
    Public FonteDeIntegracao As String = ""
    Public CNPJ As String = ""
    Public NOMEEMPRESA As String = ""
    Public ENDERECOEMPRESA As String = ""
    Public UFEMPRESA As String = ""
    Public CIDADEEMPRESA As String = ""
    Public TELEFONEEMPRESA As String = ""
    Public DataInicial As String = ""
    Public DataConfig As String = ""
    Public VErroDesc As String = ""
    Public VMaquina As String = ""
    ''' <summary>
    ''' Defaults to True until changed.
    ''' </summary>
    Public RequisitarMacServidor As Boolean = True
    Public VLojaDeliveryMuchAberta As Boolean = False
    Public VLojaAiqFomeAberta As Boolean = False
    Public VLojaAmericanasAberta As Boolean = False
    Public VLojaAiqFome1Aberta As Boolean = False
    Public UtilizaUaiRango As Boolean = False
    Public UtilizaOimenu As Boolean = False
    Public XRGoogleChrome As Boolean = False
    Public XRMozilla As Boolean = False
    Public XRMicrosoftEdge As Boolean = False
    Public MensagemRespostaNegociacao As String = ""
    Public VTransferenciaAutomaticaEntregaParaMesaCartao As String = ""
    Public AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao As String = ""
    Public RejeicaoAutomaticaDaPlataformaNegociacao As String = ""
    ''' <summary>
    ''' Holds DateTime.MinValue until first assigned.
    ''' </summary>
    Public VDataHoraUltimaProcuraPedidosCardapioWeb As DateTime
    ''' <summary>
    ''' Nothing until a response is stored.
    ''' </summary>
    Public XRespostaDaNegociacao As IFoodMerchantAPI.RetornoProposta
    ''' <summary>
    ''' Returns the server taken from the first PROVIDER line of the UDL file. A missing file shows
    ''' a message and End stops the whole process. A PROVIDER line with no "Data Source" part shows
    ''' the incomplete-file message and also ends the process.
    ''' </summary>
    Public Function PegaServidorUdl() As String
        Dim linha As String = ""
        Dim Leitor As StreamReader
        ' If the file has no PROVIDER line, "server" is returned and the connection strings become
        ' "server=server; ...".
        Dim ServidorUdl As String = "server"
        If Not File.Exists(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) + "\TALTATIX.UDL") Then
            MsgBox("Arquivo Taltatix.udl não encontrado.")
            End
        Else
            Leitor = New StreamReader(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) + "\TALTATIX.UDL")
            linha = Leitor.ReadLine
            ' In VB a string compared with Nothing is compared with the empty string, so reading
            ' stops at end of file or at the first blank line.
            While linha <> Nothing
                ' UCase makes the PROVIDER test match in any letter case.
                If InStr(UCase(linha), "PROVIDER") > 0 Then
                    Dim separa As String()
                    separa = Split(linha, ";")
                    Dim x As Integer = 1
                    Do
                        For index = 0 To UBound(separa)
                            If InStr(separa(index), "Data Source") > 0 Then
                                ' Takes everything after the first "=" and trims it. For example,
                                ' "Data Source=SRV01 " gives "SRV01".
                                ServidorUdl = Trim(Mid(separa(index), InStr(1, separa(index), "=") + 1))
                                ' Leaves the read loop at the first match, so later Data Source
                                ' entries are ignored. The reader is still closed below.
                                Exit While
                            End If
                        Next
                        If x >= 3 Then
                            Exit While
                        End If
                        ' This is reached only after no part of the PROVIDER line held "Data
                        ' Source".
                        MsgBox("Arquivo Taltatix.udl Incompleto")
                        End
                    Loop
                End If
                linha = Leitor.ReadLine
            End While
            Leitor.Close()
        End If
        ' An empty value such as "Data Source=" trims to "", so the default connection strings are
        ' kept.
        If ServidorUdl.Length > 0 Then
            ConexaoTaltatix = "server=" & ServidorUdl & "; user id=SA; password=<senha>; database=taltatix2005"
            ConexaoPreVenda = "server=" & ServidorUdl & "; user id=SA; password=<senha>; database=PreVendaConfianca"
        End If
        Return ServidorUdl
    End Function
    ''' <summary>
    ''' Returns True when the insert reports affected rows. Any exception, including calling Trim on
    ''' a Nothing argument, is swallowed and gives False, so the caller gets no error detail.
    ''' </summary>
    Public Function InsereLogOperacional(Operador As String, Modulo As String, EntidExterna As String, EntidInterna As String, CodEntidade As Integer, Campo1 As String, ValCampo1Ant As String, valCampo1Dep As String, _
                                         Campo2 As String, ValCampo2Ant As String, valCampo2Dep As String, _
                                         Campo3 As String, ValCampo3Ant As String, valCampo3Dep As String, _
                                         Campo4 As String, ValCampo4Ant As String, valCampo4Dep As String, _
                                         Campo5 As String, ValCampo5Ant As String, valCampo5Dep As String, _
                                         Optional Descricao As String = "") As Boolean
        Dim ComandoSQLServer As New SqlCommand

        Try
            ' The INSERT...SELECT adds one row per row of Config, taking CODLOJA from it. An empty
            ' Config inserts nothing, and the call returns False. The date is the database
            ' server's GETDATE.
            ComandoSQLServer.CommandText = "SET DATEFORMAT DMY INSERT INTO LOGOPERACIONAL(Data,operador,Form,ENTIDADE,IDENTIDADE,tipo,DESCRICAOTEXTO,CODLOJA,DESCRICAO)" _
            & " SELECT GETDATE(),@Operador,@Modulo,@Entidade,@IdEntidade,'',@DescricaoTexto,Codloja,@Descricao From Config"
            ComandoSQLServer.Parameters.AddWithValue("@Operador", If(Operador, ""))
            ComandoSQLServer.Parameters.AddWithValue("@Modulo", If(Modulo, ""))
            ' Joins the entities as "Interna-Externa" when EntidInterna is not blank. For example,
            ' "PEDIDO" and "X" give "PEDIDO-X"; a blank EntidInterna gives just "X".
            ComandoSQLServer.Parameters.AddWithValue("@Entidade", CStr(IIf(EntidInterna.Trim.Length > 0, EntidInterna & "-" & EntidExterna, EntidExterna)))
            ComandoSQLServer.Parameters.AddWithValue("@IdEntidade", CStr(CodEntidade))
            ' Each of the five field groups is added only when its name, old value or new value is
            ' not blank, as "Campo=Ant | Dep - ". For example, Campo1 "Preco" with "10" and "12",
            ' and the rest blank, gives "Preco=10 | 12 - ". Single quotes are removed only from
            ' the old values. The fifth group uses " - " between its values and has no trailing
            ' separator. IIf evaluates both branches, so every argument is dereferenced.
            ComandoSQLServer.Parameters.AddWithValue("@DescricaoTexto", CStr(IIf((Campo1.Trim.Length > 0) Or (ValCampo1Ant.Trim.Length > 0) Or (valCampo1Dep.Trim.Length > 0), Campo1 & "=" & Replace(ValCampo1Ant, "'", "") & " | " & valCampo1Dep & " - ", "") & IIf((Campo2.Trim.Length > 0) Or (ValCampo2Ant.Trim.Length > 0) Or (valCampo2Dep.Trim.Length > 0), Campo2 & "=" & Replace(ValCampo2Ant, "'", "") & " | " & valCampo2Dep & " - ", "") & IIf((Campo3.Trim.Length > 0) Or (ValCampo3Ant.Trim.Length > 0) Or (valCampo3Dep.Trim.Length > 0), Campo3 & "=" & Replace(ValCampo3Ant, "'", "") & " | " & valCampo3Dep & " - ", "") & IIf((Campo4.Trim.Length > 0) Or (ValCampo4Ant.Trim.Length > 0) Or (valCampo4Dep.Trim.Length > 0), Campo4 & "=" & Replace(ValCampo4Ant, "'", "") & " | " & valCampo4Dep & " - ", "") & IIf((Campo5.Trim.Length > 0) Or (ValCampo5Ant.Trim.Length > 0) Or (valCampo5Dep.Trim.Length > 0), Campo5 & "=" & Replace(ValCampo5Ant, "'", "") & " - " & valCampo5Dep, "")))
            ' Mid keeps at most the first 500 characters of the trimmed description.
            ComandoSQLServer.Parameters.AddWithValue("@Descricao", If(Mid(mCstr(Descricao).Trim, 1, 500), ""))


            ' Each call opens its own connection; the Finally block closes it.
            ComandoSQLServer.Connection = New SqlConnection(ConexaoTaltatix)
            ComandoSQLServer.Connection.Open()
            ' ExecuteNonQuery returns a row count. Converted to Boolean, any non-zero count is
            ' True and zero is False.
            If ComandoSQLServer.ExecuteNonQuery Then
                InsereLogOperacional = True
            Else
                InsereLogOperacional = False
            End If
        Catch ex As Exception
            InsereLogOperacional = False

        Finally
            ' State 0 is ConnectionState.Closed, so only a connection that is not closed gets
            ' closed here.
            If ComandoSQLServer.Connection IsNot Nothing AndAlso ComandoSQLServer.Connection.State <> 0 Then
                ComandoSQLServer.Connection.Close()
            End If
        End Try

    End Function
    '------------------------------------------------------------------------------------------------
    Public Function ProcuraSequenciaJaInseridaNoPedido(ByVal SequenciaItens As List(Of String), ByVal Sequencia As String) As Boolean
        ' The list and the sequence are both compared after trimming, so " 3" matches "3". The
        ' search returns at the first match, and an empty list returns False.
        If SequenciaItens.Count > 0 Then
            For i As Integer = 0 To (SequenciaItens.Count - 1)
                If SequenciaItens.Item(i).Trim = Sequencia.Trim Then
                    Return True
                End If
            Next
        End If
        ' Reached only when no item matched.
        Return False
    End Function
    '--------------VARIAVEIS PEDIDOS DELIVERY------------------------------
End Module
