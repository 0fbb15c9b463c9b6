' Sets up the main form at startup and handles shutdown and operator-protected actions. The load
' handler lays out the payment and product grids, fills the delivery list for today, loads the
' courier list, and reads a stored token from the Config table. Class-level fields hold tokens and
' login objects that other parts of the form share. Exiting asks for an operator password through
' FrmSenha, which leaves the typed value in XFrmSenha. Then, for each store flagged as open whose
' credentials are present, it sends a close request, clears the flag on a 2xx reply, and exits.
' Timer1 is paused while modal dialogs are open, and Timer2 is switched on only while an error box
' is shown.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Threading
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public TokenRappi As String = ""

    ''' <summary>
    ''' Bearer token for the store close request sent on exit; that request is skipped while this is
    ''' blank.
    ''' </summary>
    Public TokenAmericanas As String = ""

    Public XRetornoToken As New Goomer.RetornoToken

    Public EstabelecimentoVinculado As New UaiRango.VinculaEstabelecimento
    Public EstabelecimentoVinculado1 As New UaiRango.VinculaEstabelecimento

    Public XUaiRangoLogin As New UaiRango.Login

    Public XTokenIFoodMerchant As New IFoodMerchantAPI.Token

    Public PrimeiraRequisicaoZENVAFEN As Boolean = True
    Public PrimeiraRequisicaoZENVAFENPassivePing As Boolean = True

    Public XTokenMeuCardapio As New MeuCardapio.Token
    Public XTokenStoreAPI As New DeliveryDiretoNovo.Token
    Public XTokenAdminAPI As New DeliveryDiretoNovo.Token

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Any exception during load is shown as a message, and the remaining steps after the failing
    ''' one do not run.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Timer1 is started here only when IntegrarPedidos is set; its interval may still be
            ' changed further down in this handler.
            If IntegrarPedidos Then
                Timer1.Enabled = True
            End If
            DataGridView1.Rows.Clear()

            DataGridPgto.Columns.Clear()
            ' Setting ColumnCount after clearing creates three unbound text columns, which are
            ' then addressed by index 0 to 2.
            DataGridPgto.ColumnCount = 3

            DataGridPgto.Columns(0).Name = "Tipo"
            DataGridPgto.Columns(1).Name = "Descrição"
            DataGridPgto.Columns(2).Name = "Valor"

            DataGridPgto.Columns(0).Width = 30
            DataGridPgto.Columns(1).Width = 135
            DataGridPgto.Columns(2).Width = 80

            DataGridPgto.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            DataGridPgto.Columns(0).ReadOnly = True
            DataGridPgto.Columns(1).ReadOnly = True
            DataGridPgto.Columns(2).ReadOnly = True

            DataGridPgto.Rows.Clear()

            DataGridProd.Columns.Clear()
            ' Twelve columns are created, but only indexes 0 to 6 get a name, width, read-only
            ' flag and, for 2 to 4, right alignment; the remaining five keep the grid defaults.
            DataGridProd.ColumnCount = 12

            Me.DataGridProd.Columns(0).Name = "Codigo"
            Me.DataGridProd.Columns(1).Name = "Descrição"
            Me.DataGridProd.Columns(2).Name = "Qtdade"
            Me.DataGridProd.Columns(3).Name = "Unitario"
            Me.DataGridProd.Columns(4).Name = "Total"
            Me.DataGridProd.Columns(5).Name = "Observação"
            Me.DataGridProd.Columns(6).Name = "Divergencias"

            Me.DataGridProd.Columns(0).Width = 80
            Me.DataGridProd.Columns(1).Width = 170
            Me.DataGridProd.Columns(2).Width = 60
            Me.DataGridProd.Columns(3).Width = 60
            Me.DataGridProd.Columns(4).Width = 80
            Me.DataGridProd.Columns(5).Width = 100
            Me.DataGridProd.Columns(6).Width = 350

            DataGridProd.Columns(0).ReadOnly = True
            DataGridProd.Columns(1).ReadOnly = True
            DataGridProd.Columns(2).ReadOnly = True
            DataGridProd.Columns(3).ReadOnly = True
            DataGridProd.Columns(4).ReadOnly = True
            DataGridProd.Columns(5).ReadOnly = True
            DataGridProd.Columns(6).ReadOnly = True

            DataGridProd.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataGridProd.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            DataGridProd.Rows.Clear()

            HoraNeemo.Text = "00:00:00"

            ' Both ends of the search range are today's short date, so the first list covers only
            ' today. The text-box filters are reduced by the helper functions, with underscores
            ' removed, before being passed.
            Dim dData As String = Now.ToShortDateString()
            Dim dData2 As String = Now.ToShortDateString()

            BuscaListaEntregas(dData, dData2, mCint(RetornaSomenteNumero(TxNumeroEntrega.Text), 0), RetornaLetrasNumeroCaracteres(TxIdDelivery.Text).Replace("_", ""), RetornaLetrasNumeroCaracteres(TxNome.Text).Replace("_", ""))

            ' Selecting the first cell of the last row scrolls the grid to the newest entry. The
            ' guard is needed because an empty grid has no row to select.
            If Me.DataGridView1.Rows.Count > 0 Then
                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                Me.Refresh()
            End If

            BuscaTempoPooling()

            ' When all four credential values are filled, the polling interval is forced to 25000
            ' ms, replacing whatever interval was in place after BuscaTempoPooling. And evaluates
            ' every operand, so none of these strings may be Nothing.
            If VIFoodApiUserName.Trim.Length > 0 And VIFoodApiPassWord.Trim.Length > 0 And VIFoodApiUserName2.Trim.Length > 0 And VIFoodApiPassWord2.Trim.Length > 0 Then
                Timer1.Interval = 25000
            End If

            CarregaEntregadores()

            CarregaDadosTokenIFoodMerchant()

            ' A non-empty result from CarregaCPU is appended to the window title between arrows;
            ' an empty one leaves the title unchanged.
            Dim PCPU As String = CarregaCPU()
            If PCPU.Length > 0 Then Me.Text &= " -> " & PCPU & " <-"
        Catch ex As Exception
            ' Timer2 is on only while the message box is open, because MsgBox blocks until it is
            ' dismissed.
            Timer2.Enabled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
        End Try
    End Sub


    ''' <summary>
    ''' Reads the first Config row and copies the access token, expiry and refresh token into
    ''' XTokenIFoodMerchant, but only when both tokens are non-blank; otherwise the object keeps its
    ''' previous values. The access token is stored trimmed and the refresh token as read. Any
    ''' exception shows one generic message, and Finally closes the connection.
    ''' </summary>
    Public Function CarregaDadosTokenIFoodMerchant()
        Dim Cmdl As New SqlClient.SqlCommand
        Try

            Cmdl.CommandText = "Select AccessTokenIFoodMerchant,DataExpiracaoTokenIFoodMerchant,RefreshTokenIFoodMerchant From Config"
            Cmdl.Connection = New SqlConnection(ConexaoTaltatix)
            Cmdl.Connection.Open()
            Using RsConfig As SqlClient.SqlDataReader = Cmdl.ExecuteReader
                If RsConfig.HasRows Then
                    RsConfig.Read()
                    If mCstr(RsConfig.Item("AccessTokenIFoodMerchant")).Trim.Length > 0 And
                        mCstr(RsConfig.Item("RefreshTokenIFoodMerchant")).Trim.Length > 0 Then

                        XTokenIFoodMerchant.accessToken = mCstr(RsConfig.Item("AccessTokenIFoodMerchant")).Trim
                        XTokenIFoodMerchant.DataExpiracao = RsConfig.Item("DataExpiracaoTokenIFoodMerchant")
                        XTokenIFoodMerchant.refreshToken = mCstr(RsConfig.Item("RefreshTokenIFoodMerchant"))

                    End If

                End If
            End Using

        Catch ex As Exception
            MsgBox("Erro Nos Dados Da Integração IFood", MsgBoxStyle.Critical)
        Finally
            Cmdl.Connection.Close()
        End Try

    End Function

    ''' <summary>
    ''' Refills ComboEntregador with the employees returned for the role "Entregador". Each item is
    ''' built as the code passed through ColocaEspaco with width 5, then " - ", then the name. A
    ''' Nothing result leaves the combo empty.
    ''' </summary>
    Public Function CarregaEntregadores()

        ComboEntregador.Items.Clear()

        Dim VendasTemp As New Vendas
        Dim Retorno As List(Of Vendas) = VendasTemp.RetornaFuncionarios("Entregador")

        If Retorno IsNot Nothing Then
            For Each row In Retorno
                ComboEntregador.Items.Add(ColocaEspaco(row.Codigo.ToString.Trim, 5) & " - " & row.Nome)
            Next
        End If

    End Function


    ''' <summary>
    ''' Timer1 is stopped while the config dialog is open and is switched on again afterwards, even
    ''' if it was off before the click.
    ''' </summary>
    Private Sub PastasToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PastasToolStripMenuItem.Click
        Timer1.Enabled = False

        Dim Busca As New FrmConfigIFood
        Busca.ShowDialog(Me)

        Timer1.Enabled = True

    End Sub


    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Nothing below runs unless the password check passes; on failure, FinalizaAplicacao has
        ' already restarted Timer1.
        If FinalizaAplicacao() Then

            If VLojaDeliveryMuchAberta = True Then
                If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then

                    ' The security protocol is set process-wide before the HTTPS token request.
                    ServicePointManager.SecurityProtocol = DirectCast(3072, SecurityProtocolType)

                    Dim ClientApi As New RestSharp.RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                    Dim Req As New RestRequest(Method.POST)

                    Dim JsonToken As New DeliveryMuch.Jsontoken

                    JsonToken.grant_type = "password"
                    JsonToken.client_id = VDeliveryMuchClientID.Trim
                    ' The client secret also has CRLF pairs removed, besides trimming, before it
                    ' goes into the password-grant body.
                    JsonToken.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbCrLf, "")
                    JsonToken.username = VDeliveryMuchUserName.Trim
                    JsonToken.password = VDeliveryMuchPassword.Trim
                    JsonToken.scope = "offline_access"

                    ' The serialized token object is sent as the raw request body.
                    Req.AddParameter("application/json", Newtonsoft.Json.JsonConvert.SerializeObject(JsonToken), ParameterType.RequestBody)

                    Dim BuscaResposta = ClientApi.Execute(Req)

                    Dim JsonRet = New DeliveryMuch.token

                    ' Only 200 or 201 count as a successful token reply; any other status skips
                    ' the offline call without a message.
                    If BuscaResposta.StatusCode = HttpStatusCode.OK Or BuscaResposta.StatusCode = HttpStatusCode.Created Then

                        JsonRet = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DeliveryMuch.token)(BuscaResposta.Content)

                        If JsonRet IsNot Nothing Then
                            If JsonRet.access_token.Length > 0 Then

                                Dim Serializer = New JWT.Serializers.JsonNetSerializer()
                                Dim Provider = New JWT.UtcDateTimeProvider()
                                Dim Validator = New JWT.JwtValidator(Serializer, Provider)
                                Dim UrlEncoder = New JWT.JwtBase64UrlEncoder()
                                Dim Algorithm As JWT.Algorithms.IJwtAlgorithm = New JWT.Algorithms.HMACSHA256Algorithm()
                                Dim Decoder = New JWT.JwtDecoder(Serializer, Validator, UrlEncoder, Algorithm)

                                ' The token payload is decoded, and the namespaced claim key is
                                ' renamed to "user" so that it maps onto the user property of
                                ' user_claims. The first company id in that claim then forms the
                                ' offline URL.
                                Dim TokenInfo As DeliveryMuch.user_claims = Newtonsoft.Json.JsonConvert.DeserializeObject(Of DeliveryMuch.user_claims)(Decoder.Decode(JsonRet.access_token).Replace("https://deliverymuch.com.br/user_claims", "user"))

                                If TokenInfo IsNot Nothing Then
                                    If TokenInfo.user IsNot Nothing Then
                                        If TokenInfo.user.companies IsNot Nothing Then
                                            If TokenInfo.user.companies.Count > 0 Then

                                                Dim ClientApiPedido As New RestSharp.RestClient("https://api.deliverymuch.com.br/companies/" & TokenInfo.user.companies(0).ToString.Trim & "/offline")
                                                Dim ReqGet As New RestRequest(Method.PATCH)

                                                ReqGet.AddHeader("Authorization", "Bearer " & JsonRet.access_token)

                                                Dim BuscaRespostaStatus = ClientApiPedido.Execute(ReqGet)

                                                ' Any status from 200 to 205 clears the open flag;
                                                ' any other reply leaves it true. The flag is
                                                ' changed only in memory before the application
                                                ' exits.
                                                If (BuscaRespostaStatus.StatusCode >= 200 And BuscaRespostaStatus.StatusCode <= 205) Then
                                                    VLojaDeliveryMuchAberta = False
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            End If


                        End If

                    End If

                End If

            End If

            If VLojaAiqFomeAberta = True Then
                ' Each AndAlso stops at the first Nothing, so a missing VToken or data object
                ' simply skips this store.
                If VToken IsNot Nothing AndAlso VToken.data IsNot Nothing AndAlso mCstr(VToken.data.access_token).Trim.Length > 0 Then
                    Dim ClientApiPedido As New RestSharp.RestClient

                    ' The production endpoint is used only when ComboBox2 shows exactly
                    ' "Produçao"; any other text selects the sandbox.
                    If ComboBox2.Text = "Produçao" Then
                        ClientApiPedido = New RestSharp.RestClient("https://purple-box.aiqfome.com/alfredo/store/close")
                    Else
                        ClientApiPedido = New RestSharp.RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store/close")
                    End If

                    Dim ReqGet As New RestRequest(Method.POST)

                    ReqGet.AddHeader("Authorization", "Bearer " & VToken.data.access_token)
                    ReqGet.AddHeader("Content-Type", "application/json")
                    ReqGet.AddHeader("Accept", "application/json")
                    ReqGet.AddHeader("Aiq-User-Agent", "integrador (suporte@integrador.example)")

                    Dim storeId As New AiqFome.storeId
                    ' The store id is serialized as a JSON object with the single field store_id
                    ' and sent as the request body.
                    storeId.store_id = VIdLojaAiqFome

                    ReqGet.AddParameter("application/x-www-form-urlencoded", Newtonsoft.Json.JsonConvert.SerializeObject(storeId), ParameterType.RequestBody)

                    Dim BuscaRespostaStatus = ClientApiPedido.Execute(ReqGet)

                    If (BuscaRespostaStatus.StatusCode >= 200 And BuscaRespostaStatus.StatusCode <= 205) Then
                        VLojaAiqFomeAberta = False
                    End If


                End If
            End If

            If VLojaAmericanasAberta = True Then
                If TokenAmericanas.Trim.Length > 0 Then

                    Dim ClientApiPedido As RestSharp.RestClient
                    ' This repeats the process-wide protocol setting, because the earlier branch
                    ' may not have run.
                    ServicePointManager.SecurityProtocol = DirectCast(3072, SecurityProtocolType)

                    If ComboBox2.Text = "Produçao" Then
                        ' The store path uses VStore_Id1_Americanas, and the host is chosen by the
                        ' same ComboBox2 text test as above.
                        ClientApiPedido = New RestSharp.RestClient("https://merchant.api.packk.com.br/api/v2/stores/" & VStore_Id1_Americanas & "/close")
                    Else
                        ClientApiPedido = New RestSharp.RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" & VStore_Id1_Americanas & "/close")
                    End If

                    Dim ReqGet As New RestRequest(Method.PUT)

                    ReqGet.AddHeader("Accept", "application/json")
                    ReqGet.AddHeader("Authorization", "Bearer " & TokenAmericanas)

                    Dim BuscaRespostaStatus = ClientApiPedido.Execute(ReqGet)

                    If (BuscaRespostaStatus.StatusCode >= 200 And BuscaRespostaStatus.StatusCode <= 205) Then
                        ' A 2xx reply whose body is exactly "[]" leaves VLojaAmericanasAberta
                        ' true; any other 2xx body clears it.
                        If BuscaRespostaStatus.Content <> "[]" Then
                            VLojaAmericanasAberta = False
                        End If
                    End If

                End If
            End If

            Me.Finalize()

            ' Application.Exit closes all forms and ends the message loop. It runs whether or not
            ' any of the close requests above succeeded.
            Application.Exit()

        End If

    End Sub

    ''' <summary>
    ''' Pauses Timer1, opens FrmSenha modally, and checks the value it left in XFrmSenha with the
    ''' first permission flag set. It returns True only for an accepted password and leaves Timer1
    ''' off for the shutdown path. A blank entry, or a rejected password (after a message), restarts
    ''' Timer1 and returns False.
    ''' </summary>
    Public Function FinalizaAplicacao() As Boolean
        Timer1.Enabled = False

        ' XFrmSenha is cleared first so that a value left by an earlier prompt cannot pass the
        ' check when the dialog closes without input.
        XFrmSenha = ""
        Dim BuscaSenha As New FrmSenha
        BuscaSenha.Timer1.Enabled = True
        BuscaSenha.ShowDialog()

        If XFrmSenha.Trim.Length > 0 Then
            If ValidaSenhaOperador(XFrmSenha, True, False, False) = True Then
                Return True
            Else
                Timer2.Enabled = True
                MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                Timer2.Enabled = False
            End If
        End If

        Timer1.Enabled = True
        Return False

    End Function

    ''' <summary>
    ''' Uses the same prompt as FinalizaAplicacao but checks the second permission flag instead. Any
    ''' exception shows its message and returns False. Finally restarts Timer1 on every path,
    ''' including success.
    ''' </summary>
    Public Function AutorizaVendaFiado() As Boolean
        Timer1.Enabled = False

        Try

            XFrmSenha = ""
            Dim BuscaSenha As New FrmSenha
            BuscaSenha.Timer1.Enabled = True
            BuscaSenha.ShowDialog()

            If XFrmSenha.Trim.Length > 0 Then
                If ValidaSenhaOperador(XFrmSenha, False, True, False) = True Then
                    Return True
                Else
                    Timer2.Enabled = True
                    MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                    Timer2.Enabled = False
                End If
            End If

            Return False

        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
            Return False
        Finally
            Timer1.Enabled = True
        End Try

    End Function

    ''' <summary>
    ''' Toggles between states by the button caption. Switching to "Iniciar" needs an accepted
    ''' password and enables DataNeemo and HoraNeemo; switching back to "Parar" needs no password
    ''' and disables them.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Timer1.Enabled = False
        Try


            If Button1.Text = "Parar" Then

                XFrmSenha = ""
                Dim BuscaSenha As New FrmSenha
                BuscaSenha.Timer1.Enabled = True
                BuscaSenha.ShowDialog()

                ' A blank password closes the prompt without any message and leaves the caption
                ' and controls as they were.
                If XFrmSenha.Trim.Length > 0 Then
                    If ValidaSenhaOperador(XFrmSenha, True, False, False) = True Then
                        Button1.Text = "Iniciar"
                        DataNeemo.Enabled = True
                        HoraNeemo.Enabled = True
                    Else
                        Timer2.Enabled = True
                        MsgBox("Operador/Senha Sem Permissão Para Esta Operação")
                        Timer2.Enabled = False
                    End If
                End If
            Else
                Button1.Text = "Parar"
                DataNeemo.Enabled = False
                HoraNeemo.Enabled = False
            End If

        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Timer2.Enabled = False
        Finally
            ' Timer1 is restarted whichever branch ran, including after an exception.
            Timer1.Enabled = True
        End Try
    End Sub

End Class
