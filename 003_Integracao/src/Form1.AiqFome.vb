' Polls the AiqFome order API for up to two store accounts and turns each new order into a local
' delivery, or imports one order JSON passed in by hand. For each configured account it keeps a
' bearer token fresh, checks the store and opens it if needed, lists pending orders, fetches each
' order's details, gets approval, saves the delivery and marks the order as read. It then reads
' the platform's cancelled orders and cancels the matching local deliveries. Results go to
' DataGridView1 and DataGridRequisicao, and all calls run synchronously on the form's thread.
#Region "Imports"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Http.Headers
Imports System.Net.Mail
Imports System.Threading
Imports MySql.Data.MySqlClient
Imports System.Drawing.Printing
Imports System.Text
Imports System.IO
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json

Imports JWT
Imports System.Web.Script.Serialization
Imports System.Xml.Serialization
Imports System.Management
Imports System.Data.OleDb
Imports System.Math
Imports Newtonsoft.Json.Linq
Imports System.Data.Odbc


#End Region

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Aiq Fome"

    ''' <summary>
    ''' Returns Nothing on every path, because neither Return nor an assignment to the function name
    ''' appears; callers get only the side effects on the grids, the files and the database records.
    ''' An empty ArqJson, the default, runs the polling path for both accounts. Any non-empty text
    ''' skips every network call and is treated as one order detail. A single Try wraps everything,
    ''' so an exception raised while handling the first account is logged, and the second account is
    ''' not polled on that call.
    ''' </summary>
    Public Function ProcuraPedidosPendentesAiqFome(Optional ByVal ArqJson As String = "")
        Try

            ' Fc maps a platform order onto the local Entrega, MovEntra list and Clientes objects.
            ' One instance serves the manual path and every order of both accounts.
            Dim Fc As New AiqFome.Funcoes

            If ArqJson.Length > 0 Then
                ' Only the text before the first CRLF is kept, so input whose JSON sits on the
                ' first line, with more lines after it, still parses. Example: a CRLF at index 250
                ' gives Mid(ArqJson, 1, 250), which is the first 250 characters. A CRLF at index 0
                ' gives IndexOf 0, which fails the > 0 test, so nothing is cut. Text without any
                ' CRLF gives -1 and is used whole.
                If ArqJson.IndexOf(vbCrLf) > 0 Then
                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                End If

                Dim XPedido As AiqFome.PedidoDetail
                ' Malformed JSON makes DeserializeObject throw, and the outer Catch logs the
                ' message. JSON that deserializes to Nothing simply ends the manual path without
                ' adding a row.
                XPedido = JsonConvert.DeserializeObject(Of AiqFome.PedidoDetail)(ArqJson)

                If Not XPedido Is Nothing Then
                    Dim ID As String = XPedido.data.id
                    Dim XEntrega As New Entrega
                    Dim TMovEntra As New List(Of MovEntra)
                    Dim XCliente As New Clientes

                    ' RetornaEntregaAiqFome receives the order's data part and the three new
                    ' objects. InsereEntrega reads those same objects next, so this call has to
                    ' come first.
                    Fc.RetornaEntregaAiqFome(XPedido.data, XEntrega, TMovEntra, XCliente)

                    Dim NumEntrega As Int64 = 0
                    Dim IdEntrega As Int64 = 0
                    ' Only the first Boolean differs from the polled insert: it is True here and
                    ' False there, and every other argument matches. The code reads NumEntrega
                    ' after the call as its success signal, so it relies on InsereEntrega setting
                    ' it. This path makes no PedidoJaProcessado check and writes no IFood record.
                    ' Importing the same JSON twice therefore reaches InsereEntrega twice.
                    IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMovEntra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False)
                    If NumEntrega > 0 Then
                        ' The 13th value holds "Integração Manual - " followed by the order id,
                        ' which sets manual imports apart from polled ones, whose 13th value is
                        ' the bare order id. The 14th value is True only when RETIRARBALCAO is
                        ' exactly "S". This row has 15 values, with no JSON column.
                        DataGridView1.Rows.Add(False, "AiqFome", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XPedido.data.id, " ", "Integração Manual - " & XPedido.data.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                        ' Moving CurrentCell to the new last row is what points CurrentRow at it.
                        ' ExibeEntrega is then given CurrentRow.Index, so without this step it
                        ' would show whatever row was current before.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        ' Refresh repaints the form at once. The method holds the UI thread for
                        ' the whole poll, so the grids would otherwise not redraw until it
                        ' returned.
                        Me.Refresh()
                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                    End If
                End If
            Else

                ' The first account is polled only when its user name and password and the shared
                ' client id and secret are all non-empty. Otherwise a single red log row reports
                ' missing configuration. The client id and secret also serve the second account,
                ' which has its own user name and password.
                If VUserNameAiqFome.Length > 0 And VPassWordAiqFome.Length > 0 And VClientIDAiqFome.Length > 0 And VClientSecretAiqFome.Length > 0 Then
                    ' A new token is sought when none is held or the held one expires within 180
                    ' seconds. Example: a token obtained at time T with expires_in 3600 gets
                    ' DataHoraExpira T+3600 s. From T+3420 s on, Now.AddSeconds(180) passes it and
                    ' a refresh is tried, so the token is renewed before calls start being
                    ' refused. A token with more than 180 seconds left skips this block and goes
                    ' straight to the store check.
                    If VToken Is Nothing OrElse VToken.data Is Nothing OrElse VToken.data.access_token.Trim.Length = 0 OrElse VToken.data.DataHoraExpira < Now.AddSeconds(180) Then
                        Dim XClient As New RestClient
                        Dim XRequest As New RestRequest
                        ' XAuth2 holds the account's user name and password. It is serialized as
                        ' the JSON body of both the refresh request and the full token request.
                        Dim XAuth2 As New AiqFome.TokenEnvio
                        If Not VToken Is Nothing Then
                            If Not VToken.data Is Nothing Then
                                If VToken.data.access_token.Trim.Length > 0 Then
                                    ' A refresh is tried only when a token with a non-empty
                                    ' access_token is held. If the refresh fails, its access_token is
                                    ' cleared, so the next pass makes a full token request. A full
                                    ' token request is made only once VToken, its data or its
                                    ' access_token is empty.
                                    If VToken.data.DataHoraExpira < Now.AddSeconds(180) Then
                                        ' ServicePointManager.SecurityProtocol is process-wide.
                                        ' Setting it to TLS 1.2 here affects every later
                                        ' connection the application opens through the .NET
                                        ' networking classes, including the second account's
                                        ' calls.
                                        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                        '
                                        ' Deve Solicitar Novo Token Com Refrech
                                        '
                                        If ComboBox2.Text = "Produçao" Then
                                            XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token/refresh")
                                        Else
                                            XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token/refresh")
                                        End If
                                        ' Timeout is in milliseconds, so each request waits at
                                        ' most 3 seconds. With the retry loop further down, four
                                        ' unanswered token attempts can hold the form for about 12
                                        ' seconds.
                                        XClient.Timeout = 3000
                                        '
                                        ' Deve Solicitar Novo Token
                                        '
                                        XRequest = New RestRequest(Method.POST)
                                        XRequest.AddHeader("Content-Type", "application/json")
                                        XAuth2.username = VUserNameAiqFome
                                        XAuth2.password = VPassWordAiqFome
                                        ' The refresh request carries the same user name and
                                        ' password JSON as the full request.
                                        XRequest.AddParameter("Accept", JsonConvert.SerializeObject(XAuth2), ParameterType.RequestBody)
                                        ' The refresh request authenticates with the held
                                        ' refresh_token in a RefreshToken header instead of the
                                        ' Basic client header that the full request uses.
                                        XRequest.AddHeader("RefreshToken", VToken.data.refresh_token)
                                        ' Jumping past the full-request block keeps this prepared
                                        ' refresh request in XClient and XRequest, so the send
                                        ' below posts it.
                                        GoTo pMontaAceso
                                    End If
                                End If
                            End If
                        End If
                        ' This is reached only when no refresh was prepared. The test is true when
                        ' no token or no access_token is held, which covers the first run and any
                        ' run after a failed request cleared the token.
                        If VToken Is Nothing OrElse VToken.data Is Nothing OrElse mCstr(VToken.data.access_token).Length = 0 Then
                            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                            '
                            ' Deve Solicitar Novo Token
                            '
                            If ComboBox2.Text = "Produçao" Then
                                XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token")
                            Else
                                XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token")
                            End If
                            XClient.Timeout = 3000
                            '
                            ' Deve Solicitar Novo Token
                            '
                            XRequest = New RestRequest(Method.POST)
                            XAuth2.username = VUserNameAiqFome
                            XAuth2.password = VPassWordAiqFome
                            ' The client id and secret are joined by a colon as the input for
                            ' Basic authentication.
                            Dim IDSecret As String = VClientIDAiqFome & ":" & VClientSecretAiqFome
                            ' The joined text is UTF-8 encoded and then Base64 encoded. Example:
                            ' id "abc" and secret "xyz" give "abc:xyz", which encodes to
                            ' "YWJjOnh5eg==" and is sent as "Basic YWJjOnh5eg==".
                            Dim AcessoStr As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(IDSecret))
                            XRequest.AddHeader("Authorization", "Basic " + AcessoStr)
                            XRequest.AddHeader("Content-Type", "application/json")
                            XRequest.AddHeader("Accept", "application/json")
                            ' Every request to the platform, token calls included, sends this
                            ' Aiq-User-Agent header with the same fixed value.
                            XRequest.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")

                            ' RestSharp uses a RequestBody parameter's name as the body's content
                            ' type, so the name given here labels the serialized XAuth2 JSON sent
                            ' as the body.
                            XRequest.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(XAuth2), ParameterType.RequestBody)
                        End If
