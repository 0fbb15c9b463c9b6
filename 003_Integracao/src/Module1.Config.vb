' Reads the Config table over a SqlConnection built from ConexaoTaltatix and copies the first
' row's columns into module-level variables of Module1, one variable per integration setting. Text
' columns pass through mCstr and numeric ones through mCint with 0 as its second argument. The one
' date column passes through mCdateTime, and yes/no columns become Boolean by comparing their text
' with "S". After the columns are copied, a fixed list of store code and store count pairs is
' appended to VTabCodLojasComMaisDeUmaLojaIFoodMerchant. Callers get the settings only through
' these shared variables, so PegaPastasConfig has to run before any code that reads them.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Net.Mail

Imports System.Management
Imports Newtonsoft.Json.Linq


Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Drawing.Drawing2D
Imports System.Reflection

Partial Module Module1

    ''' <summary>
    ''' Settings load only when Config has at least one row; on an empty table every variable keeps
    ''' the value it already had and no error is raised. The store list is never cleared here, so
    ''' each call appends the whole literal list again, and a second call leaves every pair in it
    ''' twice.
    ''' </summary>
    Public Function PegaPastasConfig()


        ' The command is declared before Try so the Finally block can reach its connection and
        ' close it.
        Dim cm As New SqlClient.SqlCommand

        Try
            ' Columns are fetched by name below, so every name used must exist in Config exactly
            ' as written. A missing column makes dr(...) throw into the Catch; variables assigned
            ' before that column keep their new values, while later ones stay unchanged.
            cm.CommandText = "Select * from Config"
            ' The connection belongs to this call alone: it is opened here, closed in Finally and
            ' never handed to another method.
            cm.Connection = New SqlConnection(ConexaoTaltatix)
            cm.Connection.Open()

            'Create a reader to hold la data
            Using dr As SqlDataReader = cm.ExecuteReader()


                ' HasRows guards the whole block, so with no rows neither an assignment nor a
                ' store list entry happens.
                If dr.HasRows = True Then

                    ' Only the first row is read and any further rows are ignored, so with several
                    ' rows the settings come from whichever row the server returns first for this
                    ' unordered select.
                    dr.Read()

                    VClientTokenJimiRobo = mCstr(dr("TokenJimiRobo"))
                    VIpPortaJimiRobo = mCstr(dr("IpPortaJimiRobo"))
                    VStoreIdGoomer = mCstr(dr("StoreIdGoomer"))
                    VClientSecretGoomer = mCstr(dr("ClientSecretGoomer"))
                    VClientIdGoomer = mCstr(dr("ClientIdGoomer"))

                    ' ProdImpComissaoNoCF is read as a number through mCint rather than as an "S"
                    ' flag.
                    VProdImpComissaoNoCF = mCint(dr("ProdImpComissaoNoCF"), 0)

                    'obter client id e client secret ambiente Americanas
                    VClient_Id_Americanas = mCstr(dr("Client_Id_Americanas"))
                    VClient_Secret_Americanas = mCstr(dr("Client_Secret_Americanas"))

                    'obter id da loja Americanas
                    VStore_Id1_Americanas = mCstr(dr("Store_Id1_Americanas"))

                    VCodigoAutorizacaoIFoodMerchant = mCstr(dr("CodigoAutorizacaoIFoodMerchant"))
                    VAuthorizationCodeVerifierIFoodMerchant = mCstr(dr("AuthorizationCodeVerifierIFoodMerchant"))
                    VRefreshTokenIFoodMerchant = mCstr(dr("RefreshTokenIFoodMerchant"))
                    VClientIdIFoodMerchant = mCstr(dr("ClientIdIFoodMerchant"))
                    VClientSecretIFoodMerchant = mCstr(dr("ClientSecretIFoodMerchant"))

                    VIdLoja1IFoodMerchant = mCstr(dr("IdLoja1IFoodMerchant"))
                    VIdLoja2IFoodMerchant = mCstr(dr("IdLoja2IFoodMerchant"))
                    VIdLoja3IFoodMerchant = mCstr(dr("IdLoja3IFoodMerchant"))
                    VIdLoja4IFoodMerchant = mCstr(dr("IdLoja4IFoodMerchant"))

                    VPedeAgoraUserName = mCstr(dr("PedeAgoraUserName"))
                    VPedeAgoraPassWord = mCstr(dr("PedeAgoraPassWord"))

                    VTokenFoodyDelivery = mCstr(dr("TokenFoodyDelivery"))

                    ' The flag is True only when the column text equals "S"; "N", empty text or
                    ' any other value gives False. IIf returns an Object, which is converted to
                    ' Boolean on assignment.
                    VFoodDeliveryEnviarEntregaAposExpedicao = IIf(mCstr(dr("FoodDeliveryEnviarEntregaAposExpedicao")) = "S", True, False)

                    VClientIDAiqFome = mCstr(dr("ClientIDAiqFome"))
                    VClientSecretAiqFome = mCstr(dr("ClientSecretAiqFome"))
                    VUserNameAiqFome = mCstr(dr("UserNameAiqFome"))
                    VPassWordAiqFome = mCstr(dr("PassWordAiqFome"))
                    VIdLojaAiqFome = mCstr(dr("IdLojaAiqFome"))

                    VUserName1AiqFome = mCstr(dr("UserName1AiqFome"))
                    VPassWord1AiqFome = mCstr(dr("PassWord1AiqFome"))
                    VIdLoja1AiqFome = mCstr(dr("IdLoja1AiqFome"))
                    VTokenPedZap = mCstr(dr("PedZapToken"))

                    ' VCINNDIChave is filled from the ELREBEXChave column; the variable and column
                    ' names differ, so trace this setting in the database by the column name.
                    VCINNDIChave = mCstr(dr("ELREBEXChave"))

                    VRappiClienteId = mCstr(dr("RappiClienteId"))
                    VRappiClientSecret = mCstr(dr("RappiClientSecret"))
                    VRappiAudience = mCstr(dr("RappiAudience"))
                    VRappiStoreID = mCstr(dr("RappiStoreID"))

                    ' The column name is AnotaAiIdEstabeleciment, without a final "o", and it must
                    ' match the Config column exactly or the read throws.
                    VAnotaAiIdEstabelecimento = mCstr(dr("AnotaAiIdEstabeleciment"))
                    VAnotaAiToken = mCstr(dr("AnotaAiToken"))

                    VAnotaAiIdExternoRestaurante = mCstr(dr("AnotaAiIdExternoRestaurante"))

                    ' VTokenPediZap and VURLPediZap come from Token2RS and URL2RS and are separate
                    ' from VTokenPedZap, which is read above from PedZapToken. The pair ending in
                    ' 1 below uses the Token2RS1 and URL2RS1 columns.
                    VTokenPediZap = mCstr(dr("Token2RS"))
                    VURLPediZap = mCstr(dr("URL2RS"))

                    VTokenPediZap1 = mCstr(dr("Token2RS1"))
                    VURLPediZap1 = mCstr(dr("URL2RS1"))

                    VDeliveryMuchClientID = mCstr(dr("DeliveryMuchClientID"))
                    VDeliveryMuchClientSecret = mCstr(dr("DeliveryMuchClientSecret"))
                    VDeliveryMuchUserName = mCstr(dr("DeliveryMuchUserName"))
                    VDeliveryMuchPassword = mCstr(dr("DeliveryMuchPassword"))

                    VByFoodClienteId = mCstr(dr("ByFoodClientID"))
                    VByFoodClientSecret = mCstr(dr("ByFoodClientSecret"))
                    VByFoodUserName = mCstr(dr("ByFoodUserName"))
                    VByFoodPassword = mCstr(dr("ByFoodPassword"))

                    VVersaoAPIIFood = mCstr(dr("VersaoAPIIFood"))

                    VIfoodPastaPedPendente = mCstr(dr("IfoodPastaPedPendente"))
                    VIFoodPastaPedImportadoSucesso = mCstr(dr("IFoodPastaPedImportadoSucesso"))
                    VIFoodPastaPedImportadoErro = mCstr(dr("IFoodPastaPedImportadoErro"))
                    VIFoodFormatoArquivo = mCstr(dr("IFoodFormatoArquivo"))

                    VIFoodApiUserName = mCstr(dr("IFoodApiUserName"))
                    VIFoodApiPassWord = mCstr(dr("IFoodApiPassWord"))

                    VIFoodApiUserName2 = mCstr(dr("IFoodApiUserName2"))
                    VIFoodApiPassWord2 = mCstr(dr("IFoodApiPassWord2"))

                    ' VCCMToken takes the ZENVAFENToken column and is paired with the branch code
                    ' in CodigoFilialZENVAFEN.
                    VCCMToken = mCstr(dr("ZENVAFENToken"))
                    VCodigoFilialZENVAFEN = mCstr(dr("CodigoFilialZENVAFEN"))

                    VNeemoToken = mCstr(dr("NeemoToken"))
                    VNeemoToken1 = mCstr(dr("NeemoToken1"))
                    VNeemoToken2 = mCstr(dr("NeemoToken2"))

                    ' Both notification flags follow the same "S" rule, so each platform is
                    ' switched on by its own column.
                    VNotificarNeemoExpedicaoAppLogistica = IIf(mCstr(dr("NotificarNeemoExpedicaoAppLogistica")) = "S", True, False)
                    VNotificarIFoodMerchantExpedicaoAppLogistica = IIf(mCstr(dr("NotificarIFoodMerchantExpedicaoAppLogistica")) = "S", True, False)

                    ' VMelrelio holds the MelrelioToken column, and VMelrelioPainelControle is read from
                    ' MelrelioPainelCliente.
                    VMelrelio = mCstr(dr("MelrelioToken"))
                    VIdLojaMelrelio = mCstr(dr("IdLojaMelrelio"))
                    VMelrelioPainelControle = mCstr(dr("MelrelioPainelCliente"))
                    VEmailMelrelio = mCstr(dr("MelrelioEmail"))
                    VSenhaMelrelio = mCstr(dr("MelrelioSenha"))
                    VMelrelioNetwork = mCstr(dr("MelrelioNetwork"))


                    VEmailLoginWabiz = mCstr(dr("EmailLoginWabiz"))
                    VSenhaLoginWabiz = mCstr(dr("SenhaLoginWabiz"))
                    VEmailLoginWabiz2 = mCstr(dr("EmailLoginWabiz2"))
                    VSenhaLoginWabiz2 = mCstr(dr("SenhaLoginWabiz2"))


                    VOiMenuToken = mCstr(dr("OiMenuToken"))
                    VOiMenuIPPorta = mCstr(dr("OiMenuIPPorta"))

                    ' This tag name is read from IndicadorMesaCartaoConsumoOiMenu whether or not
                    ' an OiMenu token is set.
                    VTagJsonIdentificaMesaOuComanda = mCstr(dr("IndicadorMesaCartaoConsumoOiMenu"))



                    ' UtilizaOiMenuNaMesa is read only when the token has non-blank text. With a
                    ' blank or whitespace-only token, VUtilizaOiMenuNaMesa is not assigned and
                    ' keeps its prior value, which may be left over from an earlier load.
                    If VOiMenuToken.Trim.Length > 0 Then
                        VUtilizaOiMenuNaMesa = IIf(mCstr(dr("UtilizaOiMenuNaMesa")) = "S", True, False)
                    End If

                    VLoginDeliveryDireto = mCstr(dr("LoginDeliveryDireto"))
                    VSenhaDeliveryDireto = mCstr(dr("SenhaDeliveryDireto"))
                    VIdFrnDeliveryDireto = mCstr(dr("IdFrnDeliveryDireto"))
                    VClientIdDeliveryDireto = mCstr(dr("ClientIdDeliveryDireto"))
                    VClientSecretDeliveryDireto = mCstr(dr("ClientSecretDeliveryDireto"))
                    VXDeliveryDiretoID = mCstr(dr("XDeliveryDiretoID"))
                    ' Among the DeliveryDireto settings, only IdPedidoDeliveryDireto is read as a
                    ' number; the rest are text.
                    VIdPedidoDeliveryDireto = mCint(dr("IdPedidoDeliveryDireto"), 0)


                    VTokenValvonex = mCstr(dr("ValvonexApiKey"))

                    'uairango
                    VTokenUaiRango = mCstr(dr("TokenUaiRango"))
                    VTokenEstabelecimentoUaiRango = mCstr(dr("TokenEstabelecimentoUaiRango"))
                    VIdEstabelecimentoUaiRango = mCstr(dr("IdEstabelecimentoUaiRango"))
                    VTokenEstabelecimento1UaiRango = mCstr(dr("TokenEstabelecimento1UaiRango"))
                    VIdEstabelecimento1UaiRango = mCstr(dr("IdEstabelecimento1UaiRango"))

                    'uber eats
                    Vclient_id_UberEats = mCstr(dr("client_id_UberEats"))
                    Vclient_secret_UberEats = mCstr(dr("client_secret_UberEats"))
                    Vid_loja_UberEats = mCstr(dr("id_loja_UberEats"))
                    Vid_loja_UberEats2 = mCstr(dr("id_loja_UberEats2"))

                    'gloriafood
                    VGloriaFoodAuthorization = mCstr(dr("AuthorizationGloriaFood"))


                    'meucardapio
                    Vclient_idMeuCardapio = mCstr(dr("client_idMeuCardapio"))
                    Vclient_secretMeuCardapio = mCstr(dr("client_secretMeuCardapio"))
                    VUrlMeuCardapio = mCstr(dr("UrlMeuCardapio"))
                    VNumeroUltimoPedidoMeuCardapio = mCint(dr("NumeroUltimoPedidoMeuCardapio"), 0)

                    ' A zero order counter is raised to 1: a stored 0 becomes 1, while a stored 57
                    ' stays 57 and a negative value is kept as it is.
                    If VNumeroUltimoPedidoMeuCardapio = 0 Then VNumeroUltimoPedidoMeuCardapio = 1

                    'mesa cartao após expedicao
                    VTransferenciaAutomaticaEntregaParaMesaCartao = mCstr(dr("TransferenciaAutomaticaEntregaParaMesaCartao"))
                    ' The start, end and current numbers of the table-card range are copied
                    ' exactly as stored, and no ordering between them is checked here.
                    VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega = mCint(dr("NumeroInicialMesaCartaoTransferenciaAutomaticaEntrega"), 0)
                    VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega = mCint(dr("NumeroFinalMesaCartaoTransferenciaAutomaticaEntrega"), 0)
                    VNumeroAtualMesaCartaoTransferenciaAutomaticaEntrega = mCint(dr("NumeroAtualMesaCartaoTransferenciaAutomaticaEntrega"), 0)

                    ' The deadline in minutes uses the same mCint conversion with 0 as its second
                    ' argument.
                    VPrazoMinutosEntregaAposExpedicaoIntegracao = mCint(dr("PrazoMinutosEntregaAposExpedicaoIntegracao"), 0)

                    'aceite e rejeicao automatica integracao
                    AprovacaoAutomaticaIntegracao = IIf(mCstr(dr("AprovacaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    RejeicaoAutomaticaIntegracao = IIf(mCstr(dr("RejeicaoAutomaticaIntegracaoIFoodAPI")) = "S", True, False)
                    ' The variable name mentions accepting and cancelling, while its column is
                    ' RequisitarSenhaParaCancelarPedidoIntegracao; it follows the usual "S" rule.
                    RequisitarSenhaFuncionarioParaAceitarCancelarPedidoDeliveryOnLine = IIf(mCstr(dr("RequisitarSenhaParaCancelarPedidoIntegracao")) = "S", True, False)

                    'agrupar itens com mesmo codigo, valor unitario, observacaoItem e descritivos adicionais
                    AgruparItensIntegracaoMesmoCodigoValorObsDescritivo = IIf(mCstr(dr("AgruparItensIntegracaoMesmoCodigoValorObsDescritivo")) = "S", True, False)

                    'aprovação e rejeição automatica Plataforma de Negociação
                    AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao = IIf(mCstr(dr("AprovacaoAutomaticaDaAcaoAutomaticaPlataformaNegociacao")) = "S", True, False)
                    ' Like the flags above, the Plataforma de Negociação approval and rejection
                    ' switches are True only for "S".
                    RejeicaoAutomaticaDaPlataformaNegociacao = IIf(mCstr(dr("RejeicaoAutomaticaDaPlataformaNegociacao")) = "S", True, False)

                    'cardapio web
                    VTokenCardapioWeb = mCstr(dr("TokenCardapioWeb"))
                    ' The last search time for CardapioWeb orders is converted with mCdateTime and
                    ' is only read here, never written back.
                    VDataHoraUltimaProcuraPedidosCardapioWeb = mCdateTime(dr("DataHoraUltimaProcuraPedidosCardapioWeb"))

                    'numero lojas liberadas IFoodMerchant
                    Dim NI As New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2327
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2367
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2204
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1529
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    ' This is one of two entries with a count of 4; the other is Codloja 2790.
                    NI.Codloja = 1
                    NI.NumeroLojas = 4
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 232
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1377
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2341
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 772
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 3024
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1829
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 3144
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    ' A count of 3 appears only here and for Codloja 3205.
                    NI.Codloja = 2714
                    NI.NumeroLojas = 3
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1321
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1913
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 3205
                    NI.NumeroLojas = 3
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2100
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 769
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 3296
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2790
                    NI.NumeroLojas = 4
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 2175
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    NI.Codloja = 1815
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)
                    '
                    NI = New IFoodMerchantAPI.CodLojasComMaisDeUmaLojaIFoodMerchant
                    ' This is the last literal entry. Another store is added by repeating the New,
                    ' Codloja, NumeroLojas and Add steps inside the HasRows block. Add does no
                    ' duplicate check, so a repeated Codloja would appear twice in the list.
                    NI.Codloja = 3374
                    NI.NumeroLojas = 2
                    VTabCodLojasComMaisDeUmaLojaIFoodMerchant.Add(NI)


                End If

            End Using

        Catch ex As Exception
            ' Any failure, from opening the connection to reading a missing column, is rethrown as
            ' a plain Exception that carries only the original message. Callers therefore cannot
            ' tell a SqlException from a conversion error by its type, and the original exception
            ' is not attached.
            Throw New Exception(ex.Message)
        Finally
            ' This runs on both success and failure, after the Using block has already disposed
            ' the reader, and it closes the connection only if it is not already closed.
            If cm.Connection.State <> ConnectionState.Closed Then cm.Connection.Close()
        End Try


    End Function

End Module
