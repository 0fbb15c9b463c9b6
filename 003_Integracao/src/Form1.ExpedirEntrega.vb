Imports System.Net
Imports System.Net.Mail
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography
Imports Integracao.PedZap
Imports Integracao.RavenAPI
Imports JWT.JwtClaims
Imports MySql.Data.MySqlClient
Imports Newtonsoft
Imports Newtonsoft.Json
Imports RestSharp
Imports RestSharp.Authenticators

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Moves one grid row's order to dispatched on the platform named by NomeDelivery, then marks
    ''' the row and saves the status locally. Indice is a DataGridView1 row index. Cells read from
    ''' the row: 2 is the status text, 3 the local delivery id, 5 the token slot, 8 the code passed
    ''' to the Entrega calls, and 10 the platform's order id. It must run on the UI thread, since it
    ''' writes to DataGridView1. Every HTTP call is synchronous and blocks the form while it waits.
    ''' </summary>
    Public Function ExpedirEntrega(ByVal Indice As Integer, ByVal NomeDelivery As String, ByVal OrigemChamadaDaFuncao As String, ByVal CodigoEntregador As Integer, ByVal ZIdEntrega As Integer, Optional ByVal XIFoodSituacao As String = "") As Boolean
        ' Sair starts False. It becomes True only in a branch whose request was accepted, or
        ' in the branches that skip the request. A NomeDelivery that matches no branch returns
        ' False.
        Dim Sair As Boolean = False
        ' Every platform request, the local save and the Button7 step run inside this Try. A throw
        ' at any point skips all the steps after it. For example, if AtualizarIFood throws after
        ' the row was coloured, the grid shows "Expedida" but Sair is still False, so the method
        ' returns False.
        Try
            ' Branches are picked by exact, case-sensitive comparison of NomeDelivery, in order,
            ' and only the first ElseIf whose whole condition holds runs. Several conditions join
            ' the name with a token test using And. If "Neemo" arrives with an empty VNeemoToken,
            ' no later branch matches that name, so nothing is sent and Sair stays False.
            If NomeDelivery = "IFoodMerchant" Then
                ' For store code 2014 no request is sent. The order is only saved locally with
                ' AppDelivery "I" and Sair is True, so the Button7 step below still runs.
                If VCodLoja = 2014 Then
                    ' The local record is keyed by the delivery id in cell 3. Every saving branch
                    ' reads this same cell before calling AtualizarIFood.
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    ' A new IFood object gets only the fields set below, and is then passed to its
                    ' own AtualizarIFood.
                    Dim Id As New IFood
                    ' A blank or whitespace-only XIFoodSituacao saves "E"; any other value is
                    ' saved as given. Every branch below follows this rule.
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.AppDelivery = "I"
                    Id.Expedida = "S"
                    ' This branch saves with no matching platform call, so the platform's status
                    ' for the order is not changed here.
                    Id.AtualizarIFood(Id)
                    Sair = True
                Else
                    ' X only supplies RetornaTokenIFoodMerchant. The token itself is the shared
                    ' XTokenIFoodMerchant, which the request below reads.
                    Dim X As New IFoodMerchantAPI.Funcoes
                    Dim TokenValido As Boolean
                    ' TokenValido starts False, so a failed renewal leaves it False and skips the
                    ' whole request block.
                    TokenValido = False
                    ' Renews when either token is blank or the expiry falls within the next 10
                    ' minutes. Example: DataExpiracao 14:05 and Now 13:56 give 14:06 >= 14:05, so
                    ' it renews. If renewal fails, nothing is sent and the call returns False.
                    If mCstr(XTokenIFoodMerchant.accessToken).Trim.Length = 0 OrElse mCstr(XTokenIFoodMerchant.refreshToken).Trim.Length = 0 OrElse mCdateTime(XTokenIFoodMerchant.DataExpiracao) <= Now.AddMinutes(10) Then
                        ' These are the same arguments Button13_Click passes when it lists
                        ' IFoodMerchant stores.
                        If X.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, "") Then
                            TokenValido = True
                        End If
                    Else
                        ' A token with both parts present and more than 10 minutes left is used as
                        ' it is, with no renewal request.
                        TokenValido = True
                    End If
                    ' Grid cells 10 and 8 are read only from here on, so a failed renewal never
                    ' touches the row.
                    If TokenValido Then
                        Dim sCodigoIFood As String
                        Dim nCodigoOnlyFood As Long
                        ' An empty cell 10 or cell 8 makes ToString throw, and the call returns
                        ' False.
                        sCodigoIFood = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim()
                        ' Cell 8 holds the code used to find the local Entrega, which is separate
                        ' from the platform order id in cell 10.
                        nCodigoOnlyFood = mCint(DataGridView1.Rows(Indice).Cells(8).Value.ToString.Trim, 0)
                        ' This empty client is never executed, because both endpoint choices below
                        ' replace it.
                        Dim client As New RestClient()

                        ' The local Entrega is fetched by the cell 8 code, with 0 as the first
                        ' argument. If this returns Nothing, reading RETIRARBALCAO below throws
                        ' and the method returns False.
                        Dim Ent As Entrega = New Entrega().RetornaEntrega(0, nCodigoOnlyFood, Nothing, "")

                        ' SecurityProtocol is process-wide: this assignment replaces the protocol
                        ' set for every later request in the process, not only this one.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        ' Orders with RETIRARBALCAO "S" go to readyToPickup instead of dispatch.
                        ' The Entrega lookup uses cell 8, while the URL uses cell 10.
                        If mCstr(Ent.RETIRARBALCAO) = "S" Then
                            ' The path is the cell 10 id followed by /readyToPickup. Example: cell
                            ' 10 " abc-123 " is trimmed to "abc-123" before it is joined.
                            client = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" + sCodigoIFood + "/readyToPickup")
                        Else
                            ' Every other order, including one whose RETIRARBALCAO is empty or
                            ' Nothing after mCstr, goes to /dispatch.
                            client = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" + sCodigoIFood + "/dispatch")
                        End If

                        ' The POST has no body, because the route alone names the action.
                        Dim Request As New RestRequest(Method.POST)
                        ' This reads the access token after any renewal above, so a renewed token
                        ' is the one sent.
                        Request.AddHeader("Authorization", "Bearer " + XTokenIFoodMerchant.accessToken)
                        Request.AddHeader("Content-Type", "application/json")
                        ' Execute is synchronous. RestSharp reports HTTP errors through StatusCode
                        ' rather than by throwing, so the status test below is the only check.
                        Dim response As IRestResponse = client.Execute(Request)
                        ' Any status from 200 to 205 counts as accepted. 206 and every 3xx, 4xx
                        ' and 5xx status leave the row untouched and Sair False. A request that
                        ' got no HTTP response has status 0 and also fails this check.
                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            ' The row colour and the status cell are set before the local save.
                            ' Lime here means the platform accepted the change.
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                            ' Cell 2 is the row's status text. Every saving branch writes the same
                            ' "Expedida".
                            DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                            ' Refresh repaints at once. The HTTP calls here block the UI thread,
                            ' so without it the green row may not show until the method returns.
                            Refresh()
                            Dim NIdEntrega As Integer
                            NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim Id As New IFood
                            If XIFoodSituacao.Trim.Length > 0 Then
                                Id.Situacao = XIFoodSituacao
                            Else
                                Id.Situacao = "E"
                            End If
                            Id.IdEntrega = mCint(NIdEntrega, 0)
                            ' This path saves AppDelivery "H"; the local-only path above saves "I"
                            ' for the same platform.
                            Id.AppDelivery = "H"
                            Id.Expedida = "S"
                            ' This runs only after a 200 to 205 reply, so a refused dispatch
                            ' leaves the local record unchanged.
                            Id.AtualizarIFood(Id)
                            Sair = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Neemo" And VNeemoToken.Length > 0 Then
                Dim sCodigoNeemo As String
                ' If cell 10 is empty, ToString throws before any request is made, and the method
                ' returns False.
                sCodigoNeemo = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim()
                ' The trimmed order id from cell 10 is appended to the order path. The account
                ' token goes in the parameters, not in the URL.
                Dim client As New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/order/" + sCodigoNeemo)

                ' PUT to the order's own resource. The new state is carried by the status
                ' parameter below.
                Dim Request As New RestRequest(Method.PUT)
                ' On a PUT with no other body, RestSharp sends these parameters as form fields in
                ' the body.
                Request.AddParameter("token_account", VNeemoToken)
                ' Status "4" is sent as a string field beside token_account.
                Request.AddParameter("status", "4")
                Dim response As IRestResponse = client.Execute(Request)
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    ' AppDelivery "N" marks the record as saved through this branch.
                    Id.AppDelivery = "N"
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                End If
            ElseIf NomeDelivery = "Wabiz" Then
                ' Looks up the stored record for this platform order with code "W". Its
                ' PastaLeitura is sent as internalKey, so a record without it sends nothing.
                Dim IFoodWabiz As New IFood
                ' The record is found with the cell 10 order id as the second argument and "W" as
                ' the third. A failed lookup is handled only by the Is Nothing test below.
                IFoodWabiz = IFoodWabiz.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim(), "W", "", "")
                If Not IFoodWabiz Is Nothing Then
                    ' If PastaLeitura itself is Nothing, Trim throws and the method returns False.
                    ' An empty key skips both requests.
                    If IFoodWabiz.PastaLeitura.Trim.Length > 0 Then
                        ' Each call logs in with the stored email and password to get a new bearer
                        ' token before the status request.
                        Dim ClientAuth As New RestClient("https://delivery.wabiz.com.br/api/v1/")
                        ' Resource "token" is resolved against the base address above, so the
                        ' login goes to the token path under the API base.
                        Dim RequestAuth As New RestRequest(Method.POST)
                        RequestAuth.Resource = "token"
                        RequestAuth.AddHeader("Accept", "application/json")
                        RequestAuth.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        ' This is a password grant. The three values go as form fields, matching
                        ' the urlencoded Content-Type header.
                        RequestAuth.AddParameter("grant_type", "password")
                        RequestAuth.AddParameter("username", VEmailLoginWabiz)
                        RequestAuth.AddParameter("password", VSenhaLoginWabiz)
                        Dim response As IRestResponse = ClientAuth.Execute(RequestAuth)
                        ' Only 200 is accepted for the login, which is narrower than the 200 to
                        ' 205 range used for the status request.
                        If response.StatusCode = HttpStatusCode.OK Then
                            Dim ReturnData As Wabiz.RetornoToken = JsonConvert.DeserializeObject(Of Wabiz.RetornoToken)(response.Content)
                            If Not ReturnData Is Nothing Then

                                ' An empty access_token skips the status request. If it is
                                ' Nothing, Length throws and the method returns False.
                                If ReturnData.access_token.Length > 0 Then
                                    Dim Token As String
                                    Token = ReturnData.access_token
                                    Dim client As New RestClient
                                    ' The status request uses the same base address as the login,
                                    ' and its Resource below picks the path.
                                    client.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")

                                    Dim request As New RestRequest(Method.POST)
                                    ' "orders/status" is joined to the base address, just as
                                    ' "token" was for the login.
                                    request.Resource = "orders/status"
                                    request.AddHeader("content-type", "application/x-www-form-urlencoded")
                                    request.AddHeader("Authorization", "Bearer " + Token)
                                    request.AddHeader("accept", "application/json")
                                    ' The arrival time is added to the message only when the
                                    ' number read from TxTempoEntrega is positive; otherwise a
                                    ' fixed message is sent.
                                    If mCint(RetornaSomenteNumero(TxTempoEntrega.Text), 0) > 0 Then
                                        ' The form body is built by hand with newOrderStatus=5,
                                        ' sendNotification=true and isProcessed=true.
                                        ' RetornaSomenteNumero is called twice, once for the test
                                        ' and once for the text. Example: if it returns "30", the
                                        ' message reads "Pedido Enviado. Tempo de Chegada = 30
                                        ' Minutos."
                                        request.AddParameter("undefined", "internalKey=" & IFoodWabiz.PastaLeitura.Trim & "&newOrderStatus=5&sendNotification=" & "true" & "&additionalMessage=Pedido Enviado. Tempo de Chegada = " & RetornaSomenteNumero(TxTempoEntrega.Text) & " Minutos." & "&isProcessed=true", ParameterType.RequestBody)
                                    Else
                                        ' The fields match the other form body, except that the
                                        ' message carries no time.
                                        request.AddParameter("undefined", "internalKey=" & IFoodWabiz.PastaLeitura.Trim & "&newOrderStatus=5&sendNotification=" & "true" & "&additionalMessage=Seu Pedido Foi Enviado" & "&isProcessed=true", ParameterType.RequestBody)
                                    End If
                                    Dim response1 As IRestResponse = client.Execute(request)
                                    ' The status request accepts 200 to 205, while the login
                                    ' before it needed exactly 200.
                                    If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                        Refresh()
                                        Dim NIdEntrega As Integer
                                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                        If XIFoodSituacao.Trim.Length > 0 Then
                                            IFoodWabiz.Situacao = XIFoodSituacao
                                        Else
                                            IFoodWabiz.Situacao = "E"
                                        End If
                                        ' "W" is the same code the record was looked up with, so
                                        ' the saved record stays findable by that lookup.
                                        IFoodWabiz.AppDelivery = "W"
                                        IFoodWabiz.Expedida = "S"
                                        ' The looked-up record itself is saved, so it keeps its
                                        ' own IdEntrega and other fields. The value read from cell
                                        ' 3 is not written to it.
                                        IFoodWabiz.AtualizarIFood(IFoodWabiz)
                                        ' Sair becomes True only after the login, the status
                                        ' change and the save have all succeeded.
                                        Sair = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "ZENVAFEN" And VCCMToken.Length > 0 Then
                Dim IFoodZENVAFEN As New IFood
                ' The record is looked up with code "C". Its PastaLeitura is used only later, as
                ' codCliente in the customer notice.
                IFoodZENVAFEN = IFoodZENVAFEN.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim(), "C", "", "")
                If Not IFoodZENVAFEN Is Nothing Then
                    ' The token, the function name updateStatus, the order id from cell 10 and the
                    ' new value 5 all go in the query string of a GET.
                    Dim Cliente As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&funcao=updateStatus&pedido=" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "&valor=5")
                    Dim Request As New RestRequest(Method.GET)
                    Dim response As IRestResponse = Cliente.Execute(Request)
                    ' A success status alone is not enough here, because the body text is checked
                    ' next.
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        ' Success needs both a status from 200 to 205 and a body of exactly "OK"
                        ' or "{OK}". Any other body sets Sair False.
                        If response.Content = "OK" Or response.Content = "{OK}" Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                            DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                            Refresh()
                            Dim NIdEntrega As Integer
                            NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim Id As New IFood
                            If XIFoodSituacao.Trim.Length > 0 Then
                                Id.Situacao = XIFoodSituacao
                            Else
                                Id.Situacao = "E"
                            End If
                            Id.IdEntrega = mCint(NIdEntrega, 0)
                            Id.AppDelivery = "C"
                            Id.Expedida = "S"
                            Id.AtualizarIFood(Id)
                            Sair = True
                            ' The customer notice is sent after the local save. Its result does
                            ' not change Sair.
                            Dim ClientPush As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&funcao=pushCliente&msgPush=Pedido Pronto e Enviado - Bon Apetit&titulo=Pedido Pronto e Enviado - " + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "&codCliente=" + IFoodZENVAFEN.PastaLeitura)
                            Dim RequestPush As New RestRequest(Method.GET)
                            Dim responsePush As IRestResponse = ClientPush.Execute(RequestPush)
                            If responsePush.StatusCode >= 200 And responsePush.StatusCode <= 205 Then
                            End If
                        Else
                            ' Any other body text, even when the HTTP status is a success, leaves
                            ' the row and the local record untouched.
                            Sair = False
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Melrelio" Then
                ' All three settings must be non-empty. And evaluates every test here, not only
                ' until the first False.
                If VEmailMelrelio.Length > 0 And VSenhaMelrelio.Length > 0 And VMelrelioNetwork.Length > 0 Then
                    ' As in the "IFoodMerchant" branches, this sets TLS 1.2 for the whole process
                    ' before the login.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' Logs in on every call to get the bearer token for the next request.
                    Dim ClientAuth As New RestClient("https://api.melrelio.app/v1/auth/login")
                    Dim RequestAuth As New RestRequest(Method.POST)
                    RequestAuth.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    ' Email, password and network go as form fields. The network id is sent again
                    ' later as a header.
                    RequestAuth.AddParameter("email", VEmailMelrelio)
                    RequestAuth.AddParameter("password", VSenhaMelrelio)
                    RequestAuth.AddParameter("network", VMelrelioNetwork)
                    Dim ResponseAuth As IRestResponse = ClientAuth.Execute(RequestAuth)
                    ' Only exactly 200 counts as a successful login.
                    If ResponseAuth.StatusCode = HttpStatusCode.OK Then
                        Dim ReturnDataAuth As Melrelio.authentication
                        ' If the reply deserializes to Nothing, reading token throws and the
                        ' method returns False.
                        ReturnDataAuth = JsonConvert.DeserializeObject(Of Melrelio.authentication)(ResponseAuth.Content)
                        If ReturnDataAuth.token.Length > 0 Then
                            ' The path ends in /next, and the request carries no body or status
                            ' value, unlike most other branches.
                            Dim Client As New RestClient("https://api.melrelio.app/v1/order/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/next")
                            Dim Request As New RestRequest(Method.POST)
                            Request.AddHeader("Authorization", "Bearer " + ReturnDataAuth.token)
                            ' The same network id used for the login goes in X-NETWORK-ID on the
                            ' order request.
                            Request.AddHeader("X-NETWORK-ID", VMelrelioNetwork)
                            Dim response As IRestResponse = Client.Execute(Request)
                            If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                Refresh()
                                Dim NIdEntrega As Integer
                                NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                Dim Id As New IFood
                                If XIFoodSituacao.Trim.Length > 0 Then
                                    Id.Situacao = XIFoodSituacao
                                Else
                                    Id.Situacao = "E"
                                End If
                                Id.IdEntrega = mCint(NIdEntrega, 0)
                                ' AppDelivery "A" marks this branch's saves.
                                Id.AppDelivery = "A"
                                Id.Expedida = "S"
                                Id.AtualizarIFood(Id)
                                Sair = True
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Delivery Direto" Then

                ' The order id from cell 10 sits inside the path, followed by /status.
                Dim Client As New RestClient("https://deliverydireto.com.br/admin-api/v1/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/status")
                Dim Request As New RestRequest(Method.PUT)
                Request.AddHeader("Content-Type", "application/json")
                ' The account id and client id headers come from two separate settings, and both
                ' are sent on every call.
                Request.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                Request.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                ' The admin token is used as held in XTokenAdminAPI; this branch does not renew
                ' it.
                Request.AddHeader("Authorization", "Bearer " + XTokenAdminAPI.access_token)

                ' The new status "IN_TRANSIT" is wrapped in an AtualizaStatus object and
                ' serialized with JsonConvert to make the body.
                Dim Status As New DeliveryDiretoNovo.AtualizaStatus
                Status.status = "IN_TRANSIT"
                Dim StatusJson As String
                StatusJson = JsonConvert.SerializeObject(Status)

                Request.AddParameter("undefined", StatusJson, ParameterType.RequestBody)
                Dim response As IRestResponse = Client.Execute(Request)
                Dim Fone As String
                Fone = DataGridView1.Rows(Indice).Cells(8).Value
                ' NIdEntrega is read before the status test because both outcomes below save it.
                Dim NIdEntrega As Integer
                NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                ' Both outcomes colour the row and save locally. Only Sair differs between them.
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    ' AppDelivery "D" is saved by both outcomes, so the local record cannot tell
                    ' an accepted change from a refused one.
                    Id.AppDelivery = "D"
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                Else
                    ' On a refused or failed request the row is still coloured, labelled and saved
                    ' locally with AppDelivery "D". Sair stays False, so the caller sees False and
                    ' the Button7 courier and receipt step below is skipped.
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.AppDelivery = "D"
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = False

                End If
            ElseIf NomeDelivery = "UberEats" Then
                ' Sair becomes True with no request and no local save, so the Button7 courier and
                ' receipt step below still runs for this platform.
                Sair = True
            ElseIf NomeDelivery = "UaiRango" Then
                ' With no stored token the whole branch is skipped and Sair stays False.
                If VTokenUaiRango.Length > 0 Then
                    ' A new login token is fetched on every call. The same token serves both the
                    ' link and the notice requests.
                    Dim ClientLogin As New RestClient("https://www.uairango.com/api2/login")
                    Dim RequestLogin As New RestRequest(Method.POST)
                    ' The stored token is wrapped in TokenLogin and sent as the JSON body. The
                    ' login reply gives the bearer token used for every request below.
                    RequestLogin.AddHeader("Content-Type", "application/json")
                    Dim ObjetoToken As New UaiRango.TokenLogin
                    ObjetoToken.token = VTokenUaiRango
                    RequestLogin.AddParameter("undefined", JsonConvert.SerializeObject(ObjetoToken), ParameterType.RequestBody)
                    Dim ResponseLogin As IRestResponse = ClientLogin.Execute(RequestLogin)
                    ' A failed login stops the branch before any linking, so
                    ' EstabelecimentoVinculado is left as it was.
                    If ResponseLogin.StatusCode >= 200 And ResponseLogin.StatusCode <= 205 Then
                        Dim LoginRet As UaiRango.Login
                        LoginRet = JsonConvert.DeserializeObject(Of UaiRango.Login)(ResponseLogin.Content)
                        If Not LoginRet Is Nothing Then
                            ' The reply must report success and carry a non-blank token before
                            ' either slot is tried.
                            If LoginRet.success Then
                                If mCstr(LoginRet.token).Trim.Length > 0 Then

                                    ' Cell 5 selects one of two store slots, "Token" or "Token1".
                                    ' Each slot has its own link state and ids.
                                    If DataGridView1.Rows(Indice).Cells(5).Value.ToString.Trim = "Token" Then
                                        ' Each slot is linked once. The result is kept in
                                        ' EstabelecimentoVinculado, and a non-empty
                                        ' id_estabelecimento there skips linking on later calls.
                                        If VIdEstabelecimentoUaiRango.Trim.Length > 0 And (EstabelecimentoVinculado Is Nothing OrElse mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length = 0) Then

                                            ' The link path ends with
                                            ' VTokenEstabelecimentoUaiRango. This is a setting
                                            ' separate from the login token and from
                                            ' VIdEstabelecimentoUaiRango, which is only recorded
                                            ' locally.
                                            Dim Client As New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" + VTokenEstabelecimentoUaiRango.Trim)
                                            Dim Request As New RestRequest(Method.POST)
                                            Request.AddHeader("Authorization", "Bearer " + LoginRet.token.Trim)
                                            ' EstabelecimentoVinculado is not local to this
                                            ' method, so what is stored here carries over to later
                                            ' calls and decides whether linking runs again.
                                            Dim response As IRestResponse = Client.Execute(Request)
                                            ' On 200 or 201 the reply is stored. Its
                                            ' id_estabelecimento is set to the configured id only
                                            ' when the reply reports success.
                                            If response.StatusCode = HttpStatusCode.OK Or response.StatusCode = HttpStatusCode.Created Then
                                                EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(response.Content)
                                                If Not EstabelecimentoVinculado Is Nothing Then
                                                    If EstabelecimentoVinculado.success Then
                                                        ' The stored id is the configured
                                                        ' VIdEstabelecimentoUaiRango, not a value read from
                                                        ' the reply.
                                                        EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango
                                                    End If
                                                End If
                                            ElseIf response.StatusCode = HttpStatusCode.BadRequest Then
                                                ' A 400 reply also replaces
                                                ' EstabelecimentoVinculado. Any other status leaves
                                                ' it as it was, which may be Nothing.
                                                EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(response.Content)
                                                If Not EstabelecimentoVinculado Is Nothing Then
                                                    If Not EstabelecimentoVinculado.success Then
                                                        ' A 400 whose message matches "TOKEN JÁ CADASTRADA."
                                                        ' after Trim and ToUpper is treated as already
                                                        ' linked, so the slot is marked the same way as on
                                                        ' success.
                                                        If mCstr(EstabelecimentoVinculado.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA." Then
                                                            EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' If no link was recorded, EstabelecimentoVinculado can
                                        ' still be Nothing here. Reading it then throws and the
                                        ' call returns False. A link left without
                                        ' id_estabelecimento means no notice is sent and Sair
                                        ' stays False.
                                        If VIdEstabelecimentoUaiRango.Trim.Length > 0 And mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length > 0 Then
                                            ' The notify path ends with the cell 10 order id. It
                                            ' uses the same bearer token as the link request.
                                            Dim Client As New RestClient("https://www.uairango.com/api2/auth/pedido/notifica/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                                            Dim Request As New RestRequest(Method.POST)
                                            Request.AddHeader("Content-Type", "application/json")
                                            Request.AddHeader("Authorization", "Bearer " + LoginRet.token.Trim)
                                            Dim response As IRestResponse = Client.Execute(Request)
                                            Dim RetornoNotifica As New UaiRango.Status
                                            ' Success here colours and saves the row with
                                            ' AppDelivery "R". Any other status leaves Sair False.
                                            If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                                DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                                DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                                Refresh()
                                                Dim NIdEntrega As Integer
                                                NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                                Dim Id As New IFood
                                                If XIFoodSituacao.Trim.Length > 0 Then
                                                    Id.Situacao = XIFoodSituacao
                                                Else
                                                    Id.Situacao = "E"
                                                End If
                                                Id.IdEntrega = mCint(NIdEntrega, 0)
                                                ' "R" is the code that both slots save.
                                                Id.AppDelivery = "R"
                                                Id.AtualizarIFood(Id)
                                                Sair = True
                                            End If
                                        End If
                                    End If
                                    ' This is a separate If, not ElseIf. Cell 5 holds one value,
                                    ' so only one slot can run, and a value other than "Token" or
                                    ' "Token1" runs neither.
                                    If DataGridView1.Rows(Indice).Cells(5).Value.ToString.Trim = "Token1" Then
                                        ' The link-once rule is the same as in the first slot, but
                                        ' it uses the 1-suffixed settings and
                                        ' EstabelecimentoVinculado1.
                                        If VIdEstabelecimento1UaiRango.Trim.Length > 0 And (EstabelecimentoVinculado1 Is Nothing OrElse mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length = 0) Then

                                            ' The link path ends with
                                            ' VTokenEstabelecimento1UaiRango, this slot's own
                                            ' establishment token.
                                            Dim Client As New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" + VTokenEstabelecimento1UaiRango.Trim)
                                            Dim Request As New RestRequest(Method.POST)
                                            Request.AddHeader("Authorization", "Bearer " + LoginRet.token.Trim)
                                            Dim response As IRestResponse = Client.Execute(Request)
                                            If response.StatusCode = HttpStatusCode.OK Or response.StatusCode = HttpStatusCode.Created Then
                                                ' The 200 or 201 reply is kept in
                                                ' EstabelecimentoVinculado1, and the id is filled in
                                                ' only when it reports success.
                                                EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(response.Content)
                                                If Not EstabelecimentoVinculado1 Is Nothing Then
                                                    If EstabelecimentoVinculado1.success Then
                                                        EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango
                                                    End If
                                                End If
                                            ElseIf response.StatusCode = HttpStatusCode.BadRequest Then
                                                ' A 400 reply is stored here too, so the
                                                ' already-linked check below can read its message.
                                                EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(response.Content)
                                                If Not EstabelecimentoVinculado1 Is Nothing Then
                                                    If Not EstabelecimentoVinculado1.success Then
                                                        ' Same already-linked rule as in the "Token" slot,
                                                        ' applied to EstabelecimentoVinculado1.
                                                        If mCstr(EstabelecimentoVinculado1.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA." Then
                                                            EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' If no link has been recorded, EstabelecimentoVinculado1
                                        ' can still be Nothing here. Reading it then throws, and
                                        ' the method returns False.
                                        If VIdEstabelecimento1UaiRango.Trim.Length > 0 And mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length > 0 Then
                                            ' Same notify request as the first slot, for the same
                                            ' cell 10 order id.
                                            Dim Client As New RestClient("https://www.uairango.com/api2/auth/pedido/notifica/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                                            Dim Request As New RestRequest(Method.POST)
                                            Request.AddHeader("Content-Type", "application/json")
                                            Request.AddHeader("Authorization", "Bearer " + LoginRet.token.Trim)
                                            Dim response As IRestResponse = Client.Execute(Request)
                                            Dim RetornoNotifica As New UaiRango.Status
                                            If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                                DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                                DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                                Refresh()
                                                Dim NIdEntrega As Integer
                                                NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                                Dim Id As New IFood
                                                If XIFoodSituacao.Trim.Length > 0 Then
                                                    Id.Situacao = XIFoodSituacao
                                                Else
                                                    Id.Situacao = "E"
                                                End If
                                                Id.IdEntrega = mCint(NIdEntrega, 0)
                                                Id.AppDelivery = "R"
                                                Id.Expedida = "S"
                                                Id.AtualizarIFood(Id)
                                                Sair = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Delivery Much" Then
                'PREPARAR PEDIDO
                If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                    ' All four credential settings must be non-empty. And evaluates every one of
                    ' them.
                    Dim Url As String
                    Url = "https://auth.deliverymuch.com.br/oauth/token/"
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim client As New RestClient(Url)
                    Dim Request As New RestRequest(Method.POST)
                    Dim Token As New DeliveryMuch.Jsontoken
                    ' This is a password grant with scope offline_access. Unlike the "Wabiz"
                    ' login, the fields go as a JSON body, not as form fields.
                    Token.grant_type = "password"
                    Token.client_id = VDeliveryMuchClientID.Trim
                    ' Line breaks are removed as well as outer spaces. Example: "abc" & vbCrLf &
                    ' "def" is sent as "abcdef".
                    Token.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbCrLf, "")
                    Token.username = VDeliveryMuchUserName.Trim
                    Token.password = VDeliveryMuchPassword.Trim
                    Token.scope = "offline_access"
                    Dim jsonToken As String

                    jsonToken = JsonConvert.SerializeObject(Token)
                    ' RestSharp uses the name of a RequestBody parameter as the body's content
                    ' type, so the JSON goes as application/json.
                    Request.AddParameter("application/json", jsonToken, ParameterType.RequestBody)
                    Dim response As IRestResponse = client.Execute(Request)
                    Dim RRetorno As DeliveryMuch.token
                    ' RRetorno starts as an empty token object and is replaced only when the token
                    ' request succeeds.
                    RRetorno = New DeliveryMuch.token
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        RRetorno = JsonConvert.DeserializeObject(Of DeliveryMuch.token)(response.Content)
                        If Not RRetorno Is Nothing Then
                            ' An empty access_token skips the order request. If it is Nothing,
                            ' Length throws and the method returns False.
                            If RRetorno.access_token.Length > 0 Then
                                ' The order path is the cell 10 id followed by /ready, and the
                                ' request is sent as a PATCH with no body.
                                Dim client1 As New RestClient("https://api.deliverymuch.com.br/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready")
                                Dim request1 As New RestRequest(Method.PATCH)
                                ' The bearer token is the one just obtained. It is not kept after
                                ' this call, so every call logs in again.
                                request1.AddHeader("Authorization", "Bearer " + RRetorno.access_token)
                                Dim response1 As IRestResponse = client1.Execute(request1)
                                If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                    Refresh()
                                    Dim NIdEntrega As Integer
                                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                    Dim Id As New IFood
                                    If XIFoodSituacao.Trim.Length > 0 Then
                                        Id.Situacao = XIFoodSituacao
                                    Else
                                        Id.Situacao = "E"
                                    End If
                                    Id.AppDelivery = "M"
                                    Id.IdEntrega = mCint(NIdEntrega, 0)
                                    ' From this branch on, the platform order id from cell 10 is
                                    ' also saved in IdDelivery.
                                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                                    Id.Expedida = "S"
                                    Id.AtualizarIFood(Id)
                                    Sair = True
                                End If

                            End If
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "ByFood" And VTokenByFood.Trim.Length > 0 Then
                ' This is the same endpoint as the "PedeAgora" branch. Only the token and the
                ' saved AppDelivery ("B" here, "G" there) differ.
                Dim Cliente As New RestClient("https://byfood.com.br/api/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/statuses/dispatch.json")
                Dim Request As New RestRequest(Method.POST)
                ' The bearer value is the stored VTokenByFood as it is, with no login step.
                Request.AddHeader("Authorization", "Bearer " + VTokenByFood)

                Dim response As IRestResponse = Cliente.Execute(Request)
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    ' "B" is what separates these saves from the "PedeAgora" ones, which use the
                    ' same endpoint.
                    Id.AppDelivery = "B"
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                End If
            ElseIf NomeDelivery = "PediZap" Then
                If VTokenPediZap.Length > 0 And VURLPediZap.Length > 0 Then
                    ' The base address comes from VURLPediZap, so both VURLPediZap and
                    ' VTokenPediZap must be set.
                    Dim Cliente As New RestClient(VURLPediZap + "/api/pedido/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    ' PUT to the order resource, with the new status sent as the body.
                    Dim Request As New RestRequest(Method.PUT)
                    ' The token is the whole Authorization value, with no "Bearer " prefix.
                    Request.AddHeader("Authorization", VTokenPediZap)
                    Request.AddHeader("Accept", "text/json")
                    Request.AddParameter("status", "5", ParameterType.RequestBody)
                    Dim response As IRestResponse = Cliente.Execute(Request)
                    ' Only 200 counts here, not the 200 to 205 range used elsewhere.
                    If response.StatusCode = HttpStatusCode.OK Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        ' "Z" marks this branch's saves, along with the cell 10 order id in
                        ' IdDelivery.
                        Id.AppDelivery = "Z"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    End If
                End If
            ElseIf NomeDelivery = "AnotaAi" Then
                ' For this caller and these two store codes no request is sent: the row is
                ' coloured red and the status is saved locally. Every other call posts to the
                ' platform.
                If OrigemChamadaDaFuncao = "ProcuraEntregasParaCancelarExpedirFinalizar" And (VCodLoja = 2767 Or VCodLoja = 2952) Then


                    ' This local-only path colours the row red, not lime.
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    ' "T" is the same code the request path below saves, so both paths produce the
                    ' same kind of local record.
                    Id.AppDelivery = "T"
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    ' Sair is True, but the origin here is
                    ' "ProcuraEntregasParaCancelarExpedirFinalizar", not "Button7", so the courier
                    ' and receipt step below does not run.
                    Sair = True
                Else
                    ' On this path an empty VAnotaAiToken sends nothing and leaves Sair False.
                    If VAnotaAiToken.Length > 0 Then

                        ' The order id from cell 10 is appended to the ready route, and the
                        ' request carries no body.
                        Dim ClienteX As New RestClient("https://api-parceiros.anota.ai/partnerauth/order/ready/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                        Dim RequestX As New RestRequest(Method.POST)
                        ' The token is the whole Authorization value, with no "Bearer " prefix.
                        RequestX.AddHeader("Authorization", VAnotaAiToken)
                        RequestX.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        Dim responseX As IRestResponse = ClienteX.Execute(RequestX)
                        If responseX.StatusCode >= 200 And responseX.StatusCode <= 205 Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                            DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                            Refresh()
                            Dim NIdEntrega As Integer
                            NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim Id As New IFood
                            If XIFoodSituacao.Trim.Length > 0 Then
                                Id.Situacao = XIFoodSituacao
                            Else
                                Id.Situacao = "E"
                            End If
                            ' The saved fields match the local-only path above, except that the
                            ' row is lime instead of red.
                            Id.AppDelivery = "T"
                            Id.IdEntrega = mCint(NIdEntrega, 0)
                            Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                            Id.Expedida = "S"
                            Id.AtualizarIFood(Id)
                            Sair = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Rappi" Then
                If TokenRappi.Length > 0 Then
                    ' This empty client is always replaced by one of the two host choices below.
                    Dim ClienteX As New RestClient
                    ' Only the exact text "Produçao" selects the production host. Any other
                    ' ComboBox2 text, including empty, goes to the development host. The
                    ' "AiqFome", "Americanas", "Goomer" and "CardapioWeb" branches use the same
                    ' rule.
                    If ComboBox2.Text = "Produçao" Then
                        ClienteX = New RestClient("https://services.rappi.com.br/api/v2/restaurants-integrations-public-api/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready-for-pickup")
                    Else
                        ClienteX = New RestClient("https://microservices.dev.rappi.com/api/v2/restaurants-integrations-public-api/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready-for-pickup")


                    End If
                    Dim RequestX As New RestRequest(Method.POST)
                    ' The bearer token goes in x-authorization, not in Authorization.
                    RequestX.AddHeader("x-authorization", "Bearer " + TokenRappi)
                    ' The request has no body. The route alone marks the order ready for pickup.
                    RequestX.AddHeader("Content-Type", "application/json")
                    Dim responseX As IRestResponse = ClienteX.Execute(RequestX)
                    If responseX.StatusCode >= 200 And responseX.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        ' AppDelivery "X" and the cell 10 id are saved only after the platform
                        ' accepted the change.
                        Id.AppDelivery = "X"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    End If
                End If
            ElseIf NomeDelivery = "PedZap" Then
                If VTokenPedZap.Length > 0 Then

                    ' The order id from cell 10 ends the status path, and the request is sent as a
                    ' PUT.
                    Dim ClienteX As New RestClient("https://www.deeliv.app/apiv1/pedidos_status/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Dim RequestX As New RestRequest(Method.PUT)
                    RequestX.AddHeader("Accept", "application/json")
                    RequestX.AddHeader("Content-Type", "application/json")
                    ' The token goes in the Auth-Token header, with no prefix and no Authorization
                    ' header.
                    RequestX.AddHeader("Auth-Token", VTokenPedZap)
                    Dim ParametroBody As New PedZap.ParametroBody
                    ' The body carries ped_status "PRE" and ent_id "1", and both are sent as
                    ' strings.
                    ParametroBody.ped_status = "PRE"
                    ParametroBody.ent_id = "1"
                    Dim ParametroBodyString As String
                    ParametroBodyString = JsonConvert.SerializeObject(ParametroBody)
                    ' The name "application/json" makes the serialized object the JSON body,
                    ' following the same rule noted in the "Delivery Much" branch.
                    RequestX.AddParameter("application/json", ParametroBodyString, ParameterType.RequestBody)
                    Dim responseX As IRestResponse = ClienteX.Execute(RequestX)
                    If responseX.StatusCode >= 200 And responseX.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        ' "L" marks this branch's saves.
                        Id.AppDelivery = "L"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    End If
                End If
            ElseIf NomeDelivery = "ELREBEX" Then
                ' An empty VCINNDIChave makes the whole branch do nothing, including the
                ' local-only path for the two store codes.
                If VCINNDIChave.Length > 0 Then
                    ' This is the same shortcut as in the "AnotaAi" branch, but here it applies
                    ' only when VCINNDIChave is non-empty.
                    If OrigemChamadaDaFuncao = "ProcuraEntregasParaCancelarExpedirFinalizar" And (VCodLoja = 2767 Or VCodLoja = 2952) Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        Id.AppDelivery = "Q"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        ' As in "AnotaAi", the origin is not "Button7" here, so no courier or
                        ' receipt step follows.
                        Sair = True
                    Else

                        ' The key and order number travel in the query string of a POST with no
                        ' body.
                        Dim Cliente As New RestClient("https://elrebex.com.br/api/status_pedido.php?status=ENTREGA&chave=" + VCINNDIChave + "&numeropedido=" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                        ' The status value ENTREGA is one of the query parameters.
                        Dim Request As New RestRequest(Method.POST)
                        Dim response As IRestResponse = Cliente.Execute(Request)
                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                            ' Unlike most branches, success here colours the row red, as do the
                            ' shortcut above and both "AiqFome" paths.
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                            Refresh()
                            Dim NIdEntrega As Integer
                            NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim Id As New IFood
                            If XIFoodSituacao.Trim.Length > 0 Then
                                Id.Situacao = XIFoodSituacao
                            Else
                                Id.Situacao = "E"
                            End If
                            ' Both paths of this branch save "Q" with the cell 10 id, so the local
                            ' record does not show whether a request was sent.
                            Id.AppDelivery = "Q"
                            Id.IdEntrega = mCint(NIdEntrega, 0)
                            Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                            Id.Expedida = "S"
                            Id.AtualizarIFood(Id)
                            Sair = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "AiqFome" Then
                ' Cell 5 picks the token for this row: "Token" uses VToken, "Token1" uses VToken1.
                ' Both Ifs are tested, but the cell holds one value, so at most one request is
                ' sent. A missing token or token data skips that account's request.
                If VToken IsNot Nothing AndAlso VToken.data IsNot Nothing AndAlso mCstr(VToken.data.access_token).Length > 0 AndAlso DataGridView1.Rows(Indice).Cells(5).Value.ToString.Trim = "Token" Then
                    ' This branch sends whatever access token VToken holds. It checks only that
                    ' the token is non-empty, and neither refreshes it nor reads DataHoraExpira.
                    Dim Cliente As New RestClient
                    If ComboBox2.Text = "Produçao" Then
                        Cliente = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-ready")
                    Else
                        Cliente = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-ready")
                    End If

                    Dim Request As New RestRequest(Method.POST)
                    Request.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                    Request.AddHeader("Content-Type", "application/json")
                    Request.AddHeader("Accept", "application/json")
                    ' This Aiq-User-Agent value differs from the one sent when stores are listed.
                    Request.AddHeader("Aiq-User-Agent", "appentregas (contato@appentregas.example)")

                    Dim Pedido As New AiqFome.OrderID
                    ' order_id is the trimmed cell 10 text. It is serialized to JSON and sent as
                    ' the request body.
                    Pedido.order_id = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Dim PedidoJson As String
                    PedidoJson = JsonConvert.SerializeObject(Pedido)
                    Request.AddParameter("application/x-www-form-urlencoded", PedidoJson, ParameterType.RequestBody)
                    Dim response As IRestResponse = Cliente.Execute(Request)

                    ' On success the row is coloured red, and AppDelivery "F" is saved with the
                    ' cell 10 id.
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)

                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        Id.AppDelivery = "F"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    End If
                End If
                ' The "Token1" slot uses VToken1, the second account's token, such as the one
                ' Button13_Click stores.
                If VToken1 IsNot Nothing AndAlso VToken1.data IsNot Nothing AndAlso mCstr(VToken1.data.access_token).Length > 0 AndAlso DataGridView1.Rows(Indice).Cells(5).Value.ToString.Trim = "Token1" Then
                    Dim Cliente As New RestClient
                    If ComboBox2.Text = "Produçao" Then
                        Cliente = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-ready")
                    Else
                        Cliente = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-ready")
                    End If

                    Dim Request As New RestRequest(Method.POST)
                    ' As in the first slot, VToken1's access token is used with no expiry check.
                    Request.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                    Request.AddHeader("Content-Type", "application/json")
                    Request.AddHeader("Accept", "application/json")
                    Request.AddHeader("Aiq-User-Agent", "appentregas (contato@appentregas.example)")

                    Dim Pedido As New AiqFome.OrderID
                    Pedido.order_id = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Dim PedidoJson As String
                    PedidoJson = JsonConvert.SerializeObject(Pedido)
                    Request.AddParameter("application/x-www-form-urlencoded", PedidoJson, ParameterType.RequestBody)
                    Dim response As IRestResponse = Cliente.Execute(Request)

                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)

                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        Id.AppDelivery = "F"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    End If
                End If
            ElseIf NomeDelivery = "PedeAgora" And VTokenPedeAgora.Trim.Length > 0 Then
                ' Same endpoint as the "ByFood" branch, with VTokenPedeAgora and AppDelivery "G".
                Dim Cliente As New RestClient("https://byfood.com.br/api/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/statuses/dispatch.json")
                ' The request is built the same way as in the "ByFood" branch, with only the token
                ' and the saved code changed.
                Dim Request As New RestRequest(Method.POST)
                Request.AddHeader("Authorization", "Bearer " + VTokenPedeAgora)
                Dim response As IRestResponse = Cliente.Execute(Request)
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    ' "G" is what separates these saves from the "ByFood" ones.
                    Id.AppDelivery = "G"
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                End If
            ElseIf NomeDelivery = "Americanas" And TokenAmericanas.Trim.Length > 0 Then

                Dim UrlEnvio As String
                If ComboBox2.Text = "Produçao" Then
                    ' The store id VStore_Id1_Americanas is part of the path, so it must be set,
                    ' along with TokenAmericanas.
                    UrlEnvio = "https://merchant.api.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready"
                Else
                    ' Any ComboBox2 text other than "Produçao" goes to the other host, with the
                    ' same path shape.
                    UrlEnvio = "https://plataforma.guaxinim.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready"
                End If

                ' The full address is built first, and the client gets it whole.
                Dim Cliente As New RestClient(UrlEnvio)
                Dim Request As New RestRequest(Method.POST)
                Request.AddHeader("Authorization", "Bearer " + TokenAmericanas)
                Request.AddHeader("Accept", "application/json")
                Request.AddHeader("Content-Type", "application/json")
                Dim envio As New Americanas.EnvioTipoVeiculo
                ' The body sets vehicle_type_for_delivery to "NORMAL" for every order.
                envio.vehicle_type_for_delivery = "NORMAL"
                Dim ParamEnvioString As String
                ParamEnvioString = JsonConvert.SerializeObject(envio)
                Request.AddParameter("undefined", ParamEnvioString, ParameterType.RequestBody)
                Dim response As IRestResponse = Cliente.Execute(Request)
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    ' "S" marks this branch's saves.
                    Id.AppDelivery = "S"
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                End If
            ElseIf NomeDelivery = "Meu Cardapio" Then
                ' The token is fetched only when it is missing; an existing one is reused without
                ' checking expiry. If RetornaTokenMeuCardapio leaves XTokenMeuCardapio as Nothing,
                ' the next line throws and the call returns False.
                If XTokenMeuCardapio Is Nothing OrElse mCstr(XTokenMeuCardapio.access_token).Trim.Length = 0 Then
                    ' RetornaTokenMeuCardapio is called with no arguments, and its result is not
                    ' used. Only XTokenMeuCardapio is checked afterwards.
                    RetornaTokenMeuCardapio()

                End If
                ' If a token is still missing after the attempt above, nothing is sent and Sair
                ' stays False.
                If mCstr(XTokenMeuCardapio.access_token).Trim.Length > 0 Then
                    ' The base address is VUrlMeuCardapio, and both status requests use the same
                    ' path.
                    Dim Cliente As New RestClient(VUrlMeuCardapio + "/api/v1/pedidos/status")
                    Dim Request As New RestRequest(Method.PUT)
                    Request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    Request.AddHeader("Authorization", "Bearer " + XTokenMeuCardapio.access_token)
                    ' The form body is written by hand: codigo is the cell 10 order id and status
                    ' is "pronto".
                    Request.AddParameter("undefined", "codigo=" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "&status=pronto&undefined=", ParameterType.RequestBody)
                    Dim response As IRestResponse = Cliente.Execute(Request)
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                        Dim Retorno As MeuCardapio.RetornaStatus
                        ' If the reply deserializes to Nothing, reading sucesso throws and the
                        ' method returns False.
                        Retorno = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaStatus)(response.Content)
                        ' There are two status changes in order: "pronto" first, then
                        ' "saiuParaEntrega" only if the first reports sucesso. If the second is
                        ' refused, the platform keeps "pronto" and nothing is saved locally.
                        If mBool(Retorno.sucesso) Then
                            ' The second request repeats the first, with only the status value
                            ' changed to "saiuParaEntrega".
                            Dim Cliente1 As New RestClient(VUrlMeuCardapio + "/api/v1/pedidos/status")
                            Dim Request1 As New RestRequest(Method.PUT)
                            Request1.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                            Request1.AddHeader("Authorization", "Bearer " + XTokenMeuCardapio.access_token)
                            Request1.AddParameter("undefined", "codigo=" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "&status=saiuParaEntrega&undefined=", ParameterType.RequestBody)
                            Dim response1 As IRestResponse = Cliente1.Execute(Request1)
                            If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                                ' Retorno is overwritten with the second reply, so any message
                                ' shown below comes from the second step.
                                Retorno = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaStatus)(response1.Content)
                                If mBool(Retorno.sucesso) Then
                                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                                    Refresh()
                                    Dim NIdEntrega As Integer
                                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                                    Dim Id As New IFood
                                    If XIFoodSituacao.Trim.Length > 0 Then
                                        Id.Situacao = XIFoodSituacao
                                    Else
                                        Id.Situacao = "E"
                                    End If
                                    ' "J" and the cell 10 id are saved only when both status steps
                                    ' have reported success.
                                    Id.AppDelivery = "J"
                                    Id.IdEntrega = mCint(NIdEntrega, 0)
                                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                                    Id.Expedida = "S"
                                    Id.AtualizarIFood(Id)
                                    Sair = True
                                ElseIf Not Retorno.data Is Nothing Then

                                    ' Timer2 keeps ticking while the modal box is open. It is
                                    ' disabled afterwards, whatever its state was before.
                                    Timer2.Enabled = True
                                    ' The platform's own status text is shown. When sucesso is
                                    ' false and data is Nothing, the refusal is not reported.
                                    MsgBox("Status: " + mCstr(Retorno.data.status), MsgBoxStyle.Critical)
                                    Timer2.Enabled = False
                                End If
                            End If
                        ElseIf Not Retorno.data Is Nothing Then
                            ' Same as above, for a refused "pronto" step.
                            Timer2.Enabled = True
                            ' In this case the second request was never sent.
                            MsgBox("Status: " + mCstr(Retorno.data.status), MsgBoxStyle.Critical)
                            Timer2.Enabled = False
                        End If

                    End If
                End If
            ElseIf NomeDelivery = "Goomer" Then
                ' Nothing is sent unless AutorizaTokenGoomer returns True. The key it leaves in
                ' XRetornoToken is sent as x-api-key.
                If AutorizaTokenGoomer() Then
                    ' The client is always assigned by one of the two host choices below before it
                    ' is used.
                    Dim Cliente As RestClient
                    If ComboBox2.Text = "Produçao" Then
                        Cliente = New RestClient("https://api-integration.goomer.app/orders/v1.1/update/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)

                    Else
                        Cliente = New RestClient("https://api-integration.goomer.ninja/orders/v1.1/update/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    End If
                    Dim Request As New RestRequest(Method.POST)
                    ' x-api-key is the only authentication header sent.
                    Request.AddHeader("x-api-key", XRetornoToken.authToken)
                    Dim AtualizaStatusPedido As New Goomer.AtualizaStatusPedido
                    ' The status "delivering" is serialized to JSON and sent as the body.
                    AtualizaStatusPedido.status = "delivering"
                    Dim jsonStatus As String
                    jsonStatus = JsonConvert.SerializeObject(AtualizaStatusPedido)
                    Request.AddParameter("application/json", jsonStatus, ParameterType.RequestBody)
                    Dim response As IRestResponse = Cliente.Execute(Request)
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                        DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                        Refresh()
                        Dim NIdEntrega As Integer
                        NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim Id As New IFood
                        If XIFoodSituacao.Trim.Length > 0 Then
                            Id.Situacao = XIFoodSituacao
                        Else
                            Id.Situacao = "E"
                        End If
                        Id.AppDelivery = "V"
                        Id.IdEntrega = mCint(NIdEntrega, 0)
                        Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        Id.Expedida = "S"
                        Id.AtualizarIFood(Id)
                        Sair = True
                    ElseIf response.StatusCode = HttpStatusCode.Unauthorized Then
                        ' After a 401 the held key is blanked and Sair stays False. No retry is
                        ' made during this call.
                        XRetornoToken.authToken = ""
                    End If
                End If
            ElseIf NomeDelivery = "CardapioWeb" And VTokenCardapioWeb.Trim.Length > 0 Then


                Dim Cliente As RestClient
                If ComboBox2.Text = "Produçao" Then
                    ' Only the exact text "Produçao" picks this host. Any other text, including
                    ' empty, picks the sandbox host.
                    Cliente = New RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready")
                Else
                    Cliente = New RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders/" + DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim + "/ready")
                End If
                ' POST with no body to the order's /ready route.
                Dim Request As New RestRequest(Method.POST)
                Request.AddHeader("Accept", "application/json")
                ' The key goes in X-API-KEY; no Authorization header is sent.
                Request.AddHeader("X-API-KEY", VTokenCardapioWeb)

                Dim response As IRestResponse = Cliente.Execute(Request)
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Lime
                    DataGridView1.Rows(Indice).Cells(2).Value = "Expedida"
                    Refresh()
                    Dim NIdEntrega As Integer
                    NIdEntrega = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim Id As New IFood
                    If XIFoodSituacao.Trim.Length > 0 Then
                        Id.Situacao = XIFoodSituacao
                    Else
                        Id.Situacao = "E"
                    End If
                    ' This branch saves AppDelivery "1".
                    Id.AppDelivery = "1"
                    Id.IdEntrega = mCint(NIdEntrega, 0)
                    ' The platform order id from cell 10 is saved with AppDelivery "1".
                    Id.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Id.Expedida = "S"
                    Id.AtualizarIFood(Id)
                    Sair = True
                End If
            End If
            ' Recording the courier and issuing the fiscal receipt happen only for calls from
            ' "Button7" with a positive CodigoEntregador, and only once Sair is True. Other
            ' callers only change the platform status and the local record. Store code 3035 skips
            ' this whole step.
            If Sair = True And OrigemChamadaDaFuncao = "Button7" And CodigoEntregador > 0 Then
                ' For store 3035 the platform change and the local save above still happen. Only
                ' the courier and receipt step is skipped.
                If VCodLoja <> 3035 Then

                    ' The local dispatch is recorded first. The receipt is attempted only if that
                    ' call returns True and CheckCFe is ticked. The receipt is keyed by
                    ' ZIdEntrega, not by any grid cell.
                    If New Entrega().ExpedirEntrega(DataGridView1.Rows(Indice).Cells(8).Value.ToString.Trim, CodigoEntregador) Then
                        ' CheckCFe is read at this moment. If it is unticked, the dispatch is
                        ' recorded but no receipt is issued.
                        If CheckCFe.Checked Then
                            Dim Cupom As New CupomFiscal
                            Dim TipoEquiFiscal As String
                            ' The equipment type comes back as a string and is compared exactly,
                            ' so a different spelling such as "sat" issues nothing.
                            TipoEquiFiscal = Cupom.RetornaTipoEquipamentoFiscal
                            Dim SatGerado As Boolean = False
                            Dim NFCeGerada As Boolean = False
                            ' Only "SAT" and "NFCe" issue a receipt. Any other equipment type
                            ' issues none, and Sair stays True.
                            If TipoEquiFiscal = "SAT" Then
                                ' The result this method returns does not depend on whether the
                                ' receipt was generated, since neither flag is read afterwards.
                                Cupom.GerarRegistroSat(ZIdEntrega, SatGerado)
                            ElseIf TipoEquiFiscal = "NFCe" Then
                                ' The NFCe receipt is also keyed by ZIdEntrega. It is issued only
                                ' when the equipment type is exactly "NFCe".
                                Cupom.GerarRegistroNFCe(ZIdEntrega, NFCeGerada)
                            End If
                        End If
                    End If
                End If

            End If
            ' Sair is the only result. After an exception the function returns Sair as it stood,
            ' so an order the platform already accepted still returns True.
            Return Sair
        Catch ex As Exception
        End Try
        ' This line is reached only through the Catch, because the Try always returns before it.
        ' The empty Catch shows no message for the exception.
        Return Sair
    End Function


End Class