pMontaAceso:
                        ' TentaToken counts the send attempts. The retry label sits after this
                        ' line, so a retry jump does not reset the count to 1.
                        Dim TentaToken As Integer = 1
pTokenAceso:
                        ' This sends whichever request was prepared above, either the refresh with
                        ' its RefreshToken header or the full request with Basic authentication.
                        Dim xRet As IRestResponse = XClient.Execute(XRequest)
                        ' HttpStatusCode is compared as a number, so any status from 200 to 205
                        ' counts as success, while 206 and every 3xx, 4xx or 5xx do not. A status
                        ' of 0 also fails this test and falls into the branch below.
                        If xRet.StatusCode >= HttpStatusCode.OK And xRet.StatusCode <= HttpStatusCode.ResetContent Then
                            ' The response body replaces the held token only on a 2xx answer.
                            ' Other answers clear the held access_token.
                            VToken = JsonConvert.DeserializeObject(Of AiqFome.TokenResposta)(xRet.Content)
                            If Not VToken Is Nothing AndAlso Not VToken.data Is Nothing Then
                                ' expires_in is counted as seconds from the moment the answer is
                                ' read, so DataHoraExpira is local clock time. The 180-second
                                ' margin tested at the top of the token block is measured against
                                ' it.
                                VToken.data.DataHoraExpira = Now.AddSeconds(VToken.data.expires_in)
                            End If
                        Else
                            ' A status above zero means the server answered with an error, so
                            ' there is no retry. A status of zero means RestSharp got no response
                            ' at all, such as a timeout or a refused connection, and the request
                            ' is sent again. TentaToken goes 2, 3, 4, 5, so at most four attempts
                            ' are made in total. On failure the held access_token is cleared, so
                            ' the next pass asks for a new token.
                            If xRet.StatusCode > 0 Then
                                If Not VToken Is Nothing AndAlso Not VToken.data Is Nothing Then VToken.data.access_token = ""
                                ' The jump lands on the token check. It now finds an empty
                                ' access_token, so every store and order call for this account is
                                ' skipped on this pass.
                                GoTo pTokenAcessoOK
                            End If
                            TentaToken += 1
                            If TentaToken <= 4 Then
                                GoTo pTokenAceso
                            End If
                            If Not VToken Is Nothing AndAlso Not VToken.data Is Nothing Then VToken.data.access_token = ""
                        End If
                    End If
