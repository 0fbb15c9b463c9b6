' Cancels one delivery-platform order from the chosen row of DataGridView1 and mirrors that
' cancellation locally. CancelarEntrega picks a branch by matching NomeDelivery against fixed
' names. Most branches first obtain or check a credential, then send that platform's cancel or
' reject request using the order id from column 10. Only when the reply is accepted do they paint
' the row red, set its status cell, and write the change through an IFood object stamped with a
' one-character app code; many then also call Entrega.CancelaEntrega with the local delivery id
' from column 8. Credentials and cached tokens live in form-level fields that several branches
' read and some overwrite, such as XTokenIFoodMerchant, VTokenByFood, VTokenPedeAgora, the
' UaiRango establishment links and XRetornoToken.
Imports System.Net
Imports Newtonsoft.Json
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cancels the order in row Indice of DataGridView1 on the platform named by NomeDelivery.
    ''' Returns True only when that platform accepted the cancellation; Melrelio and DeliveryDireto are
    ''' the exception and always return True. An unknown name, a blank credential or a reply outside
    ''' 200–205 returns False. Cells read from the row: 2 is the status text, 3 and 8 are local ids,
    ''' 5 selects the UaiRango account, 10 is the platform order id and 12 is the iFood code.
    ''' CodigoMotivo is used only by the iFood branch. AtualizarRegIFood is honoured only by the
    ''' iFood, Neemo, Wabiz, UberEats, Delivery Much, ByFood and PedeAgora branches; every other
    ''' branch always updates the grid and the record.
    ''' </summary>
    Public Function CancelarEntrega(ByVal Indice As Integer, ByVal XMotivo As String, ByVal NomeDelivery As String, Optional ByVal AtualizarRegIFood As Boolean = True, Optional ByVal CancelarRegEntrega As Boolean = True, Optional ByVal CodigoMotivo As String = "") As Boolean
        ' Any exception in the body is caught and the function returns MRetorno as it stood, False
        ' unless a branch had already confirmed the cancellation. Examples are an out-of-range
        ' Indice, a cell whose Value is Nothing, or a reply that is not valid JSON. Anything already
        ' done before the throw, such as the grid colour or a stored record, is left as it is.
        Dim MRetorno As Boolean = False
        Try
            ' NomeDelivery is compared with each name in turn and at most one branch runs. A name
            ' that matches none, or a Neemo or ZENVAFEN call whose credential test fails, falls
            ' through the whole chain with MRetorno still False.
            If NomeDelivery = "IFoodMerchant" Then
                Dim Fn As New IFoodMerchantAPI.Funcoes
                ' The cached merchant token is reused only when its access and refresh parts are
                ' both non-blank and its expiry lies more than ten minutes ahead. In every other
                ' case RetornaTokenIFoodMerchant is asked for one. If neither path yields a token,
                ' nothing is sent and the function returns False.
                Dim ValidarToken As Boolean = False
                ' Example: an accessToken of "abc" with a blank refreshToken fails this test, so
                ' the expiry is never read and the refresh call below runs.
                If Not (mCstr(XTokenIFoodMerchant.accessToken).Trim().Length = 0 OrElse mCstr(XTokenIFoodMerchant.refreshToken).Trim().Length = 0) Then
                    ' The ten-minute margin treats a token close to expiry as stale, so it cannot
                    ' lapse during the cancel request. A token expiring nine minutes from now is
                    ' refreshed; one expiring eleven minutes from now is reused.
                    If mCdateTime(XTokenIFoodMerchant.DataExpiracao) > Now.AddMinutes(10) Then
                        ValidarToken = True
                    End If
                End If
                If ValidarToken = False Then
                    ' The request below reads the access token from XTokenIFoodMerchant, so
                    ' whatever this call leaves in that shared object is what gets sent. A False
                    ' result leaves ValidarToken False and skips the request.
                    If Fn.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") Then
                        ValidarToken = True
                    End If
                End If
                If ValidarToken Then
                    ' Column 3 feeds the local order record, column 10 supplies the platform order
                    ' id placed in the URL, and column 8 holds the local delivery id. If the Value
                    ' of one of these cells is Nothing, ToString throws, which ends in the outer
                    ' Catch with False before any request is sent.
                    Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim IdIfood As String = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                    ' IdDelivery must be above zero before CancelaEntrega is called. This is the
                    ' only branch with that check; the other branches pass their converted column
                    ' 8 value without it.
                    Dim IdDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                    ' This setting is process-wide on ServicePointManager, not tied to this
                    ' client, so it also governs later connections. Branches that do not set it
                    ' run with whatever value is current, which after this branch has run once is
                    ' TLS 1.2.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client4 As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & IdIfood & "/requestCancellation")
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                    request.AddHeader("Content-Type", "application/json")
                    Dim Json = ""
                    ' A non-blank CodigoMotivo is inserted without quotes, so it must itself be a
                    ' valid JSON value; a blank one falls back to the quoted string "509".
                    ' Example: XMotivo " Loja fechada " with CodigoMotivo "501" gives {"reason" :
                    ' "Loja fechada","cancellationCode" : 501}.
                    If CodigoMotivo.Trim().Length > 0 Then
                        Json = "{""reason"" : """ & XMotivo.Trim() & """,""cancellationCode"" : " & CodigoMotivo & "}"
                    Else
                        Json = "{""reason"" : """ & XMotivo.Trim() & """,""cancellationCode"" : ""509""}"
                    End If
                    ' The hand-built JSON string is attached as the raw request body, and the
                    ' Content-Type header added above declares it as JSON.
                    request.AddParameter("undefined", Json, ParameterType.RequestBody)
                    Dim ResultadoRegistro As IRestResponse = client4.Execute(request)
                    ' Any status from 200 to 205 inclusive counts as accepted, so 200, 202 and 204
                    ' pass while 206 or any error status fails. When no HTTP response arrives,
                    ' RestSharp reports status 0, which also fails and leaves MRetorno False. Most
                    ' branches below use this same range.
                    If ResultadoRegistro.StatusCode >= 200 And ResultadoRegistro.StatusCode <= 205 Then
                        ' With AtualizarRegIFood False the platform is still cancelled and the
                        ' function still returns True, but the grid row and the local order record
                        ' are left untouched.
                        If AtualizarRegIFood Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                            Dim XIFood As New IFood
                            ' The effective time is stored as text built from the current
                            ' culture's short date and short time formats. It therefore carries no
                            ' seconds, and its layout follows the machine's regional settings.
                            XIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                            XIFood.Motivo = ""
                            XIFood.Situacao = "C"
                            ' Code takes the column 12 cell's Value object directly, without the
                            ' ToString and Trim applied to the other columns.
                            XIFood.Code = DataGridView1.Rows(Indice).Cells(12).Value
                            XIFood.IdEntrega = IdPedido
                            ' Each branch stamps its own AppDelivery code on the record. In branch
                            ' order these are H here, then N, W, C, U, R, M, B, Z, T, X, L, Q, G,
                            ' J, S, V and 1. Melrelio and DeliveryDireto write no record.
                            XIFood.AppDelivery = "H"
                            ' This branch and the Neemo branch write through CancelarIFood on a
                            ' fresh object that carries the effective time and an empty reason.
                            ' The other branches use AtualizarIFood, and only Wabiz applies it to
                            ' a record it looked up first.
                            XIFood.CancelarIFood(XIFood)
                        End If
                        ' Both conditions must hold. If CancelarRegEntrega is False, or the column
                        ' 8 value converts to zero or less, the local delivery cancellation is
                        ' skipped, while the return value stays True.
                        If CancelarRegEntrega And IdDelivery > 0 Then
                            Dim Fr As New Entrega
                            ' Every branch's CancelaEntrega call has the same leading arguments
                            ' and differs only in which single Boolean flag is True. That position
                            ' is the only per-platform input, so copying a call into another
                            ' branch carries its flag position along.
                            Fr.CancelaEntrega("", "", IdDelivery, 0, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                        End If
                        ' MRetorno reports only that the platform accepted the cancellation; it is
                        ' set whether or not the local updates above ran.
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "Neemo" And VNeemoToken.Length > 0 Then
                ' The order is cancelled with a PUT whose token_account and status "3" are plain
                ' parameters, which RestSharp sends as form fields in the body of a PUT. No reason
                ' text is sent.
                Dim IdNeemo As String = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                Dim client As New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/order/" & IdNeemo)
                Dim request = New RestRequest(Method.PUT)
                request.AddParameter("token_account", VNeemoToken)
                request.AddParameter("status", "3")
                Dim ResultadoRegistro As IRestResponse = client.Execute(request)
                If ResultadoRegistro.StatusCode >= 200 And ResultadoRegistro.StatusCode <= 205 Then
                    ' The row ids are read only after the platform accepted. A cell that throws at
                    ' this point does so after the remote cancellation has already happened, and
                    ' the function still returns False.
                    Dim IdDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                    Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    If AtualizarRegIFood Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim XIFood As New IFood
                        XIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                        XIFood.Motivo = ""
                        XIFood.Situacao = "C"
                        XIFood.IdEntrega = IdPedido
                        XIFood.AppDelivery = "N"
                        XIFood.CancelarIFood(XIFood)
                    End If
                    ' There is no check here that IdDelivery is above zero, so a column 8 value
                    ' that converts to zero still reaches CancelaEntrega.
                    If CancelarRegEntrega Then
                        Dim Fr As New Entrega
                        Fr.CancelaEntrega("", "", IdDelivery, 0, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                    End If
                    MRetorno = True
                End If
            ElseIf NomeDelivery = "Wabiz" Then
                ' The local record is fetched by the platform order id with app code "W". Its
                ' PastaLeitura is sent as internalKey, so a missing record or a blank PastaLeitura
                ' ends the branch with False before any request.
                Dim XIFood As New IFood
                XIFood = XIFood.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim, "W", "", "")
                If Not XIFood Is Nothing Then
                    If XIFood.PastaLeitura.Trim.Length > 0 Then
                        ' A fresh bearer token is obtained by password grant on every call, using
                        ' the form-encoded VEmailLoginWabiz and VSenhaLoginWabiz. Nothing is
                        ' cached between cancellations.
                        Dim clientLogin As New RestClient("https://delivery.wabiz.com.br/api/v1/")
                        Dim requestLogin = New RestRequest(Method.POST)
                        requestLogin.Resource = "token"
                        requestLogin.AddHeader("Accept", "application/json")
                        requestLogin.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        requestLogin.AddParameter("grant_type", "password")
                        requestLogin.AddParameter("username", VEmailLoginWabiz)
                        requestLogin.AddParameter("password", VSenhaLoginWabiz)
                        Dim ResultadoLogin As IRestResponse = clientLogin.Execute(requestLogin)
                        If ResultadoLogin.StatusCode >= 200 And ResultadoLogin.StatusCode <= 205 Then
                            ' A reply that parses to Nothing ends the branch with False. If the
                            ' reply parses but has no access_token, reading its Length throws and
                            ' the outer Catch returns False.
                            Dim Retorno As Integracao.Wabiz.RetornoToken = JsonConvert.DeserializeObject(Of Integracao.Wabiz.RetornoToken)(ResultadoLogin.Content)
                            If Not Retorno Is Nothing Then
                                If Retorno.access_token.Length > 0 Then
                                    Dim TokenWabiz As String = Retorno.access_token
                                    Dim client As New RestClient
                                    client.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                    Dim request = New RestRequest(Method.POST)
                                    request.Resource = "orders/status"
                                    request.AddHeader("content-type", "application/x-www-form-urlencoded")
                                    request.AddHeader("Authorization", "Bearer " & TokenWabiz)
                                    request.AddHeader("accept", "application/json")
                                    ' The form body is assembled by hand: the trimmed PastaLeitura
                                    ' as internalKey, new status 7, no customer notification, the
                                    ' reason prefixed with "Pedido Rejeitado - ", and isProcessed
                                    ' true. Example: PastaLeitura " 881 " with XMotivo "Sem
                                    ' motoboy" gives
                                    ' internalKey=881&newOrderStatus=7&sendNotification=false&additionalMessage=Pedido
                                    ' Rejeitado - Sem motoboy&isProcessed=true.
                                    request.AddParameter("undefined", "internalKey=" & XIFood.PastaLeitura.Trim() & "&newOrderStatus=7&sendNotification=false&additionalMessage=Pedido Rejeitado - " & XMotivo & "&isProcessed=true", ParameterType.RequestBody)
                                    Dim ResultadoRegistro As IRestResponse = client.Execute(request)
                                    If ResultadoRegistro.StatusCode >= 200 And ResultadoRegistro.StatusCode <= 205 Then
                                        If AtualizarRegIFood Then
                                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                            ' The looked-up record is updated in place. Its other
                                            ' fields keep their stored values, and only the status
                                            ' and app code are set before AtualizarIFood.
                                            XIFood.Situacao = "C"
                                            XIFood.AppDelivery = "W"
                                            XIFood.AtualizarIFood(XIFood)
                                        End If
                                        If CancelarRegEntrega Then
                                            ' Despite its name, IdPedido here holds the column 8
                                            ' delivery id, not the column 3 order id.
                                            Dim IdPedido As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                            Dim Fr As New Entrega
                                            Fr.CancelaEntrega("", "", IdPedido, 0, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                        End If
                                        MRetorno = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "ZENVAFEN" And VCCMToken.Length > 0 Then
                Dim XIFood As New IFood
                ' The record is looked up by the ZENVAFEN order id with app code "C". Its IdDelivery
                ' must be non-blank, and its PastaLeitura later becomes codCliente in the push.
                XIFood = XIFood.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim, "C", "", "")
                If Not XIFood Is Nothing Then
                    If XIFood.IdDelivery.Length > 0 Then
                        ' Everything travels in the query string of a GET: the token, the function
                        ' name recusarPedido, the platform order id, and XMotivo as msg.
                        Dim client As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" & VCCMToken & "&funcao=recusarPedido&pedido=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "&msg=" & XMotivo)
                        Dim request = New RestRequest(Method.GET)
                        Dim ResultadoRegistro As IRestResponse = client.Execute(request)
                        ' A 2xx reply alone does not confirm the refusal. The body must also
                        ' parse, and its resultado field must read OK.
                        If ResultadoRegistro.StatusCode >= 200 And ResultadoRegistro.StatusCode <= 205 Then
                            Dim Retorno As Integracao.ZENVAFENPedido.Resultado
                            Retorno = JsonConvert.DeserializeObject(Of Integracao.ZENVAFENPedido.Resultado)(ResultadoRegistro.Content)
                            If Not Retorno Is Nothing Then
                                ' resultado is trimmed and upper-cased before the comparison, so "
                                ' ok " and "Ok" both count. Any other text sets False explicitly.
                                ' A reply without resultado throws on Trim and the Catch returns
                                ' False. In both cases the grid stays untouched even though the
                                ' HTTP call succeeded.
                                If mCstr(Retorno.resultado.Trim.ToUpper = "OK") Then
                                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                    DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                    Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                    ' A new IFood object is written rather than the looked-up
                                    ' XIFood, which stays in use only for its PastaLeitura in the
                                    ' push below.
                                    Dim IFood As New IFood
                                    IFood.Situacao = "C"
                                    IFood.AppDelivery = "C"
                                    IFood.IdEntrega = IdPedido
                                    ' IdDelivery on the written record is the platform order id
                                    ' from column 10, the same value used to look up XIFood.
                                    IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                                    IFood.AtualizarIFood(IFood)
                                    If CancelarRegEntrega Then
                                        Dim IdPedido2 As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                        Dim Fr As New Entrega
                                        Fr.CancelaEntrega("", "", IdPedido2, 0, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                    End If
                                    ' After the local updates, a push message goes to the customer
                                    ' whose code is the looked-up record's PastaLeitura. Mid cuts
                                    ' the reason to its first 150 characters: a 200-character
                                    ' XMotivo sends only the first 150, and a shorter one is sent
                                    ' whole.
                                    Dim restbaixa As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" & VCCMToken & "&funcao=pushCliente&msgPush=Pedido Cancelado - " & Mid(XMotivo, 1, 150) & "&titulo=Pedido Cancelado - " & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "&codCliente=" & XIFood.PastaLeitura)
                                    Dim requestbaixa = New RestRequest(Method.GET)
                                    Dim ResultadoBaixa As IRestResponse = restbaixa.Execute(requestbaixa)
                                    ' The push reply is never inspected. True is returned once the
                                    ' refusal was confirmed, whatever the push outcome.
                                    MRetorno = True
                                Else
                                    MRetorno = False
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Melrelio" Then
                ' No request is sent and neither the grid nor any record changes; the True result
                ' is all the caller gets.
                MRetorno = True
            ElseIf NomeDelivery = "DeliveryDireto" Then
                ' As with Melrelio, this returns True with no remote call and no local change.
                MRetorno = True
            ElseIf NomeDelivery = "UberEats" Then
                ' Both UberEats credentials must be non-blank after trimming. A client-credentials
                ' token is requested on every call, with the client id and secret passed in the
                ' query string of the token POST.
                If Vclient_id_UberEats.Trim.Length > 0 And Vclient_secret_UberEats.Trim.Length > 0 Then
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client As New RestClient("https://login.uber.com/oauth/v2/token?client_id=" & Vclient_id_UberEats.Trim() & "&client_secret=" & Vclient_secret_UberEats.Trim() & "&grant_type=client_credentials&scope=eats.store.orders.read")
                    Dim request = New RestRequest(Method.POST)
                    Dim Resultado As IRestResponse = client.Execute(request)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        ' A reply that parses to Nothing, or that carries an empty access_token,
                        ' ends the branch with False. A missing access_token makes Length throw,
                        ' and the Catch returns False.
                        Dim Retorno As Integracao.UberEats.Token = JsonConvert.DeserializeObject(Of Integracao.UberEats.Token)(Resultado.Content)
                        If Not Retorno Is Nothing Then
                            If Retorno.access_token.Length > 0 Then
                                Dim access_token_uber_eats As String = ""
                                access_token_uber_eats = Retorno.access_token
                                Dim client2 As New RestClient
                                ' The platform order id from column 10 is placed in the path of
                                ' the deny_pos_order endpoint.
                                client2.BaseUrl = New Uri("https://api.uber.com/v1/eats/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/deny_pos_order")
                                Dim request2 = New RestRequest(Method.POST)
                                request2.AddHeader("Authorization", "Bearer " & access_token_uber_eats)
                                request2.AddHeader("content-type", "application/json")
                                ' AddJsonBody serializes the anonymous object, so the body holds
                                ' one JSON property, reason. With XMotivo "Fechado" its value
                                ' reads Pedido Rejeitado - Fechado.
                                request2.AddJsonBody(New With {.reason = "Pedido Rejeitado - " & XMotivo})
                                Dim ResultadoRegistro As IRestResponse = client2.Execute(request2)
                                If ResultadoRegistro.StatusCode >= 200 And ResultadoRegistro.StatusCode <= 205 Then
                                    If AtualizarRegIFood Then
                                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                        Dim IFood As New IFood
                                        IFood.Situacao = "C"
                                        IFood.AppDelivery = "U"
                                        IFood.IdEntrega = IdPedido
                                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                                        IFood.AtualizarIFood(IFood)
                                    End If
                                    ' This check sits outside the AtualizarRegIFood block, so the
                                    ' local delivery can be cancelled even when the row and record
                                    ' are not updated.
                                    If CancelarRegEntrega Then
                                        Dim IdPedido As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                        Dim Fr As New Entrega
                                        Fr.CancelaEntrega("", "", IdPedido, 0, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                    End If
                                    MRetorno = True
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "UaiRango" Then
                ' A session token is obtained on each call by posting the stored VTokenUaiRango as
                ' a JSON object. The session counts only when the reply's success is True and its
                ' token is non-blank.
                If VTokenUaiRango.Length > 0 Then
                    Dim client As New RestClient("https://www.uairango.com/api2/login")
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Content-Type", "application/json")
                    Dim Autorizacao As New Integracao.UaiRango.TokenLogin
                    Autorizacao.token = VTokenUaiRango
                    request.AddParameter("undefined", JsonConvert.SerializeObject(Autorizacao), ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client.Execute(request)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        Dim LoginUaiRango As Integracao.UaiRango.Login
                        LoginUaiRango = JsonConvert.DeserializeObject(Of Integracao.UaiRango.Login)(Resultado.Content)
                        If Not LoginUaiRango Is Nothing Then
                            If LoginUaiRango.success AndAlso mCstr(LoginUaiRango.token).Trim.Length > 0 Then
                                ' Column 5 chooses the establishment. "Token" uses
                                ' EstabelecimentoVinculado with VTokenEstabelecimentoUaiRango and
                                ' VIdEstabelecimentoUaiRango; "Token1" uses
                                ' EstabelecimentoVinculado1 with VTokenEstabelecimento1UaiRango
                                ' and VIdEstabelecimento1UaiRango. Any other text sends no cancel
                                ' request and returns False. This branch never calls
                                ' CancelaEntrega and ignores CancelarRegEntrega.
                                If DataGridView1.Rows(Indice).Cells(5).Value.ToString().Trim() = "Token" Then
                                    ' The establishment link is cached in the form field, so the
                                    ' vincular request runs only while the cached object is
                                    ' Nothing or has a blank id. Once the id is set, later
                                    ' cancellations go straight to the cancel call.
                                    If EstabelecimentoVinculado Is Nothing OrElse mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length = 0 Then
                                        client = New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" & VTokenEstabelecimentoUaiRango.Trim())
                                        request = New RestRequest(Method.POST)
                                        request.AddHeader("Authorization", "Bearer " & LoginUaiRango.token.Trim)
                                        Dim Retorno As IRestResponse = client.Execute(request)
                                        ' On 200 or 201, a reply with success True gets its id
                                        ' from VIdEstabelecimentoUaiRango, not from the reply. A
                                        ' 400 whose message reads TOKEN JÁ CADASTRADA. after
                                        ' trimming and upper-casing is treated as an existing link
                                        ' and gets the same id. Any other status leaves the cached
                                        ' object as it was.
                                        If Retorno.StatusCode = HttpStatusCode.OK Or Retorno.StatusCode = HttpStatusCode.Created Then
                                            EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of Integracao.UaiRango.VinculaEstabelecimento)(Retorno.Content)
                                            If Not EstabelecimentoVinculado Is Nothing AndAlso EstabelecimentoVinculado.success Then
                                                EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango
                                            End If
                                        ElseIf Retorno.StatusCode = HttpStatusCode.BadRequest Then
                                            EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of Integracao.UaiRango.VinculaEstabelecimento)(Retorno.Content)
                                            If Not EstabelecimentoVinculado Is Nothing AndAlso (Not EstabelecimentoVinculado.success And mCstr(EstabelecimentoVinculado.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA.") Then
                                                EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango
                                            End If
                                        End If
                                    End If
                                    ' If the cached object is still Nothing after the link
                                    ' attempt, reading id_estabelecimento throws and the Catch
                                    ' returns False. A non-Nothing object with a blank id simply
                                    ' skips the cancel.
                                    If mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length > 0 Then
                                        ' The cancel is a bodyless POST with the platform order id
                                        ' in the path, authorised by the session token from the
                                        ' login above.
                                        client = New RestClient("https://www.uairango.com/api2/auth/pedido/cancela/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                                        request = New RestRequest(Method.POST)
                                        request.AddHeader("Content-Type", "application/json")
                                        request.AddHeader("Authorization", "Bearer " & LoginUaiRango.token.Trim)
                                        Dim Retorno As IRestResponse = client.Execute(request)
                                        Dim XRetorno As New Integracao.UaiRango.Status
                                        ' On success the row and record are updated regardless of
                                        ' AtualizarRegIFood. The record gets app code R and only
                                        ' the column 3 id.
                                        If Retorno.StatusCode >= 200 And Retorno.StatusCode <= 205 Then
                                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                            Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                            Dim xIFood As New IFood With {.Situacao = "C", .IdEntrega = mCint(IdPedido, 0), .AppDelivery = "R"}
                                            xIFood.AtualizarIFood(xIFood)
                                            MRetorno = True
                                        End If
                                    End If
                                End If
                                ' This test is separate from the "Token" one rather than an Else
                                ' branch. A cell holds one text, though, so at most one of the two
                                ' cancel requests runs.
                                If DataGridView1.Rows(Indice).Cells(5).Value.ToString().Trim() = "Token1" Then
                                    If EstabelecimentoVinculado1 Is Nothing OrElse mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length = 0 Then
                                        client = New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" & VTokenEstabelecimento1UaiRango.Trim())
                                        request = New RestRequest(Method.POST)
                                        request.AddHeader("Authorization", "Bearer " & LoginUaiRango.token.Trim)
                                        Dim Retorno As IRestResponse = client.Execute(request)
                                        If Retorno.StatusCode = HttpStatusCode.OK Or Retorno.StatusCode = HttpStatusCode.Created Then
                                            EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of Integracao.UaiRango.VinculaEstabelecimento)(Retorno.Content)
                                            If Not EstabelecimentoVinculado1 Is Nothing AndAlso EstabelecimentoVinculado1.success Then
                                                EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango
                                            End If
                                        ElseIf Retorno.StatusCode = HttpStatusCode.BadRequest Then
                                            EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of Integracao.UaiRango.VinculaEstabelecimento)(Retorno.Content)
                                            If Not EstabelecimentoVinculado1 Is Nothing AndAlso (Not EstabelecimentoVinculado1.success And mCstr(EstabelecimentoVinculado1.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA.") Then
                                                EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango
                                            End If
                                        End If
                                    End If
                                    ' The same rule applies as for the first account: a blank id
                                    ' after the link attempt skips the cancel, and the result
                                    ' stays False.
                                    If mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length > 0 Then
                                        client = New RestClient("https://www.uairango.com/api2/auth/pedido/cancela/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                                        request = New RestRequest(Method.POST)
                                        request.AddHeader("Content-Type", "application/json")
                                        request.AddHeader("Authorization", "Bearer " & LoginUaiRango.token.Trim)
                                        Dim Retorno As IRestResponse = client.Execute(request)
                                        Dim XRetorno As New Integracao.UaiRango.Status
                                        If Retorno.StatusCode >= 200 And Retorno.StatusCode <= 205 Then
                                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                            Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                            Dim xIFood As New IFood With {.Situacao = "C", .IdEntrega = mCint(IdPedido, 0), .AppDelivery = "R"}
                                            xIFood.AtualizarIFood(xIFood)
                                            MRetorno = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Delivery Much" Then
                ' All four Delivery Much settings must be non-empty. The test uses Length without
                ' trimming, so a value made only of spaces passes here and becomes empty once
                ' trimmed below.
                If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client As New RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                    Dim request = New RestRequest(Method.POST)
                    Dim jsontoken As New Integracao.DeliveryMuch.Jsontoken
                    jsontoken.grant_type = "password"
                    jsontoken.client_id = VDeliveryMuchClientID.Trim
                    ' The client secret is trimmed and then stripped of CR-LF pairs, so a value
                    ' stored as ab, CR-LF, cd is sent as abcd.
                    jsontoken.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbCrLf, "")
                    jsontoken.username = VDeliveryMuchUserName.Trim
                    jsontoken.password = VDeliveryMuchPassword.Trim
                    jsontoken.scope = "offline_access"
                    ' For a RequestBody parameter, RestSharp takes the parameter name as the
                    ' body's content type, so this sends the serialized object as JSON. The same
                    ' pattern recurs in later branches.
                    request.AddParameter("application/json", JsonConvert.SerializeObject(jsontoken), ParameterType.RequestBody)
                    Dim ResultadoToken As IRestResponse = client.Execute(request)
                    Dim RetornoToken As New Integracao.DeliveryMuch.token
                    If ResultadoToken.StatusCode >= 200 And ResultadoToken.StatusCode <= 205 Then
                        RetornoToken = JsonConvert.DeserializeObject(Of Integracao.DeliveryMuch.token)(ResultadoToken.Content)
                        If Not RetornoToken Is Nothing Then
                            If RetornoToken.access_token.Length > 0 Then
                                ' The cancel is a PATCH to the order's cancel path, carrying
                                ' cancellation_description set to XMotivo.
                                Dim client2 As New RestClient("https://api.deliverymuch.com.br/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/cancel")
                                Dim request2 = New RestRequest(Method.PATCH)
                                request2.AddHeader("Authorization", "Bearer " & RetornoToken.access_token)
                                Dim script As New Integracao.DeliveryMuch.ScriptCancelamento
                                script.cancellation_description = XMotivo
                                request2.AddParameter("application/json", JsonConvert.SerializeObject(script), ParameterType.RequestBody)
                                Dim Resultado As IRestResponse = client2.Execute(request2)
                                If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                                    If AtualizarRegIFood Then
                                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                        Dim IFood As New IFood
                                        IFood.Situacao = "C"
                                        IFood.AppDelivery = "M"
                                        IFood.IdEntrega = IdPedido
                                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                                        IFood.AtualizarIFood(IFood)
                                    End If
                                    If CancelarRegEntrega Then
                                        Dim IdPedido As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                        Dim Fr As New Entrega
                                        Fr.CancelaEntrega("", "", IdPedido, 0, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False)
                                    End If
                                    MRetorno = True
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "ByFood" Then
                ' Entry requires a stored VTokenByFood, yet that stored value is never sent as it
                ' is. A new token is requested with the ByFood user name and password, and only a
                ' reply with success True replaces VTokenByFood and allows the cancel.
                If VTokenByFood.Length > 0 Then
                    Dim ValidaToken As Boolean = False
                    Dim RetornoToken As Integracao.ByFood.TokenRetorno
                    Dim jsontoken As New Integracao.ByFood.TokenEnvio
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client As New RestClient("https://byfood.com.br/api/oauth/token.json")
                    Dim request = New RestRequest(Method.POST)
                    jsontoken.grant_type = "password"
                    jsontoken.username = VByFoodUserName.Trim
                    jsontoken.password = VByFoodPassword.Trim
                    jsontoken.grant_type = "password"
                    request.AddParameter("application/json", JsonConvert.SerializeObject(jsontoken), ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client.Execute(request)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        ' A 2xx reply whose body parses to Nothing makes the success test throw,
                        ' and the Catch returns False.
                        RetornoToken = JsonConvert.DeserializeObject(Of Integracao.ByFood.TokenRetorno)(Resultado.Content)
                        If RetornoToken.success Then
                            VTokenByFood = RetornoToken.token
                            ValidaToken = True
                        End If
                    End If
                    If ValidaToken Then
                        ' The cancellation is requested with a GET to the order's
                        ' statuses/cancellation path; XMotivo is not sent.
                        Dim client2 As New RestClient("https://byfood.com.br/api/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/statuses/cancellation")
                        Dim request2 = New RestRequest(Method.GET)
                        request2.AddHeader("Authorization", "Bearer " & VTokenByFood)
                        Dim Resultado2 As IRestResponse = client2.Execute(request2)
                        If Resultado2.StatusCode >= 200 And Resultado2.StatusCode <= 205 Then
                            If AtualizarRegIFood Then
                                DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                Dim IFood As New IFood
                                IFood.Situacao = "C"
                                IFood.IdEntrega = IdPedido
                                IFood.AppDelivery = "B"
                                IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                                IFood.AtualizarIFood(IFood)
                            End If
                            If CancelarRegEntrega Then
                                Dim IdPedido As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                Dim Fr As New Entrega
                                Fr.CancelaEntrega("", "", IdPedido, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False)
                            End If
                            MRetorno = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "PediZap" Then
                ' Both the PediZap token and its base address must be non-empty. The request path
                ' is VURLPediZap followed by /api/pedido/ and the column 10 order id.
                If VTokenPediZap.Length > 0 And VURLPediZap.Length > 0 Then
                    Dim client2 As New RestClient(VURLPediZap & "/api/pedido/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    Dim request2 = New RestRequest(Method.PUT)
                    ' The token is sent as the whole Authorization value, with no Bearer prefix.
                    request2.AddHeader("Authorization", VTokenPediZap)
                    request2.AddHeader("Accept", "text/json")
                    request2.AddParameter("status", "3", ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client2.Execute(request2)
                    ' Unlike most branches, only status 200 counts here; a 201 or 204 reply leaves
                    ' the result False.
                    If Resultado.StatusCode = HttpStatusCode.OK Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "Z"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "AnotaAi" Then
                ' The AnotaAi token is sent as the whole Authorization value, and XMotivo travels
                ' as the justification in the body.
                If VAnotaAiToken.Length > 0 Then
                    Dim client2 As New RestClient("https://api-parceiros.anota.ai/partnerauth/order/cancel/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    Dim request2 = New RestRequest(Method.POST)
                    request2.AddHeader("Authorization", VAnotaAiToken)
                    request2.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request2.AddParameter("justification", XMotivo, ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client2.Execute(request2)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "T"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "Rappi" Then
                ' The host depends on ComboBox2.Text: exactly "Produçao" selects the production
                ' service, and any other text selects the development service. The Americanas,
                ' Goomer and CardapioWeb branches use the same switch.
                If TokenRappi.Length > 0 Then
                    Dim client2 As New RestClient
                    If ComboBox2.Text = "Produçao" Then
                        client2 = New RestClient("https://services.rappi.com.br/api/v2/restaurants-integrations-public-api/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/reject")
                    Else
                        client2 = New RestClient("https://microservices.dev.rappi.com/api/v2/restaurants-integrations-public-api/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/reject")
                    End If
                    Dim request2 = New RestRequest(Method.PUT)
                    ' The bearer token goes in the x-authorization header rather than in
                    ' Authorization.
                    request2.AddHeader("x-authorization", "Bearer " & TokenRappi)
                    request2.AddHeader("Content-Type", "application/json")
                    request2.AddParameter("reason", XMotivo, ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client2.Execute(request2)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "X"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "PedZap" Then
                ' The body marks the order with ped_status REJ and ent_id "1" through
                ' ParametroBody, authorised by the Auth-Token header. XMotivo is not sent.
                If VTokenPedZap.Length > 0 Then
                    Dim client2 As New RestClient("https://www.deeliv.app/apiv1/pedidos_status/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    Dim request2 = New RestRequest(Method.PUT)
                    request2.AddHeader("Accept", "application/json")
                    request2.AddHeader("Content-Type", "application/json")
                    request2.AddHeader("Auth-Token", VTokenPedZap)
                    Dim body As New Integracao.PedZap.ParametroBody
                    body.ped_status = "REJ"
                    body.ent_id = "1"
                    request2.AddParameter("application/json", JsonConvert.SerializeObject(body), ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client2.Execute(request2)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "L"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "ELREBEX" Then
                ' The status, the VCINNDIChave key and the platform order id all go in the query
                ' string of a bodyless POST; XMotivo is not sent.
                If VCINNDIChave.Length > 0 Then
                    Dim ELREBEX As New RestClient("https://elrebex.com.br/api/status_pedido.php?status=CANCELADO&chave=" & VCINNDIChave & "&numeropedido=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    Dim RequestELREBEX = New RestRequest(Method.POST)
                    Dim ResultadoELREBEX As IRestResponse = ELREBEX.Execute(RequestELREBEX)
                    If ResultadoELREBEX.StatusCode >= 200 And ResultadoELREBEX.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "Q"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "PedeAgora" Then
                ' PedeAgora reuses the ByFood types, token endpoint and order endpoint, but with
                ' its own user name, password and token field. As with ByFood, a fresh token is
                ' requested on every call and replaces VTokenPedeAgora only when the reply's
                ' success is True.
                If VTokenPedeAgora.Length > 0 Then
                    Dim ValidaToken As Boolean = False
                    Dim RetornoToken As Integracao.ByFood.TokenRetorno
                    Dim jsontoken As New Integracao.ByFood.TokenEnvio
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim client As New RestClient("https://byfood.com.br/api/oauth/token.json")
                    Dim request = New RestRequest(Method.POST)
                    jsontoken.grant_type = "password"
                    jsontoken.username = VPedeAgoraUserName.Trim
                    jsontoken.password = VPedeAgoraPassWord.Trim
                    jsontoken.grant_type = "password"
                    request.AddParameter("application/json", JsonConvert.SerializeObject(jsontoken), ParameterType.RequestBody)
                    Dim Resultado As IRestResponse = client.Execute(request)
                    If Resultado.StatusCode >= 200 And Resultado.StatusCode <= 205 Then
                        RetornoToken = JsonConvert.DeserializeObject(Of Integracao.ByFood.TokenRetorno)(Resultado.Content)
                        If RetornoToken.success Then
                            VTokenPedeAgora = RetornoToken.token
                            ValidaToken = True
                        End If
                    End If
                    If ValidaToken Then
                        Dim client2 As New RestClient("https://byfood.com.br/api/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/statuses/cancellation")
                        Dim request2 = New RestRequest(Method.GET)
                        request2.AddHeader("Authorization", "Bearer " & VTokenPedeAgora)
                        Dim Resultado2 As IRestResponse = client2.Execute(request2)
                        If Resultado2.StatusCode >= 200 And Resultado2.StatusCode <= 205 Then
                            If AtualizarRegIFood Then
                                DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                                DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                                Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                Dim IFood As New IFood
                                IFood.Situacao = "C"
                                IFood.IdEntrega = IdPedido
                                IFood.AppDelivery = "G"
                                IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                                IFood.AtualizarIFood(IFood)
                            End If
                            If CancelarRegEntrega Then
                                Dim IdPedido As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                Dim Fr As New Entrega
                                Fr.CancelaEntrega("", "", IdPedido, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False)
                            End If
                            MRetorno = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Meu Cardapio" Then
                ' RetornaTokenMeuCardapio is called only when no token is cached. The test after
                ' it reads XTokenMeuCardapio directly, so if the object is still Nothing at that
                ' point, the Catch returns False.
                If XTokenMeuCardapio Is Nothing OrElse mCstr(XTokenMeuCardapio.access_token).Trim.Length = 0 Then
                    RetornaTokenMeuCardapio()
                End If
                If XTokenMeuCardapio.access_token.Trim.Length > 0 Then
                    Dim clientCostumer As New RestClient(VUrlMeuCardapio & "/api/v1/pedidos/status")
                    Dim requestCostumer = New RestRequest(Method.PUT)
                    requestCostumer.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    requestCostumer.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                    ' The form body is built by hand as codigo, status=cancelado and an empty
                    ' undefined field. For order 4411 it reads
                    ' codigo=4411&status=cancelado&undefined=.
                    requestCostumer.AddParameter("undefined", "codigo=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "&status=cancelado&undefined=", ParameterType.RequestBody)
                    Dim ResultadoCostumer As IRestResponse = clientCostumer.Execute(requestCostumer)
                    If ResultadoCostumer.StatusCode >= 200 And ResultadoCostumer.StatusCode <= 205 Then
                        Dim Retorno As Integracao.MeuCardapio.RetornaStatus = JsonConvert.DeserializeObject(Of Integracao.MeuCardapio.RetornaStatus)(ResultadoCostumer.Content)
                        ' Beyond a 2xx status, mBool of sucesso must be true for the cancellation
                        ' to count. A refused reply that carries data shows its status to the user
                        ' instead, and the result stays False.
                        If mBool(Retorno.sucesso) Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                            Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim IFood As New IFood
                            IFood.Situacao = "C"
                            IFood.AppDelivery = "J"
                            IFood.IdEntrega = mCint(IdPedido, 0)
                            IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                            IFood.AtualizarIFood(IFood)
                            If CancelarRegEntrega Then
                                Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                                Dim Fr As New Entrega
                                Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False)
                            End If
                            MRetorno = True
                        ElseIf Not Retorno.data Is Nothing Then
                            ' Timer2 is on only while the modal message box is open and is
                            ' switched off once the box closes. Whatever state it had before, it
                            ' ends disabled.
                            Timer2.Enabled = True
                            MsgBox("Status: " & mCstr(Retorno.data.status), MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Americanas" Then
                ' The store id VStore_Id1_Americanas sits in the path before the order id, and
                ' ComboBox2 chooses between the production and test hosts.
                If TokenAmericanas.Trim.Length > 0 Then
                    Dim clientCostumer As New RestClient
                    If ComboBox2.Text = "Produçao" Then
                        clientCostumer = New RestClient("https://merchant.api.packk.com.br/api/v2/stores/" & VStore_Id1_Americanas & "/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/cancel")
                    Else
                        clientCostumer = New RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" & VStore_Id1_Americanas & "/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/cancel")
                    End If
                    Dim requestCostumer = New RestRequest(Method.POST)
                    requestCostumer.AddHeader("Accept", "application/json")
                    requestCostumer.AddHeader("Content-Type", "application/json")
                    requestCostumer.AddHeader("Authorization", "Bearer " & TokenAmericanas)
                    Dim Script As New Integracao.Americanas.MotivoCancelamento
                    ' Every cancellation sends the fixed reason_id "1"; XMotivo is not used by
                    ' this branch.
                    Script.reason_id = "1"
                    requestCostumer.AddParameter("application/json", JsonConvert.SerializeObject(Script), ParameterType.RequestBody)
                    Dim ResultadoCostumer As IRestResponse = clientCostumer.Execute(requestCostumer)
                    If ResultadoCostumer.StatusCode >= 200 And ResultadoCostumer.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "S"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True)
                        End If
                        MRetorno = True
                    End If
                End If
            ElseIf NomeDelivery = "Goomer" Then
                ' AutorizaTokenGoomer must return True before anything is sent. The request then
                ' reads the token from the shared XRetornoToken.authToken as x-api-key and sends
                ' no body.
                If AutorizaTokenGoomer() Then
                    Dim clientCostumer As RestClient
                    If ComboBox2.Text = "Produçao" Then
                        clientCostumer = New RestClient("https://api-integration.goomer.app/orders/v1.1/cancel/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    Else
                        clientCostumer = New RestClient("https://api-integration.goomer.ninja/orders/v1.1/cancel/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim())
                    End If
                    Dim requestCostumer = New RestRequest(Method.POST)
                    requestCostumer.AddHeader("x-api-key", XRetornoToken.authToken)
                    Dim ResultadoCostumer As IRestResponse = clientCostumer.Execute(requestCostumer)
                    If ResultadoCostumer.StatusCode >= 200 And ResultadoCostumer.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "V"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False)
                        End If
                        MRetorno = True
                    ElseIf ResultadoCostumer.StatusCode = HttpStatusCode.Unauthorized Then
                        ' A 401 reply blanks the shared authToken, and the call returns False.
                        ' Other non-2xx replies leave the token unchanged.
                        XRetornoToken.authToken = ""
                    End If
                End If
            ElseIf NomeDelivery = "CardapioWeb" Then
                ' VTokenCardapioWeb, passed through mCstr, must be non-blank. It is sent unchanged
                ' in the X-API-KEY header.
                If mCstr(VTokenCardapioWeb).Trim.Length > 0 Then
                    Dim clientCostumer As New RestClient
                    If ComboBox2.Text = "Produçao" Then
                        clientCostumer = New RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/cancel")
                    Else
                        clientCostumer = New RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim() & "/cancel")
                    End If
                    Dim requestCostumer = New RestRequest(Method.POST)
                    requestCostumer.AddHeader("Accept", "application/json")
                    requestCostumer.AddHeader("X-API-KEY", VTokenCardapioWeb)
                    Dim Script As New Integracao.CardapioWeb.MotivoCancelamento
                    ' Every cancellation sends the fixed reason "Alta Demanda".
                    Script.data.cancellation_reason = "Alta Demanda"
                    requestCostumer.AddParameter("application/json", JsonConvert.SerializeObject(Script), ParameterType.RequestBody)
                    Dim ResultadoCostumer As IRestResponse = clientCostumer.Execute(requestCostumer)
                    If ResultadoCostumer.StatusCode >= 200 And ResultadoCostumer.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Cancelada"
                        Dim IdPedido As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim IFood As New IFood
                        IFood.Situacao = "C"
                        IFood.AppDelivery = "1"
                        IFood.IdEntrega = mCint(IdPedido, 0)
                        IFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString().Trim()
                        IFood.AtualizarIFood(IFood)
                        If CancelarRegEntrega Then
                            Dim IdPedidoDelivery As Long = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString().Trim(), 0)
                            Dim Fr As New Entrega
                            Fr.CancelaEntrega("", "", IdPedidoDelivery, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True)
                        End If
                        MRetorno = True
                    End If
                End If
            End If
            ' The value is False unless a branch confirmed the cancellation. After an exception
            ' MRetorno is returned as it stood.
            Return MRetorno
        Catch ex As Exception
        End Try
        ' This Return is reached only when the Try block threw, because the Try block returns on
        ' its own. The exception is discarded, and MRetorno keeps whatever value it had at that
        ' moment.
        Return MRetorno
    End Function

End Class
