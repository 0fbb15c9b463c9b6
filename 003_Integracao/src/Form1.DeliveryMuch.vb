' Pulls orders from the Delivery Much API into the local delivery records and mirrors each step in
' two grids: DataGridView1 for orders and DataGridRequisicao for request results. With a JSON
' argument it imports the order text directly, with no network calls. Otherwise it obtains or
' reuses an OAuth token, marks the store online once, and fetches open orders and then cancelled
' ones. Each open order goes through receive, operator or automatic approval, accept, a detail
' fetch for the phone, delivery insertion and an IFood record. Cancelled orders are matched to
' stored IFood records so the linked delivery can be cancelled. The token, its regeneration flag
' and the store-online flag persist between calls.
Imports System.IO
Imports System.Net
Imports RestSharp
Imports System.Linq
Imports Newtonsoft.Json
Imports Integracao.VRDeliveryModel
Imports JWT
Imports JWT.Serializers
Imports JWT.Algorithms
Imports Integracao.WebMania

Partial Public Class Form1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Works in one of two modes. A non-empty ArqJson imports the orders in that text. An empty one
    ''' polls the API. Every failure, thrown or reported, ends as a red row in DataGridRequisicao
    ''' instead of reaching the caller.
    ''' </summary>
    Public Function ProcuraPedidosPendentesDeliveryMuch(Optional ByVal ArqJson As String = "")
        ' Static, so the token survives between calls on the same form instance. That lets a poll
        ' reuse the token it obtained on an earlier call.
        Static DeliveryMuchToken As New DeliveryMuch.token
        ' Starts True, so the first call always requests a token. Later failures set it back to
        ' True so that the next call requests a fresh token instead of reusing the cached one.
        Static RegerarToken As Boolean = True

        Try
            Dim FerramentasIntegracao As New DeliveryMuch.Funcoes
            ' A non-empty argument is treated as order JSON already in hand, for example a saved
            ' file. Nothing is received or accepted on the platform in this branch.
            If ArqJson.Length > 0 Then
                Dim Pedido As New DeliveryMuch.Orders
                ' Text wrapped in square brackets is read as a list, and only its first element is
                ' imported. An empty list leaves Pedido as the freshly created, empty Orders
                ' object.
                If Mid(ArqJson, 1, 1) = "[" And Microsoft.VisualBasic.Right(ArqJson, 1) = "]" Then
                    Dim PedList As List(Of DeliveryMuch.Orders) = JsonConvert.DeserializeObject(Of List(Of DeliveryMuch.Orders))(ArqJson)
                    If PedList.Count > 0 Then
                        Pedido = PedList.Item(0)
                    End If
                Else
                    Pedido = JsonConvert.DeserializeObject(Of DeliveryMuch.Orders)(ArqJson)
                End If
                ' Each doc in the Orders object is one order. Each one becomes a separate delivery
                ' row.
                If Pedido IsNot Nothing AndAlso Pedido.docs.Count > 0 Then
                    For Each pd In Pedido.docs
                        Dim Num = pd.code
                        Dim XEntrega As New Entrega
                        Dim TMoventra As New List(Of MovEntra)
                        Dim xCliente As New Clientes
                        ' Fills the three objects passed by reference (delivery, item list and
                        ' customer) from the order, before anything is inserted.
                        FerramentasIntegracao.RetornaEntregaDeliveryMuch(pd, XEntrega, TMoventra, xCliente)
                        Dim IdEntrega As Int64 = 0
                        Dim NumEntrega As Int64 = 0
                        ' The flag after TMoventra is True here but False in the automatic path.
                        ' Apart from that, the two calls pass the same arguments.
                        NumEntrega = XEntrega.InsereEntrega(XEntrega, IdEntrega, TMoventra, True, False, False, False, False, Nothing, False, False, False, False, False, True, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                        ' IdEntrega is passed into InsereEntrega and only a positive value
                        ' afterwards counts as success. A failed insert therefore adds no row and
                        ' produces no message in this mode.
                        If IdEntrega > 0 Then
                            xCliente.AtualizaTelefoneCliente(xCliente)
                            ' The column that the automatic path fills with the order code holds
                            ' the text for manual integration here, and no JSON column is added.
                            DataGridView1.Rows.Add(False, "Delivery Much", "Integrada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now().ToShortDateString & " " & Now().ToShortTimeString, pd.id, " ", "Integração Manual", IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Refresh()
                            ' Selects the new last row first, so that ExibeEntrega receives that
                            ' row's index.
                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                        End If
                    Next
                End If
            Else
                ' This is reset to False on every call. It only decides whether the order list just
                ' fetched is saved to a file.
                Dim TesteSemAprovarPedidos = False
                ' All four credentials must be non-empty. If any one is blank, the call only logs
                ' the missing-configuration message and makes no request.
                If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                    Dim lCdStatus As Integer = 0
                    Dim rsValidaTeste As IRestResponse
                    ' Reuses the cached token only when no regeneration is pending and more than
                    ' 180 seconds of validity remain. For example, a token given expires_in 3600
                    ' at 10:00:00 is reused until just before 10:57:00, and a new one is requested
                    ' after that.
                    If RegerarToken = False AndAlso DeliveryMuchToken IsNot Nothing AndAlso mCstr(DeliveryMuchToken.access_token).Trim.Length > 0 AndAlso mCdate(DeliveryMuchToken.DataExpiracao).Trim.Length > 0 AndAlso DeliveryMuchToken.DataExpiracao > Now().AddSeconds(180) Then
                        ' A reused token is treated as a successful token response. That lets the
                        ' shared status check below pass without a new request.
                        lCdStatus = 200
                        RegerarToken = False
                    Else
                        ' Sets the process-wide protocol to TLS 1.2 before the first HTTPS call of
                        ' this path. It also applies to every later request the process makes.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim rsToken = New RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                        Dim rqToken = New RestRequest(Method.POST)
                        Dim m As New DeliveryMuch.Jsontoken
                        m.grant_type = "password"
                        m.client_id = VDeliveryMuchClientID.Trim
                        ' Line breaks are stripped from the secret, so a value stored with a
                        ' trailing CRLF still matches.
                        m.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbCrLf, "")
                        m.username = VDeliveryMuchUserName.Trim
                        m.password = VDeliveryMuchPassword.Trim
                        m.scope = "offline_access"
                        Dim json As String = JsonConvert.SerializeObject(m)
                        ' The credentials go as a JSON body, using the password grant with
                        ' offline_access scope.
                        rqToken.AddParameter("application/json", json, ParameterType.RequestBody)
                        rsValidaTeste = rsToken.Execute(rqToken)
                        lCdStatus = rsValidaTeste.StatusCode
                        ' Any status from 200 to 205 counts as success here and in every later
                        ' check in this method. For example, 204 passes and 206 does not.
                        If lCdStatus >= 200 And lCdStatus <= 205 Then
                            DeliveryMuchToken = JsonConvert.DeserializeObject(Of DeliveryMuch.token)(rsValidaTeste.Content)
                            RegerarToken = False
                            ' The expiry comes from the local clock when the response arrives plus
                            ' expires_in. It is not read from the token itself.
                            DeliveryMuchToken.DataExpiracao = Now().AddSeconds(mCint(DeliveryMuchToken.expires_in, 0))
                        End If
                    End If
                    ' Reached after a reused token, with 200, or after a real request. The failure
                    ' branch below therefore always has a response to report.
                    If lCdStatus >= 200 And lCdStatus <= 205 Then
                        If DeliveryMuchToken IsNot Nothing Then
                            If DeliveryMuchToken.access_token.Length > 0 Then
                                ' The online call happens only until it first succeeds. After that
                                ' the shared flag stays True and later calls go straight to
                                ' fetching orders.
                                If VLojaDeliveryMuchAberta = False Then
                                    Dim jsonSerializer = New JsonNetSerializer
                                    Dim dateTimeProvider = New UtcDateTimeProvider
                                    Dim Validator = New JwtValidator(jsonSerializer, dateTimeProvider)
                                    Dim urlEncoder = New JwtBase64UrlEncoder
                                    Dim Algo = New HMACSHA256Algorithm
                                    ' Decodes the access token's payload to JSON. The namespaced
                                    ' claim key is renamed to "user" so it deserializes into the
                                    ' user property of user_claims.
                                    Dim claim = JsonConvert.DeserializeObject(Of DeliveryMuch.user_claims)(JwtDecoderExtensions.Decode(
                                                                             New JwtDecoder(jsonSerializer, Validator, urlEncoder, Algo), DeliveryMuchToken.access_token).Replace("https://deliverymuch.com.br/user_claims", "user"))
                                    If claim IsNot Nothing Then
                                        If claim.user IsNot Nothing Then
                                            If claim.user.companies IsNot Nothing Then
                                                If claim.user.companies.Count > 0 Then
                                                    ' Only the first company listed in the token's
                                                    ' claims is switched online.
                                                    Dim rsCompanies = New RestClient("https://api.deliverymuch.com.br/companies/" & claim.user.companies.Item(0).ToString.Trim & "/online")
                                                    Dim rqCompanies = New RestRequest(Method.PATCH)
                                                    rqCompanies.AddHeader("Authorization", "Bearer " & DeliveryMuchToken.access_token)
                                                    Dim rsvalStatus = rsCompanies.Execute(rqCompanies)
                                                    ' If this call fails, the flag stays False, the
                                                    ' order fetch is skipped, and the token is marked
                                                    ' for regeneration further down.
                                                    If rsvalStatus.StatusCode >= 200 And rsvalStatus.StatusCode <= 205 Then
                                                        VLojaDeliveryMuchAberta = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If VLojaDeliveryMuchAberta = True Then
                                    ' The first pass asks for OPENED / WAITING_COMPANY orders, the second
                                    ' for CANCELED ones.
                                    For x = 1 To 2
                                        ' A new client and request are built for each pass, so the
                                        ' parameters from the first pass do not carry into the
                                        ' second.
                                        Dim rs = New RestClient("https://api.deliverymuch.com.br/orders")
                                        Dim rq = New RestRequest(Method.GET)
                                        rq.AddHeader("Authorization", "Bearer " & DeliveryMuchToken.access_token)
                                        If x = 1 Then
                                            rq.AddParameter("status", "OPENED")
                                            rq.AddParameter("stage", "WAITING_COMPANY")
                                        Else
                                            rq.AddParameter("status", "CANCELED")
                                        End If
                                        Dim rsVal = rs.Execute(rq)
                                        If rsVal.StatusCode >= 200 And rsVal.StatusCode <= 205 Then
                                            ' The response is read as an Orders object whose total
                                            ' decides whether docs are processed.
                                            Dim Pedido As DeliveryMuch.Orders = JsonConvert.DeserializeObject(Of DeliveryMuch.Orders)(rsVal.Content)
                                            Dim strPedidos As String = "OK - "
                                            If Pedido.total > 0 Then
                                                For Each pd In Pedido.docs
                                                    ' Builds a one-line summary for the request grid.
                                                    ' Orders with code 101 and 102 would read "OK - 101
                                                    ' - <name>   -   102 - <name>   -   ".
                                                    strPedidos = strPedidos & pd.code & " - " & pd.consumer.name & "   -   "
                                                Next
                                            Else
                                                strPedidos = strPedidos & "Nenhum Pedido Retornado"
                                            End If
                                            DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, strPedidos)
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Refresh()
                                            If Pedido.total > 0 Then
                                                ' The first pass in this call that returns orders
                                                ' saves the raw response. A later pass with orders
                                                ' only flips the flag back to False and writes
                                                ' nothing.
                                                If TesteSemAprovarPedidos = False Then
                                                    TesteSemAprovarPedidos = True
                                                    If Not Directory.Exists(Application.StartupPath + "\DeliveryMuch") Then
                                                        Directory.CreateDirectory(Application.StartupPath + "\DeliveryMuch")
                                                    End If
                                                    If Directory.Exists(Application.StartupPath + "\DeliveryMuch") Then
                                                        ' The file name comes from the short date and time
                                                        ' strings passed through RetornaSomenteNumero. The
                                                        ' writer opens in append mode, so a repeated name
                                                        ' adds to the existing file.
                                                        Using sw = New StreamWriter(Application.StartupPath + "\DeliveryMuch\Ped" & RetornaSomenteNumero(Now().ToShortDateString.Trim) & "_" & RetornaSomenteNumero(Now().ToShortTimeString.Trim) & ".Json", True)
                                                            sw.WriteLine(rsVal.Content)
                                                            sw.Close()
                                                        End Using
                                                    End If
                                                Else
                                                    TesteSemAprovarPedidos = False
                                                End If
                                                For Each pd In Pedido.docs
                                                    Dim consisteAprovacao As IFood = Nothing
                                                    Dim PedidoAprovado As Boolean = False
                                                    ' Only orders that are both OPENED and
                                                    ' WAITING_COMPANY are candidates for approval.
                                                    ' Cancelled orders from the second pass fall through
                                                    ' to the ElseIf below.
                                                    PedidoAprovado = (mCstr(pd.status) = "OPENED" And mCstr(pd.stage) = "WAITING_COMPANY")
                                                    ' PedidoJaProcessado, with app code "M", keeps an
                                                    ' order that has already been handled from being
                                                    ' received, shown or inserted again.
                                                    If PedidoAprovado = True And PedidoJaProcessado(mCstr(pd.id).Trim, "M", "", consisteAprovacao) = False Then
                                                        Dim XEntrega As New Entrega
                                                        Dim TMoventra As New List(Of MovEntra)
                                                        Dim xCliente As New Clientes
                                                        ' The delivery, items and customer are built before
                                                        ' the receive call. They are what the popup shows
                                                        ' and what is inserted later.
                                                        FerramentasIntegracao.RetornaEntregaDeliveryMuch(pd, XEntrega, TMoventra, xCliente)
                                                        Dim NumEntrega As Int64 = 0
                                                        Dim IdEntrega As Int64 = 0
                                                        ' Tells the platform the order was received. If this
                                                        ' fails, the order is skipped with nothing written
                                                        ' or recorded.
                                                        Dim rs1 = New RestClient("https://api.deliverymuch.com.br/orders/" & pd.id.Trim & "/receive/")
                                                        Dim rq1 = New RestRequest(Method.PATCH)
                                                        rq1.AddHeader("Authorization", "Bearer " & DeliveryMuchToken.access_token)
                                                        Dim rsVal1 = rs1.Execute(rq1)
                                                        If rsVal1.StatusCode >= 200 And rsVal1.StatusCode <= 205 Then
                                                            If File.Exists(Application.StartupPath & "\sino.wav") Then
                                                                ' The bell loops in the background until the Stop
                                                                ' call below. It therefore plays while the popup is
                                                                ' open and stops when the popup closes.
                                                                My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                            End If
                                                            Dim RetornoPopup = 0
                                                            ' With automatic approval, no popup is shown, the
                                                            ' result is forced to OK, and the sound stops right
                                                            ' away.
                                                            If AprovacaoAutomaticaIntegracao = True Then
                                                                RetornoPopup = DialogResult.OK
                                                            Else
                                                                Dim a As New FrmExibePedido
                                                                a.Text = "Pedido DeliveryMuch"
                                                                a.XEntrega = XEntrega
                                                                a.TMoventra = TMoventra
                                                                a.XCliente = xCliente
                                                                a.PedidoDeliveryMuch = pd
                                                                ' For these two store codes, the popup opens
                                                                ' minimized and with no owner window. Every other
                                                                ' store gets a modal popup owned by this form.
                                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                    a.WindowState = FormWindowState.Minimized
                                                                    RetornoPopup = a.ShowDialog()
                                                                Else
                                                                    RetornoPopup = a.ShowDialog(Me)
                                                                End If
                                                                a.Dispose()
                                                            End If
                                                            My.Computer.Audio.Stop()
                                                            ' ShowDialog returns a DialogResult, and 1 is
                                                            ' DialogResult.OK. Any other result, including
                                                            ' closing the window, takes the rejection branch.
                                                            ' Automatic approval sets OK without showing
                                                            ' anything.
                                                            If RetornoPopup = DialogResult.OK Then
                                                                ' APROVAR PEDIDO
                                                                ArqJson = JsonConvert.SerializeObject(pd)
                                                                ' The order is accepted on the platform only after
                                                                ' the local approval. If the accept call fails,
                                                                ' nothing is inserted, recorded or shown.
                                                                Dim rs2 = New RestClient("https://api.deliverymuch.com.br/orders/" & pd.id.Trim & "/accept/")
                                                                Dim rq2 = New RestRequest(Method.PATCH)
                                                                rq2.AddHeader("Authorization", "Bearer " & DeliveryMuchToken.access_token)
                                                                Dim rsVal2 = rs2.Execute(rq2)
                                                                If rsVal2.StatusCode >= 200 And rsVal2.StatusCode <= 205 Then
                                                                    Dim rs3 = New RestClient("https://api.deliverymuch.com.br/orders")
                                                                    Dim rq3 = New RestRequest(Method.GET)
                                                                    rq3.AddHeader("Authorization", "Bearer " & DeliveryMuchToken.access_token)
                                                                    rq3.AddParameter("_id", pd.id)
                                                                    ' Requests the order again filtered by _id. The
                                                                    ' response is used only to get the consumer's phone.
                                                                    Dim rsVal3 = rs.Execute(rq3)
                                                                    If rsVal3.StatusCode >= 200 And rsVal3.StatusCode <= 205 Then
                                                                        If Not Directory.Exists(Application.StartupPath + "\DeliveryMuch") Then
                                                                            Directory.CreateDirectory(Application.StartupPath + "\DeliveryMuch")
                                                                        End If
                                                                        If Directory.Exists(Application.StartupPath + "\DeliveryMuch") Then
                                                                            ' Saves each accepted order's full response to its
                                                                            ' own file, named after the order id, in append
                                                                            ' mode.
                                                                            Using sw = New StreamWriter(Application.StartupPath + "\DeliveryMuch\PedCompleto" & pd.id.Trim & ".Json", True)
                                                                                sw.WriteLine(rsVal3.Content)
                                                                                sw.Close()
                                                                            End Using
                                                                        End If
                                                                        Dim PedidoCompleto As DeliveryMuch.Orders = JsonConvert.DeserializeObject(Of DeliveryMuch.Orders)(rsVal3.Content)
                                                                        ' This takes the first returned document, when the
                                                                        ' response contains one with consumer data. The phone is
                                                                        ' copied to the delivery, the customer and the order
                                                                        ' object.
                                                                        If PedidoCompleto IsNot Nothing AndAlso PedidoCompleto.docs IsNot Nothing AndAlso PedidoCompleto.docs.Count > 0 AndAlso PedidoCompleto.docs.Item(0).consumer IsNot Nothing Then
                                                                            XEntrega.FONE = mCstr(PedidoCompleto.docs.Item(0).consumer.phone)
                                                                            xCliente.FONE = mCstr(PedidoCompleto.docs.Item(0).consumer.phone)
                                                                            pd.consumer.phone = mCstr(PedidoCompleto.docs.Item(0).consumer.phone)
                                                                        End If
                                                                    End If
                                                                    ' The delivery is inserted even if the detail fetch
                                                                    ' failed. In that case it keeps the phone taken from
                                                                    ' the original order.
                                                                    NumEntrega = XEntrega.InsereEntrega(XEntrega, IdEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, True, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                                    If IdEntrega > 0 Then
                                                                        xCliente.AtualizaTelefoneCliente(xCliente)
                                                                        ' The returned delivery number is copied into the
                                                                        ' delivery and each of its items after insertion, so
                                                                        ' they match what was stored.
                                                                        XEntrega.IDENTREGA = NumEntrega
                                                                        For Each k In TMoventra
                                                                            k.id_entrega = NumEntrega
                                                                        Next
                                                                        DataGridView1.Rows.Add(False, "Delivery Much", "Integrada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now().ToShortDateString & " " & Now().ToShortTimeString, pd.id.Trim, " ", pd.code, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                        Refresh()
                                                                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                        ' Records the integration with Situacao "T" and the
                                                                        ' JSON of the order. Its NumEntrega field gets
                                                                        ' IdEntrega and its IdEntrega field gets the
                                                                        ' delivery number.
                                                                        Dim RegistroIFood = New IFood
                                                                        RegistroIFood.DataEfetivacao = Now().ToShortDateString & " " & Now().ToShortTimeString
                                                                        RegistroIFood.Motivo = ""
                                                                        RegistroIFood.NumEntrega = IdEntrega
                                                                        RegistroIFood.PastaLeitura = ""
                                                                        RegistroIFood.Situacao = "T"
                                                                        RegistroIFood.IdEntrega = mCint(NumEntrega, 0)
                                                                        RegistroIFood.AppDelivery = "M"
                                                                        RegistroIFood.IdDelivery = pd.id.Trim
                                                                        RegistroIFood.Code = pd.code
                                                                        RegistroIFood.TipoLcto = "E"
                                                                        RegistroIFood.JSon = ArqJson
                                                                        RegistroIFood.InsereIFood(RegistroIFood)
                                                                        ' For this store code only, the delivery is also
                                                                        ' passed to InsereEntregaAPI after local insertion.
                                                                        If VCodLoja = 2204 Then
                                                                            XEntrega.InsereEntregaAPI(IdEntrega, XEntrega, TMoventra, False, False, False, True, False, False, False, False)
                                                                        End If
                                                                    Else
                                                                        ' A failed insert adds a red "Não Integrada" row but
                                                                        ' creates no IFood record.
                                                                        DataGridView1.Rows.Add(False, "Delivery Much", "Não Integrada", NumEntrega, "Falha", " ", " ", "Falha", IdEntrega, Now().ToShortDateString & " " & Now().ToShortTimeString, pd.id.Trim, " ", pd.code, False, " ")
                                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                        Refresh()
                                                                    End If
                                                                End If
                                                            Else
                                                                ' On rejection, NumEntrega and IdEntrega are still 0
                                                                ' because nothing was inserted. The row and the
                                                                ' record carry those zeros.
                                                                DataGridView1.Rows.Add(False, "Delivery Much", "Rejeitada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now().ToShortDateString & " " & Now().ToShortTimeString, pd.id.Trim, " ", pd.code, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Refresh()
                                                                Dim RegistroIFood = New IFood
                                                                RegistroIFood.DataEfetivacao = Now().ToShortDateString & " " & Now().ToShortTimeString
                                                                RegistroIFood.Motivo = ""
                                                                RegistroIFood.NumEntrega = IdEntrega
                                                                RegistroIFood.PastaLeitura = ""
                                                                ' Situacao "R" marks the rejection. TipoLcto is a
                                                                ' blank here, while accepted orders get "E".
                                                                RegistroIFood.Situacao = "R"
                                                                RegistroIFood.IdEntrega = mCint(NumEntrega, 0)
                                                                RegistroIFood.AppDelivery = "M"
                                                                RegistroIFood.IdDelivery = pd.id.Trim
                                                                RegistroIFood.Code = pd.code
                                                                RegistroIFood.TipoLcto = " "
                                                                RegistroIFood.InsereIFood(RegistroIFood)
                                                                ' Passes the index of the current row, which is the
                                                                ' red row just added for this rejection.
                                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Delivery Much", False, False, "")
                                                            End If
                                                        End If
                                                    ElseIf pd.status = "CANCELED" And PedidoJaCancelado(pd.id.Trim, "M") = False Then
                                                        Dim RegistroIFoodCancelado = New IFood
                                                        ' Looks up the stored IFood record for this order id
                                                        ' under app code "M", to find which delivery, if
                                                        ' any, it created.
                                                        RegistroIFoodCancelado = RegistroIFoodCancelado.RetornaIFood("", pd.id.Trim, "M", "", "")
                                                        If RegistroIFoodCancelado IsNot Nothing Then
                                                            ' Proceeds only when the record points to a delivery
                                                            ' and is not already marked "C". That stops a second
                                                            ' cancellation of the same delivery.
                                                            If mCint(RegistroIFoodCancelado.IdEntrega, 0) > 0 And RegistroIFoodCancelado.Situacao <> "C" Then
                                                                Dim xEntrega As New Entrega
                                                                xEntrega = xEntrega.RetornaEntrega(RegistroIFoodCancelado.IdEntrega, 0, Nothing, "")
                                                                If xEntrega IsNot Nothing Then
                                                                    If mCint(xEntrega.NUMERO, 0) > 0 Then
                                                                        ' When CancelaEntrega returns False, the record is
                                                                        ' left unchanged and no row is added.
                                                                        If xEntrega.CancelaEntrega("", "", xEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False) = True Then
                                                                            RegistroIFoodCancelado.DataEfetivacao = Now().ToShortDateString & " " & Now().ToShortTimeString
                                                                            RegistroIFoodCancelado.Motivo = "Cancelado Pela Plataforma"
                                                                            RegistroIFoodCancelado.Situacao = "C"
                                                                            RegistroIFoodCancelado.AppDelivery = "M"
                                                                            RegistroIFoodCancelado.CancelarIFood(RegistroIFoodCancelado)
                                                                            ' This row shows the delivery number in the column
                                                                            ' used for IdEntrega on integrated rows, and "0" in
                                                                            ' the NumEntrega column.
                                                                            DataGridView1.Rows.Add(False, "Delivery Much", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", xEntrega.NUMERO, Now().ToShortDateString & " " & Now().ToShortTimeString, pd.id.Trim, " ", pd.code, False, " ")
                                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Refresh()
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' No record exists for an order cancelled before it
                                                            ' was integrated. A "C" record with zero delivery
                                                            ' ids is stored for it.
                                                            RegistroIFoodCancelado = New IFood
                                                            RegistroIFoodCancelado.DataEfetivacao = Now().ToShortDateString & " " & Now().ToShortTimeString
                                                            RegistroIFoodCancelado.Motivo = "Cancelado Pela Plataforma"
                                                            RegistroIFoodCancelado.Situacao = "C"
                                                            RegistroIFoodCancelado.AppDelivery = "M"
                                                            RegistroIFoodCancelado.IdEntrega = 0
                                                            RegistroIFoodCancelado.IdDelivery = pd.id.Trim
                                                            RegistroIFoodCancelado.NumEntrega = 0
                                                            RegistroIFoodCancelado.TipoLcto = " "
                                                            RegistroIFoodCancelado.InsereIFood(RegistroIFoodCancelado)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        Else
                                            ' A failed list request logs its status code and
                                            ' description in red. The loop still moves on to the
                                            ' next pass.
                                            DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, rsVal.StatusCode.ToString & " - " & rsVal.StatusDescription)
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                            Refresh()
                                        End If
                                    Next
                                Else
                                    ' The store could not be set online, so the next call requests
                                    ' a fresh token before trying again.
                                    RegerarToken = True
                                End If
                            Else
                                ' A success status with an empty access token is treated as a
                                ' token failure.
                                RegerarToken = True
                                DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, "Token Não Gerado")
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                Refresh()
                            End If
                        Else
                            RegerarToken = True
                            DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, "Token Não Gerado")
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                            Refresh()
                        End If
                    Else
                        ' Reached only after a real token request that failed. The log includes
                        ' that response's status code, description and body.
                        DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, "UserName e PassWord Incorretos Para a Geração do Token - Resposta de " & "  https://auth.deliverymuch.com.br/oauth/token/  " & " " & CInt(rsValidaTeste.StatusCode) & " - " & rsValidaTeste.StatusDescription & " - " & rsValidaTeste.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Refresh()
                    End If
                Else
                    ' Logged when any of the four credentials is blank. This branch makes no
                    ' network call.
                    DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, "UserName e PassWord de Configuração Não Existentes")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Refresh()
                End If
            End If
        Catch ex As System.Exception
            ' Any exception ends the whole call, including the rest of the current order loop, and
            ' logs only the exception message.
            DataGridRequisicao.Rows.Add("Delivery Much", Now().ToShortDateString & " " & Now().ToShortTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Refresh()
        End Try
    End Function
End Class