pTokenAcessoOK:
                    ' Store and order calls run only with a non-empty access_token. That holds
                    ' after a fresh or still-valid token and fails after any token error has
                    ' cleared it.
                    If Not VToken Is Nothing Then
                        If Not VToken.data Is Nothing Then
                            If VToken.data.access_token.Trim.Length > 0 Then

                                System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                                ' All calls from here on use the bearer access_token. Each builds
                                ' its own RestClient for one endpoint, with the same 3-second
                                ' timeout and the same header set.
                                Dim XClient As New RestClient
                                '
                                ' Deve Verificar o Status da Loja
                                '
                                If ComboBox2.Text = "Produçao" Then
                                    XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/store")
                                Else
                                    XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store")
                                End If
                                XClient.Timeout = 3000
                                Dim XRequest As New RestRequest(Method.GET)
                                XRequest.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                XRequest.AddHeader("Content-Type", "application/json")
                                XRequest.AddHeader("Accept", "application/json")
                                XRequest.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                ' The store list is fetched first. A non-2xx answer skips the
                                ' matching loop entirely and leaves VLojaAiqFomeAberta at whatever
                                ' value it already had.
                                Dim xRet As IRestResponse = XClient.Execute(XRequest)
                                If xRet.StatusCode >= HttpStatusCode.OK And xRet.StatusCode <= HttpStatusCode.ResetContent Then
                                    Dim XLojas As AiqFome.stores = JsonConvert.DeserializeObject(Of AiqFome.stores)(xRet.Content)
                                    If Not XLojas Is Nothing Then
                                        ' If the answer's data list is Nothing, the For Each
                                        ' throws and the outer Catch ends the whole call, second
                                        ' account included.
                                        For Each XStore As AiqFome.DataStore In XLojas.data
                                            ' Both ids are trimmed before comparing, so stray
                                            ' spaces around the configured VIdLojaAiqFome do not
                                            ' stop a match. Stores with other ids are passed over.
                                            If XStore.id.Trim = VIdLojaAiqFome.Trim Then
                                                ' Any status other than exactly "OPEN" triggers an
                                                ' open request, because the comparison is
                                                ' case-sensitive. Only the first matching store is
                                                ' handled, since both branches leave the loop with
                                                ' Exit For.
                                                If XStore.status <> "OPEN" Then
                                                    '
                                                    ' Deve Abrir Loja
                                                    '
                                                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                                                    Dim XClientStore As New RestClient
                                                    If ComboBox2.Text = "Produçao" Then
                                                        XClientStore = New RestClient("https://purple-box.aiqfome.com/alfredo/store/open")
                                                    Else
                                                        XClientStore = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store/open")
                                                    End If
                                                    XClientStore.Timeout = 3000
                                                    Dim XRequestStore As New RestRequest(Method.POST)
                                                    XRequestStore.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                                    XRequestStore.AddHeader("Content-Type", "application/json")
                                                    XRequestStore.AddHeader("Accept", "application/json")
                                                    XRequestStore.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                    Dim XStoreId As New AiqFome.storeId
                                                    XStoreId.store_id = VIdLojaAiqFome
                                                    ' The store id goes in the body as JSON, serialized
                                                    ' from a storeId object, while the token travels in
                                                    ' the Authorization header.
                                                    XRequestStore.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(XStoreId), ParameterType.RequestBody)

                                                    Dim xRetStore As IRestResponse = XClientStore.Execute(XRequestStore)
                                                    If xRetStore.StatusCode >= HttpStatusCode.OK And xRetStore.StatusCode <= HttpStatusCode.ResetContent Then
                                                        ' VLojaAiqFomeAberta is set to True only here and
                                                        ' when the store already reports OPEN. Nothing in
                                                        ' this method sets it back to False. Unless other
                                                        ' code resets it, a True left from an earlier call
                                                        ' lets orders be polled even when the store check
                                                        ' fails or the open request is refused.
                                                        VLojaAiqFomeAberta = True
                                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IdLoja: " & VIdLojaAiqFome & " Aberta ")
                                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        ' Log rows are colored red in all three cells
                                                        ' whatever they report, so a successful opening
                                                        ' looks the same as an error in DataGridRequisicao.
                                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                        Me.Refresh()
                                                    Else
                                                        ' A refused open request leaves the flag as it was.
                                                        ' On a run where the flag is still False, the orders
                                                        ' below are skipped and the closed-store row is
                                                        ' logged as well.
                                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IdLoja: " & VIdLojaAiqFome & " Fechada e Não Permite Ser Aberta ")
                                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                        Me.Refresh()
                                                    End If
                                                    Exit For

                                                Else
                                                    VLojaAiqFomeAberta = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                ' Orders and cancellations are fetched only while the flag is
                                ' True. Otherwise a single "Fechada" row is logged for this store
                                ' id.
                                If VLojaAiqFomeAberta = True Then
                                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                    Dim XClient1 As New RestClient
                                    '
                                    ' Deve Listar Pedidos
                                    '
                                    If ComboBox2.Text = "Produçao" Then
                                        XClient1 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders")
                                    Else
                                        XClient1 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders")
                                    End If
                                    XClient1.Timeout = 3000
                                    Dim XRequest1 As New RestRequest(Method.GET)
                                    XRequest1.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                    XRequest1.AddHeader("Content-Type", "application/json")
                                    XRequest1.AddHeader("Accept", "application/json")
                                    XRequest1.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                    ' The pending-order list is requested with the same bearer
                                    ' header. A non-2xx answer skips both the order loop and its
                                    ' log row, and control moves on to the cancelled-order list.
                                    Dim RetPedidos As IRestResponse = XClient1.Execute(XRequest1)
                                    If RetPedidos.StatusCode >= HttpStatusCode.OK And RetPedidos.StatusCode <= HttpStatusCode.ResetContent Then
                                        ArqJson = RetPedidos.Content
                                        ' As with manual input, only the text before the first
                                        ' CRLF is parsed, and a body without CRLF is used whole.
                                        ' ArqJson is reused here as a buffer and is overwritten
                                        ' again for each order.
                                        If ArqJson.IndexOf(vbCrLf) > 0 Then
                                            ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                                        End If
                                        Dim XPedidos As AiqFome.Pedido = JsonConvert.DeserializeObject(Of AiqFome.Pedido)(ArqJson)
                                        ' A Nothing list or an empty Data list goes to the Else
                                        ' branch, which logs the HTTP status and description even
                                        ' though the request succeeded. A non-2xx answer logs
                                        ' nothing at all.
                                        If Not XPedidos Is Nothing AndAlso Not XPedidos.Data Is Nothing AndAlso XPedidos.Data.Count > 0 Then
                                            ' Each listed entry is then fetched one at a time by
                                            ' order_id. A list of n orders costs n detail requests
                                            ' of up to 3 seconds each, plus a possible approval
                                            ' dialog for each new order.
                                            For Each XOrder As AiqFome.DataPedido In XPedidos.Data
                                                Dim XClient2 As New RestClient
                                                '
                                                ' Deve Listar Pedidos
                                                '
                                                If ComboBox2.Text = "Produçao" Then
                                                    XClient2 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/" & XOrder.order_id)
                                                Else
                                                    XClient2 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/" & XOrder.order_id)
                                                End If
                                                XClient2.Timeout = 3000
                                                Dim XRequest2 As New RestRequest(Method.GET)
                                                XRequest2.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                                XRequest2.AddHeader("Content-Type", "application/json")
                                                XRequest2.AddHeader("Accept", "application/json")
                                                XRequest2.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                Dim RetPedido As IRestResponse = XClient2.Execute(XRequest2)
                                                ' A detail request that fails or times out is
                                                ' skipped without a log row. The order is neither
                                                ' inserted nor marked as read on this pass.
                                                If RetPedido.StatusCode >= HttpStatusCode.OK And RetPedido.StatusCode <= HttpStatusCode.ResetContent Then
                                                    Dim XPedido As AiqFome.PedidoDetail = JsonConvert.DeserializeObject(Of AiqFome.PedidoDetail)(RetPedido.Content)
                                                    If Not XPedido Is Nothing Then
                                                        '
                                                        ' Deve Gravar o Json
                                                        '
                                                        If Not System.IO.Directory.Exists(Application.StartupPath + "\AiqFome") Then
                                                            System.IO.Directory.CreateDirectory(Application.StartupPath + "\AiqFome")
                                                        End If
                                                        If System.IO.Directory.Exists(Application.StartupPath + "\AiqFome") Then
                                                            ' The True argument makes StreamWriter append. The
                                                            ' write happens before any duplicate check, so an
                                                            ' order listed on several passes gets its raw body
                                                            ' appended once per pass into the same Ped file.
                                                            Using writer As New StreamWriter(Application.StartupPath + "\AiqFome\Ped" + XPedido.data.id.Trim + ".Json" _
                                                                     , True)
                                                                writer.WriteLine(RetPedido.Content)
                                                                writer.Close()
                                                            End Using
                                                        End If
                                                        ' ArqJson now holds only the data part, serialized
                                                        ' again, not the raw response body. This text goes
                                                        ' into the grid row's last column and the IFood
                                                        ' record's JSon field.
                                                        ArqJson = JsonConvert.SerializeObject(XPedido.data)
                                                        Dim XEntrega As New Entrega
                                                        Dim TMovEntra As New List(Of MovEntra)
                                                        Dim XCliente As New Clientes

                                                        Fc.RetornaEntregaAiqFome(XPedido.data, XEntrega, TMovEntra, XCliente)

                                                        Dim NumEntrega As Int64 = 0
                                                        Dim IdEntrega As Int64 = 0
                                                        Dim XDeliv As IFood
                                                        ' PedidoJaProcessado decides the branch. An
                                                        ' unprocessed order takes the approval path even
                                                        ' when the listing flags it as cancelled, because
                                                        ' the cancelled branch is an ElseIf. A processed
                                                        ' order that is not cancelled, or that
                                                        ' PedidoJaCancelado already reports, gets nothing
                                                        ' beyond the file append.
                                                        If Not PedidoJaProcessado(XOrder.order_id.Trim, "F", "", Nothing) Then
                                                            If File.Exists(Application.StartupPath + "\sino.wav") Then
                                                                ' The chime loops in the background until Audio.Stop
                                                                ' after the decision, so it keeps sounding while the
                                                                ' approval dialog is open. Without the file, no
                                                                ' sound plays.
                                                                My.Computer.Audio.Play(Application.StartupPath + "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                            End If
                                                            Dim Aprovar As Integer = 0
                                                            If AprovacaoAutomaticaIntegracao = True Then
                                                                ' With automatic approval the dialog is skipped.
                                                                ' Aprovar takes DialogResult.OK, whose value is 1,
                                                                ' so the insert below runs directly.
                                                                Aprovar = DialogResult.OK
                                                            Else
                                                                Dim Frm As New FrmExibePedido
                                                                Frm.Text = "Pedido AiqFome"
                                                                Frm.XEntrega = XEntrega
                                                                Frm.TMoventra = TMovEntra
                                                                ' The dialog shows the same objects that
                                                                ' InsereEntrega saves afterwards, so whatever it
                                                                ' displays is what gets stored on OK.
                                                                Frm.XCliente = XCliente
                                                                ' For these two store codes the form opens minimized
                                                                ' and without an owner. ShowDialog still blocks this
                                                                ' method until the form closes. Any other store code
                                                                ' shows it owned by this form.
                                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                    Frm.WindowState = FormWindowState.Minimized
                                                                    Aprovar = Frm.ShowDialog()
                                                                Else
                                                                    Aprovar = Frm.ShowDialog(Me)
                                                                End If
                                                                ' A form closed after ShowDialog is hidden, not
                                                                ' disposed, so it has to be disposed here to free
                                                                ' it.
                                                                Frm.Dispose()
                                                            End If
                                                            My.Computer.Audio.Stop()
                                                            ' Any result other than OK, such as Cancel or
                                                            ' closing the window, counts as a rejection and goes
                                                            ' to the Else branch.
                                                            If Aprovar = DialogResult.OK Then
                                                                ' This is the same insert as the manual path except
                                                                ' that the first Boolean is False. NumEntrega stays
                                                                ' 0 unless the insert sets it, and that value
                                                                ' selects the failure branch.
                                                                IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMovEntra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False)
                                                                If NumEntrega > 0 Then
                                                                    ' The new id is copied into the delivery and into
                                                                    ' each item in memory. For one store code,
                                                                    ' InsereEntregaAPI below then receives these updated
                                                                    ' objects.
                                                                    XEntrega.IDENTREGA = IdEntrega
                                                                    For Each XMov As MovEntra In TMovEntra
                                                                        XMov.id_entrega = IdEntrega
                                                                    Next

                                                                    ' This row has a 16th value, the order's data JSON,
                                                                    ' and "Token" in sixth place naming the account. The
                                                                    ' second account writes "Token1" there and adds no
                                                                    ' JSON value.
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Integrada", IdEntrega, "OK", "Token", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()
                                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                    ' An IFood record with Situacao "T" links the
                                                                    ' platform order id, stored in both Code and
                                                                    ' IdDelivery, to the new IdEntrega and NumEntrega.
                                                                    ' The cancel branches find it by order id and "F"
                                                                    ' and need its IdEntrega to reach the delivery.
                                                                    Dim Deliv As New IFood

                                                                    Deliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    Deliv.Motivo = ""
                                                                    Deliv.NumEntrega = NumEntrega
                                                                    Deliv.PastaLeitura = ""
                                                                    Deliv.Situacao = "T"
                                                                    Deliv.IdEntrega = mCint(IdEntrega, 0)
                                                                    ' The "F" stored in AppDelivery is the same code
                                                                    ' passed to PedidoJaProcessado, PedidoJaCancelado
                                                                    ' and RetornaIFood, so those lookups match the
                                                                    ' records written here.
                                                                    Deliv.AppDelivery = "F"
                                                                    Deliv.Code = XOrder.order_id.Trim
                                                                    Deliv.IdDelivery = XOrder.order_id.Trim
                                                                    Deliv.NomeToken = "Token"
                                                                    Deliv.TipoLcto = "E"
                                                                    Deliv.JSon = ArqJson
                                                                    Deliv.InsereIFood(Deliv)

                                                                    ' Only for this store code is the saved delivery
                                                                    ' also passed to InsereEntregaAPI, after the ids
                                                                    ' have been set on it.
                                                                    If VCodLoja = 2204 Then
                                                                        XEntrega.InsereEntregaAPI(NumEntrega, XEntrega, TMovEntra, False, False, False, True, False, False, False, False)
                                                                    End If

                                                                    ' Mark-as-read is posted only after a successful
                                                                    ' insert, with the trimmed order id as the JSON
                                                                    ' body.
                                                                    Dim XClient3 As New RestClient
                                                                    '
                                                                    ' Deve Listar o Pedido para Tirar da Lista
                                                                    '
                                                                    If ComboBox2.Text = "Produçao" Then
                                                                        XClient3 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-read")
                                                                    Else
                                                                        XClient3 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-read")
                                                                    End If
                                                                    XClient3.Timeout = 3000
                                                                    Dim XRequest3 As New RestRequest(Method.POST)
                                                                    XRequest3.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                                                    XRequest3.AddHeader("Content-Type", "application/json")
                                                                    XRequest3.AddHeader("Accept", "application/json")
                                                                    XRequest3.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                                    Dim OrderID As New AiqFome.OrderID
                                                                    OrderID.order_id = XOrder.order_id.Trim
                                                                    XRequest3.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(OrderID), ParameterType.RequestBody)

                                                                    Dim xRet3 As IRestResponse = XClient3.Execute(XRequest3)
                                                                    ' The answer is not acted on. A failed mark-as-read
                                                                    ' logs nothing, and the order stays saved locally.
                                                                    If xRet3.StatusCode >= HttpStatusCode.OK And xRet3.StatusCode <= HttpStatusCode.ResetContent Then
                                                                        '
                                                                        ' Deve Sair do Mesmo
                                                                        '
                                                                    End If
                                                                Else
                                                                    ' When no NumEntrega comes back, the row is logged
                                                                    ' as "Não Integrada". No IFood record is written and
                                                                    ' the order is not marked as read.
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id.Trim, False, " ")
                                                                    ' DefaultCellStyle.BackColor colors the whole row,
                                                                    ' whereas the log grid colors only each cell's text.
                                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()
                                                                End If
                                                            Else
                                                                ' A rejection still leaves a trace. A row is added,
                                                                ' an IFood record with Situacao "R" is written, and
                                                                ' CancelarEntrega runs. IdEntrega and NumEntrega are
                                                                ' still 0 here because no insert happened, so the
                                                                ' row and the record carry zeros.
                                                                DataGridView1.Rows.Add(False, "AiqFome", "Rejeitada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id.Trim, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Me.Refresh()
                                                                Dim Deliv As New IFood

                                                                Deliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                Deliv.Motivo = ""
                                                                Deliv.NumEntrega = NumEntrega
                                                                Deliv.PastaLeitura = ""
                                                                Deliv.Situacao = "R"
                                                                Deliv.IdEntrega = mCint(IdEntrega, 0)
                                                                Deliv.AppDelivery = "F"
                                                                Deliv.IdDelivery = XOrder.order_id.Trim
                                                                Deliv.InsereIFood(Deliv)
                                                                ' CancelarEntrega gets the current row's index,
                                                                ' which the CurrentCell move above has pointed at
                                                                ' the rejected row.
                                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "UaiRango", False, False, "")
                                                            End If
                                                        ElseIf XOrder.is_cancelled = True And Not PedidoJaCancelado(XOrder.order_id.Trim, "F") Then
                                                            XDeliv = New IFood
                                                            ' RetornaIFood returns its own object, so the New
                                                            ' IFood on the line above is replaced at once.
                                                            ' Nothing means no record exists for this order.
                                                            XDeliv = XDeliv.RetornaIFood("", XOrder.order_id, "F", "", "")
                                                            If Not XDeliv Is Nothing Then
                                                                ' The local delivery is cancelled only when the
                                                                ' record has a positive IdEntrega and is not already
                                                                ' "C". A record left by a rejection, with IdEntrega
                                                                ' 0, gets nothing more.
                                                                If mCint(XDeliv.IdEntrega, 0) > 0 And XDeliv.Situacao <> "C" Then
                                                                    ' XEntrega is replaced by the stored delivery, which
                                                                    ' drops the object just built from the platform
                                                                    ' data.
                                                                    XEntrega = XEntrega.RetornaEntrega(XDeliv.IdEntrega, 0, Nothing, "")
                                                                    If Not XEntrega Is Nothing Then
                                                                        If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                                            ' CancelaEntrega works by delivery number. The
                                                                            ' record is set to "C" and the red row is logged
                                                                            ' only when it returns True. A refused cancel
                                                                            ' changes nothing and logs nothing.
                                                                            If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False) Then
                                                                                XDeliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                XDeliv.Motivo = "Cancelado Pela Plataforma"
                                                                                XDeliv.Situacao = "C"
                                                                                XDeliv.AppDelivery = "F"
                                                                                XDeliv.CancelarIFood(XDeliv)
                                                                                DataGridView1.Rows.Add(False, "AiqFome", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id, " ", XOrder.order_id, False, "E")
                                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Me.Refresh()
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                ' With no IFood record at all, one is inserted with
                                                                ' Situacao "C", IdEntrega 0 and NumEntrega 0, so the
                                                                ' cancellation is recorded even though no local
                                                                ' delivery exists.
                                                                XDeliv = New IFood
                                                                XDeliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                XDeliv.Motivo = "Cancelado Pela Plataforma"
                                                                XDeliv.Situacao = "C"
                                                                XDeliv.AppDelivery = "F"
                                                                XDeliv.IdEntrega = 0
                                                                XDeliv.IdDelivery = XOrder.order_id
                                                                XDeliv.NumEntrega = 0
                                                                XDeliv.InsereIFood(XDeliv)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next XOrder
                                        Else
                                            ' The log row shows the status code's name and the
                                            ' server's description side by side.
                                            DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, RetPedidos.StatusCode.ToString & " - " & RetPedidos.StatusDescription)
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                            Me.Refresh()
                                        End If
                                    End If

                                    ' The cancelled list is fetched whenever the store flag is
                                    ' True, whether or not the order list above succeeded.
                                    Dim Client4 As New RestClient
                                    '
                                    ' Deve Listar Pedidos Cancelados
                                    '
                                    If ComboBox2.Text = "Produçao" Then
                                        Client4 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/cancelled")
                                    Else
                                        Client4 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/cancelled")
                                    End If
                                    Client4.Timeout = 3000
                                    Dim Request4 As New RestRequest(Method.GET)
                                    Request4.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                    Request4.AddHeader("Content-Type", "application/json")
                                    Request4.AddHeader("Accept", "application/json")
                                    Request4.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                    Dim RetCancelados As IRestResponse = Client4.Execute(Request4)
                                    ' Here only status 200 itself passes, because the range runs
                                    ' from OK to OK. A 201 to 205 answer, which the other calls
                                    ' accept, leaves this list unread.
                                    If RetCancelados.StatusCode >= HttpStatusCode.OK And RetCancelados.StatusCode <= HttpStatusCode.OK Then

                                        Dim xCanc As AiqFome.PedidosCancelado = JsonConvert.DeserializeObject(Of AiqFome.PedidosCancelado)(RetCancelados.Content)
                                        If Not xCanc Is Nothing Then
                                            ' If Data is Nothing, the loop throws and the outer
                                            ' Catch logs the error, ending this call before the
                                            ' second account.
                                            For Each XCancel As AiqFome.PedidoCancelado In xCanc.Data
                                                Dim DelivCancel As New IFood
                                                DelivCancel = DelivCancel.RetornaIFood("", XCancel.order_id, "F", "", "")
                                                If Not DelivCancel Is Nothing Then
                                                    ' The rule matches the order loop: a record with a
                                                    ' positive IdEntrega that is not yet "C". Cancelled
                                                    ' entries without such a record are skipped and are
                                                    ' not marked as read.
                                                    If mCint(DelivCancel.IdEntrega, 0) > 0 And DelivCancel.Situacao <> "C" Then
                                                        Dim XEntrega As New Entrega
                                                        XEntrega = XEntrega.RetornaEntrega(DelivCancel.IdEntrega, 0, Nothing, "")
                                                        If Not XEntrega Is Nothing Then
                                                            If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                                ' Unlike the order loop, a successful cancel here is
                                                                ' followed by mark-as-read for the cancelled order.
                                                                ' The logged row's 15th value is a space instead of
                                                                ' "E".
                                                                If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False) Then
                                                                    DelivCancel.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    DelivCancel.Motivo = "Cancelado Pela Plataforma"
                                                                    DelivCancel.Situacao = "C"
                                                                    DelivCancel.AppDelivery = "F"
                                                                    DelivCancel.CancelarIFood(DelivCancel)
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XCancel.order_id, " ", XCancel.order_id, False, " ")
                                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()

                                                                    Dim Client3 As New RestClient
                                                                    '
                                                                    ' Deve Listar o Pedido para Tirar da Lista
                                                                    '
                                                                    If ComboBox2.Text = "Produçao" Then
                                                                        Client3 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-read")
                                                                    Else
                                                                        Client3 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-read")
                                                                    End If
                                                                    Client3.Timeout = 3000
                                                                    Dim Request3 As New RestRequest(Method.POST)
                                                                    Request3.AddHeader("Authorization", "Bearer " + VToken.data.access_token)
                                                                    Request3.AddHeader("Content-Type", "application/json")
                                                                    Request3.AddHeader("Accept", "application/json")
                                                                    Request3.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                                    Dim OrderID2 As New AiqFome.OrderID
                                                                    OrderID2.order_id = XCancel.order_id.Trim
                                                                    Request3.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(OrderID2), ParameterType.RequestBody)

                                                                    ' As with new orders, the mark-as-read answer is
                                                                    ' ignored.
                                                                    Dim xRet2 As IRestResponse = Client3.Execute(Request3)
                                                                    If xRet2.StatusCode >= HttpStatusCode.OK And xRet2.StatusCode <= HttpStatusCode.ResetContent Then
                                                                        '
                                                                        ' Deve Sair do Mesmo
                                                                        '
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If

                                Else
                                    ' This is logged on every pass while the flag is False, so a
                                    ' store that stays closed adds one row per call.
                                    DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IDLoja: " & VIdLojaAiqFome & " Fechada")
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                    Me.Refresh()
                                End If

                            End If
                        End If
                    End If
                Else
                    ' This row is written on every polling call while the first account lacks
                    ' configuration. The second account is still tried below.
                    DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Token/Configuração AiqFome Não Cadastrado Nesta Aplicação")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                End If

                ' The second account runs the same sequence with VUserName1AiqFome,
                ' VPassWord1AiqFome, VToken1, VIdLoja1AiqFome and VLojaAiqFome1Aberta, and shares
                ' the client id and secret, Fc and both grids with the first. It runs after the
                ' first on every polling call, whether or not the first was configured, unless an
                ' exception raised for the first has ended the call.
                If VUserName1AiqFome.Length > 0 And VPassWord1AiqFome.Length > 0 And VClientIDAiqFome.Length > 0 And VClientSecretAiqFome.Length > 0 Then
                    ' The same 180-second margin applies. Example: expires_in 1800 obtained at
                    ' time T gives DataHoraExpira T+1800 s, and from T+1620 s on this account asks
                    ' for a refresh.
                    If VToken1 Is Nothing OrElse VToken1.data Is Nothing OrElse VToken1.data.access_token.Trim.Length = 0 OrElse VToken1.data.DataHoraExpira < Now.AddSeconds(180) Then
                        Dim XClient As New RestClient
                        Dim XRequest As New RestRequest
                        Dim XAuth2 As New AiqFome.TokenEnvio
                        If Not VToken1 Is Nothing Then
                            If Not VToken1.data Is Nothing Then
                                If VToken1.data.access_token.Trim.Length > 0 Then
                                    ' This block sets no SecurityProtocol of its own. It uses the
                                    ' process-wide value in force, which the first account's calls
                                    ' set to TLS 1.2 whenever they run.
                                    If VToken1.data.DataHoraExpira < Now.AddSeconds(180) Then
                                        '
                                        ' Deve Solicitar Novo Token Com Refrech
                                        '
                                        If ComboBox2.Text = "Produçao" Then
                                            XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token/refresh")
                                        Else
                                            XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token/refresh")
                                        End If
                                        XClient.Timeout = 3000
                                        '
                                        ' Deve Solicitar Novo Token
                                        '
                                        XRequest = New RestRequest(Method.POST)
                                        XRequest.AddHeader("Content-Type", "application/json")
                                        XAuth2.username = VUserName1AiqFome
                                        XAuth2.password = VPassWord1AiqFome
                                        XRequest.AddParameter("Accept", JsonConvert.SerializeObject(XAuth2), ParameterType.RequestBody)
                                        ' The refresh authenticates with this account's own
                                        ' refresh_token. Both tokens are kept apart, so one
                                        ' account's failure does not clear the other's token.
                                        XRequest.AddHeader("RefreshToken", VToken1.data.refresh_token)
                                        ' As for the first account, the jump keeps the prepared
                                        ' refresh request and skips the full-request block.
                                        GoTo pMontaAceso1
                                    End If
                                End If
                            End If
                        End If
                        If VToken1 Is Nothing OrElse VToken1.data Is Nothing OrElse mCstr(VToken1.data.access_token).Length = 0 Then
                            '
                            ' Deve Solicitar Novo Token
                            '
                            If ComboBox2.Text = "Produçao" Then
                                XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/auth/token")
                            Else
                                XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/auth/token")
                            End If
                            XClient.Timeout = 3000
                            '
                            ' Deve Solicitar Novo Token
                            '
                            XRequest = New RestRequest(Method.POST)
                            XAuth2.username = VUserName1AiqFome
                            XAuth2.password = VPassWord1AiqFome
                            ' The Basic value is built from the same shared client id and secret
                            ' as the first account, so it is identical for both. Only the user
                            ' name and password in the body differ.
                            Dim IDSecret As String = VClientIDAiqFome & ":" & VClientSecretAiqFome
                            Dim AcessoStr As String = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(IDSecret))
                            XRequest.AddHeader("Authorization", "Basic " + AcessoStr)
                            XRequest.AddHeader("Content-Type", "application/json")
                            XRequest.AddHeader("Accept", "application/json")
                            XRequest.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                            XRequest.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(XAuth2), ParameterType.RequestBody)
                        End If
pMontaAceso1:
                        ' The second account sends its token request only once. A non-2xx answer
                        ' clears the held access_token, so the next pass asks for a new token.
                        Dim xRet As IRestResponse = XClient.Execute(XRequest)
                        If xRet.StatusCode >= HttpStatusCode.OK And xRet.StatusCode <= HttpStatusCode.ResetContent Then
                            ' The response body replaces the held token only on a 2xx answer.
                            ' Other answers clear the held access_token.
                            VToken1 = JsonConvert.DeserializeObject(Of AiqFome.TokenResposta)(xRet.Content)
                            If Not VToken1 Is Nothing AndAlso Not VToken1.data Is Nothing Then
                                ' Expiry is stored the same way, as local clock time expires_in
                                ' seconds from now.
                                VToken1.data.DataHoraExpira = Now.AddSeconds(VToken1.data.expires_in)
                            End If
                        ElseIf Not VToken1 Is Nothing AndAlso Not VToken1.data Is Nothing Then
                            VToken1.data.access_token = ""
                        End If
                    End If
                    If Not VToken1 Is Nothing Then
                        If Not VToken1.data Is Nothing Then
                            ' Store and order calls for this account need its own non-empty
                            ' access_token. A cleared token skips everything down to the end of
                            ' the method.
                            If VToken1.data.access_token.Trim.Length > 0 Then
                                Dim XClient As New RestClient
                                '
                                ' Deve Verificar o Status da Loja
                                '
                                If ComboBox2.Text = "Produçao" Then
                                    XClient = New RestClient("https://purple-box.aiqfome.com/alfredo/store")
                                Else
                                    XClient = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store")
                                End If
                                XClient.Timeout = 3000
                                Dim XRequest As New RestRequest(Method.GET)
                                XRequest.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                XRequest.AddHeader("Content-Type", "application/json")
                                XRequest.AddHeader("Accept", "application/json")
                                XRequest.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                Dim xRet As IRestResponse = XClient.Execute(XRequest)
                                If xRet.StatusCode >= HttpStatusCode.OK And xRet.StatusCode <= HttpStatusCode.ResetContent Then
                                    Dim XLojas As AiqFome.stores = JsonConvert.DeserializeObject(Of AiqFome.stores)(xRet.Content)
                                    If Not XLojas Is Nothing Then
                                        For Each XStore As AiqFome.DataStore In XLojas.data
                                            ' The match uses VIdLoja1AiqFome, trimmed on both
                                            ' sides, and the first matching store ends the loop.
                                            If XStore.id.Trim = VIdLoja1AiqFome.Trim Then
                                                If XStore.status <> "OPEN" Then
                                                    '
                                                    ' Deve Abrir Loja
                                                    '
                                                    Dim XClientStore As New RestClient
                                                    If ComboBox2.Text = "Produçao" Then
                                                        XClientStore = New RestClient("https://purple-box.aiqfome.com/alfredo/store/open")
                                                    Else
                                                        XClientStore = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/store/open")
                                                    End If
                                                    XClientStore.Timeout = 3000
                                                    Dim XRequestStore As New RestRequest(Method.POST)
                                                    XRequestStore.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                                    XRequestStore.AddHeader("Content-Type", "application/json")
                                                    XRequestStore.AddHeader("Accept", "application/json")
                                                    XRequestStore.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                    Dim XStoreId As New AiqFome.storeId
                                                    XStoreId.store_id = VIdLoja1AiqFome
                                                    XRequestStore.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(XStoreId), ParameterType.RequestBody)

                                                    Dim xRetStore As IRestResponse = XClientStore.Execute(XRequestStore)
                                                    If xRetStore.StatusCode >= HttpStatusCode.OK And xRetStore.StatusCode <= HttpStatusCode.ResetContent Then
                                                        ' This account keeps its own flag,
                                                        ' VLojaAiqFome1Aberta. Opening one store has no
                                                        ' effect on whether the other account polls.
                                                        VLojaAiqFome1Aberta = True
                                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IdLoja: " & VIdLoja1AiqFome & " Aberta ")
                                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                        Me.Refresh()
                                                    Else
                                                        DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IdLoja: " & VIdLoja1AiqFome & " Fechada e Não Permite Ser Aberta ")
                                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                        Me.Refresh()

                                                    End If
                                                    Exit For

                                                Else
                                                    VLojaAiqFome1Aberta = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                ' As for the first account, this flag is never set to False in
                                ' this method, so it stays True once the store has been seen open.
                                If VLojaAiqFome1Aberta = True Then
                                    Dim XClient1 As New RestClient
                                    '
                                    ' Deve Listar Pedidos
                                    '
                                    If ComboBox2.Text = "Produçao" Then
                                        XClient1 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders")
                                    Else
                                        XClient1 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders")
                                    End If
                                    XClient1.Timeout = 3000
                                    Dim XRequest1 As New RestRequest(Method.GET)
                                    XRequest1.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                    XRequest1.AddHeader("Content-Type", "application/json")
                                    XRequest1.AddHeader("Accept", "application/json")
                                    XRequest1.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                    Dim RetPedidos As IRestResponse = XClient1.Execute(XRequest1)
                                    If RetPedidos.StatusCode >= HttpStatusCode.OK And RetPedidos.StatusCode <= HttpStatusCode.ResetContent Then

                                        ' The second account's order list is parsed whole, with no
                                        ' cut at the first CRLF.
                                        Dim XPedidos As AiqFome.Pedido = JsonConvert.DeserializeObject(Of AiqFome.Pedido)(RetPedidos.Content)
                                        If Not XPedidos Is Nothing AndAlso Not XPedidos.Data Is Nothing AndAlso XPedidos.Data.Count > 0 Then
                                            For Each XOrder As AiqFome.DataPedido In XPedidos.Data
                                                Dim XClient2 As New RestClient
                                                '
                                                ' Deve Listar Pedidos
                                                '
                                                If ComboBox2.Text = "Produçao" Then
                                                    XClient2 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/" & XOrder.order_id)
                                                Else
                                                    XClient2 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/" & XOrder.order_id)
                                                End If
                                                XClient2.Timeout = 3000
                                                Dim XRequest2 As New RestRequest(Method.GET)
                                                XRequest2.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                                XRequest2.AddHeader("Content-Type", "application/json")
                                                XRequest2.AddHeader("Accept", "application/json")
                                                XRequest2.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                Dim RetPedido As IRestResponse = XClient2.Execute(XRequest2)
                                                If RetPedido.StatusCode >= HttpStatusCode.OK And RetPedido.StatusCode <= HttpStatusCode.ResetContent Then
                                                    Dim XPedido As AiqFome.PedidoDetail = JsonConvert.DeserializeObject(Of AiqFome.PedidoDetail)(RetPedido.Content)
                                                    If Not XPedido Is Nothing Then
                                                        '
                                                        ' Deve Gravar o Json
                                                        '
                                                        If Not System.IO.Directory.Exists(Application.StartupPath + "\AiqFome") Then
                                                            System.IO.Directory.CreateDirectory(Application.StartupPath + "\AiqFome")
                                                        End If
                                                        If System.IO.Directory.Exists(Application.StartupPath + "\AiqFome") Then
                                                            ' Both accounts write to the same folder with the
                                                            ' same Ped<id>.Json naming, so the file name does
                                                            ' not show which account fetched the order.
                                                            Using writer As New StreamWriter(Application.StartupPath + "\AiqFome\Ped" + XPedido.data.id.Trim + ".Json" _
                                                                     , True)
                                                                writer.WriteLine(RetPedido.Content)
                                                                writer.Close()
                                                            End Using
                                                        End If

                                                        ' ArqJson is not reset to the order's data here. No
                                                        ' order JSON is kept in this account's grid row or
                                                        ' IFood record.
                                                        Dim XEntrega As New Entrega
                                                        Dim TMovEntra As New List(Of MovEntra)
                                                        Dim XCliente As New Clientes

                                                        Fc.RetornaEntregaAiqFome(XPedido.data, XEntrega, TMovEntra, XCliente)

                                                        Dim NumEntrega As Int64 = 0
                                                        Dim IdEntrega As Int64 = 0
                                                        Dim XDeliv1 As IFood
                                                        ' PedidoJaProcessado receives only the order id and
                                                        ' "F", with nothing naming the account, so the
                                                        ' duplicate check does not tell the two accounts
                                                        ' apart.
                                                        If Not PedidoJaProcessado(XOrder.order_id.Trim, "F", "", Nothing) Then
                                                            If File.Exists(Application.StartupPath + "\sino.wav") Then
                                                                My.Computer.Audio.Play(Application.StartupPath + "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                            End If
                                                            Dim Aprovar As Integer = 0
                                                            If AprovacaoAutomaticaIntegracao = True Then
                                                                Aprovar = DialogResult.OK
                                                            Else
                                                                Dim Frm As New FrmExibePedido
                                                                Frm.Text = "Pedido AiqFome"
                                                                Frm.XEntrega = XEntrega
                                                                Frm.TMoventra = TMovEntra
                                                                Frm.XCliente = XCliente
                                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                    Frm.WindowState = FormWindowState.Minimized
                                                                    Aprovar = Frm.ShowDialog()
                                                                Else
                                                                    Aprovar = Frm.ShowDialog(Me)
                                                                End If
                                                                Frm.Dispose()
                                                            End If
                                                            My.Computer.Audio.Stop()
                                                            If Aprovar = DialogResult.OK Then

                                                                ' This is the same insert and argument list as for
                                                                ' the first account, with success again judged by
                                                                ' NumEntrega > 0.
                                                                IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMovEntra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False)
                                                                If NumEntrega > 0 Then
                                                                    XEntrega.IDENTREGA = IdEntrega
                                                                    For Each XMov As MovEntra In TMovEntra
                                                                        XMov.id_entrega = IdEntrega
                                                                    Next

                                                                    ' This row has 15 values. "Token1" in sixth place
                                                                    ' marks the account, and there is no JSON column.
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Integrada", IdEntrega, "OK", "Token1", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()
                                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                    Dim Deliv As New IFood

                                                                    Deliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    Deliv.Motivo = ""
                                                                    Deliv.NumEntrega = NumEntrega
                                                                    Deliv.PastaLeitura = ""
                                                                    Deliv.Situacao = "T"
                                                                    Deliv.IdEntrega = mCint(IdEntrega, 0)
                                                                    Deliv.AppDelivery = "F"
                                                                    Deliv.Code = XOrder.order_id.Trim
                                                                    Deliv.IdDelivery = XOrder.order_id.Trim
                                                                    ' NomeToken "Token1" sets this account's records
                                                                    ' apart from the first account's "Token". JSon is
                                                                    ' left unset.
                                                                    Deliv.NomeToken = "Token1"
                                                                    Deliv.TipoLcto = "E"
                                                                    Deliv.InsereIFood(Deliv)

                                                                    ' As for the first account, only this store code
                                                                    ' also calls InsereEntregaAPI, after the ids are
                                                                    ' set.
                                                                    If VCodLoja = 2204 Then
                                                                        XEntrega.InsereEntregaAPI(NumEntrega, XEntrega, TMovEntra, False, False, False, True, False, False, False, False)
                                                                    End If

                                                                    Dim XClient3 As New RestClient
                                                                    '
                                                                    ' Deve Listar o Pedido para Tirar da Lista
                                                                    '
                                                                    If ComboBox2.Text = "Produçao" Then
                                                                        XClient3 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-read")
                                                                    Else
                                                                        XClient3 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-read")
                                                                    End If
                                                                    ' This mark-as-read client gets no Timeout, so it
                                                                    ' runs under RestSharp's default instead of the 3
                                                                    ' seconds used elsewhere.
                                                                    Dim XRequest3 As New RestRequest(Method.POST)
                                                                    XRequest3.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                                                    XRequest3.AddHeader("Content-Type", "application/json")
                                                                    XRequest3.AddHeader("Accept", "application/json")
                                                                    XRequest3.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                                    Dim OrderID As New AiqFome.OrderID
                                                                    OrderID.order_id = XOrder.order_id.Trim
                                                                    XRequest3.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(OrderID), ParameterType.RequestBody)

                                                                    Dim xRet3 As IRestResponse = XClient3.Execute(XRequest3)
                                                                    If xRet3.StatusCode >= HttpStatusCode.OK And xRet3.StatusCode <= HttpStatusCode.ResetContent Then
                                                                        '
                                                                        ' Deve Sair do Mesmo
                                                                        '
                                                                    End If
                                                                Else
                                                                    ' A failed insert is logged red with no IFood record
                                                                    ' and no mark-as-read, exactly as for the first
                                                                    ' account.
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id.Trim, False, " ")
                                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()
                                                                End If
                                                            Else
                                                                ' A rejection writes the red row, an "R" record with
                                                                ' zero ids and then calls CancelarEntrega on the row
                                                                ' just made current.
                                                                DataGridView1.Rows.Add(False, "AiqFome", "Rejeitada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id.Trim, " ", XOrder.order_id.Trim, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Me.Refresh()
                                                                Dim Deliv As New IFood

                                                                Deliv.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                Deliv.Motivo = ""
                                                                Deliv.NumEntrega = NumEntrega
                                                                Deliv.PastaLeitura = ""
                                                                Deliv.Situacao = "R"
                                                                Deliv.IdEntrega = mCint(IdEntrega, 0)
                                                                Deliv.AppDelivery = "F"
                                                                Deliv.IdDelivery = XOrder.order_id.Trim
                                                                Deliv.InsereIFood(Deliv)
                                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "UaiRango", False, False, "")
                                                            End If
                                                        ElseIf XOrder.is_cancelled = True And Not PedidoJaCancelado(XOrder.order_id.Trim, "F") Then
                                                            XDeliv1 = New IFood
                                                            XDeliv1 = XDeliv1.RetornaIFood("", XOrder.order_id, "F", "", "")
                                                            If Not XDeliv1 Is Nothing Then
                                                                ' A delivery is cancelled only for a record with a
                                                                ' positive IdEntrega that is not yet "C".
                                                                If mCint(XDeliv1.IdEntrega, 0) > 0 And XDeliv1.Situacao <> "C" Then
                                                                    XEntrega = XEntrega.RetornaEntrega(XDeliv1.IdEntrega, 0, Nothing, "")
                                                                    If Not XEntrega Is Nothing Then
                                                                        If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                                            If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False) Then
                                                                                XDeliv1.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                XDeliv1.Motivo = "Cancelado Pela Plataforma"
                                                                                XDeliv1.Situacao = "C"
                                                                                XDeliv1.AppDelivery = "F"
                                                                                XDeliv1.CancelarIFood(XDeliv1)
                                                                                ' Unlike the first account's matching row, the 15th
                                                                                ' value here is a space.
                                                                                DataGridView1.Rows.Add(False, "AiqFome", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XOrder.order_id, " ", XOrder.order_id, False, " ")
                                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Me.Refresh()
                                                                            End If
                                                                        End If

                                                                    End If
                                                                End If
                                                            Else
                                                                ' A cancelled order with no record gets a new "C"
                                                                ' record with zero ids.
                                                                XDeliv1 = New IFood
                                                                XDeliv1.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                XDeliv1.Motivo = "Cancelado Pela Plataforma"
                                                                XDeliv1.Situacao = "C"
                                                                XDeliv1.AppDelivery = "F"
                                                                XDeliv1.IdEntrega = 0
                                                                XDeliv1.IdDelivery = XOrder.order_id
                                                                XDeliv1.NumEntrega = 0
                                                                XDeliv1.InsereIFood(XDeliv1)
                                                            End If

                                                        End If
                                                    End If
                                                End If
                                            Next XOrder
                                        Else
                                            DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, RetPedidos.StatusCode.ToString & " - " & RetPedidos.StatusDescription)
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                            Me.Refresh()
                                        End If
                                    End If

                                    ' The cancelled list for this account is requested with its
                                    ' own token, whether or not the order list succeeded.
                                    Dim Client4 As New RestClient
                                    '
                                    ' Deve Listar Pedidos Cancelados
                                    '
                                    If ComboBox2.Text = "Produçao" Then
                                        Client4 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/cancelled")
                                    Else
                                        Client4 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/cancelled")
                                    End If
                                    Client4.Timeout = 3000
                                    Dim Request4 As New RestRequest(Method.GET)
                                    Request4.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                    Request4.AddHeader("Content-Type", "application/json")
                                    Request4.AddHeader("Accept", "application/json")
                                    Request4.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                    Dim RetCancelados As IRestResponse = Client4.Execute(Request4)
                                    ' As for the first account, only status 200 itself lets this
                                    ' list be read.
                                    If RetCancelados.StatusCode >= HttpStatusCode.OK And RetCancelados.StatusCode <= HttpStatusCode.OK Then

                                        Dim xCanc As AiqFome.PedidosCancelado = JsonConvert.DeserializeObject(Of AiqFome.PedidosCancelado)(RetCancelados.Content)
                                        If Not xCanc Is Nothing Then
                                            For Each XCancel As AiqFome.PedidoCancelado In xCanc.Data
                                                Dim DelivCancel As New IFood
                                                DelivCancel = DelivCancel.RetornaIFood("", XCancel.order_id, "F", "", "")
                                                If Not DelivCancel Is Nothing Then
                                                    ' Cancelled entries without a record holding a
                                                    ' positive IdEntrega, or already marked "C", are
                                                    ' skipped and not marked as read.
                                                    If mCint(DelivCancel.IdEntrega, 0) > 0 And DelivCancel.Situacao <> "C" Then
                                                        Dim XEntrega As New Entrega
                                                        XEntrega = XEntrega.RetornaEntrega(DelivCancel.IdEntrega, 0, Nothing, "")
                                                        If Not XEntrega Is Nothing Then
                                                            If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                                ' Only when CancelaEntrega returns True is the
                                                                ' record set to "C", the row logged and mark-as-read
                                                                ' posted.
                                                                If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False) Then
                                                                    DelivCancel.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    DelivCancel.Motivo = "Cancelado Pela Plataforma"
                                                                    DelivCancel.Situacao = "C"
                                                                    DelivCancel.AppDelivery = "F"
                                                                    DelivCancel.CancelarIFood(DelivCancel)
                                                                    DataGridView1.Rows.Add(False, "AiqFome", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XCancel.order_id, " ", XCancel.order_id, False, " ")
                                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()

                                                                    Dim Client3 As New RestClient
                                                                    '
                                                                    ' Deve Listar o Pedido para Tirar da Lista
                                                                    '
                                                                    If ComboBox2.Text = "Produçao" Then
                                                                        Client3 = New RestClient("https://purple-box.aiqfome.com/alfredo/orders/mark-as-read")
                                                                    Else
                                                                        Client3 = New RestClient("http://sandbox-raimundo.aiqfome.com:8889/alfredo/orders/mark-as-read")
                                                                    End If
                                                                    Client3.Timeout = 3000
                                                                    Dim Request3 As New RestRequest(Method.POST)
                                                                    Request3.AddHeader("Authorization", "Bearer " + VToken1.data.access_token)
                                                                    Request3.AddHeader("Content-Type", "application/json")
                                                                    Request3.AddHeader("Accept", "application/json")
                                                                    Request3.AddHeader("Aiq-User-Agent", "appdelivery (suporte@empresa.example)")
                                                                    Dim OrderID2 As New AiqFome.OrderID
                                                                    OrderID2.order_id = XCancel.order_id.Trim
                                                                    Request3.AddParameter("application/x-www-form-urlencoded", JsonConvert.SerializeObject(OrderID2), ParameterType.RequestBody)

                                                                    Dim xRet2 As IRestResponse = Client3.Execute(Request3)
                                                                    If xRet2.StatusCode >= HttpStatusCode.OK And xRet2.StatusCode <= HttpStatusCode.ResetContent Then
                                                                        '
                                                                        ' Deve Sair do Mesmo
                                                                        '
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            Next
                                        End If
                                    End If

                                Else
                                    ' Logged on every pass while this account's flag is False.
                                    DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, "Loja - IDLoja: " & VIdLoja1AiqFome & " Fechada")
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                    Me.Refresh()
                                End If

                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception, whether from parsing, a Nothing list, file writing or the database
            ' calls, ends the whole call. Its message becomes one red log row, and the work
            ' resumes only on the next call.
            DataGridRequisicao.Rows.Add("AiqFome", Now.ToShortDateString & " " & Now.ToLongTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try

    End Function

#End Region

End Class
