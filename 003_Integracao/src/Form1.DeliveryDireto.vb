' Polls the Delivery Direto admin API for waiting orders, or takes a single order JSON supplied by
' the caller, and turns each order into local records shown on the form's grids. For a supplied
' JSON, the order is deserialized, converted and saved as a delivery entry, with no network call.
' Otherwise it obtains or reuses a store token and an admin token, kept in the shared
' XTokenStoreAPI and XTokenAdminAPI fields. It then downloads orders by date range and records
' each unhandled one, as table lines or as a delivery entry, before sending it back as APPROVED.
' The highest order id seen is stored through GravaIdOffSet, and every step and failure is logged
' through InsereLogOperacional and a row in DataGridRequisicao.
Imports System.IO
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' The function has no declared return type and no Return statement, so it always yields
    ''' Nothing; callers learn the outcome only from the grids and the operational log. A non-empty
    ''' ArqJson selects the manual path; an empty one selects the polling path.
    ''' </summary>
    Public Function ProcuraPedidosPendentesDeliveryDireto(Optional ArqJson As String = "", Optional ArqJsonCompleto As String = "")

        ' These three values are declared outside the Try and are handed by reference position to
        ' RetornaEntregaDeliveryDireto on both paths. They start empty on every call.
        Dim mUFCliente As String = ""
        Dim mEstadoCliente As String = ""
        Dim mPaisCliente As String = ""
        Try
            ' The end of the query range is tomorrow's date, so orders placed today up to midnight
            ' fall inside the range.
            Dim DataFinal As Date = Now()
            DataFinal = DataFinal.AddDays(1)
            ' Assigning ToShortDateString to a Date drops the time part. When this value is later
            ' used with Mid it is turned back into text, so the URL built from it depends on the
            ' machine's short date format.
            Dim DataFinalSTR As Date = DataFinal.ToShortDateString
            ' One helper instance serves the whole call: it converts orders into local objects and
            ' later persists the id offset.
            Dim FunDeliveryDireto As New DeliveryDiretoNovo.Funcoes
            Dim PedidoDeliveryDireto As DeliveryDiretoNovo.order = Nothing
            ' Manual path: the caller's JSON is treated as one order object, not as a list.
            If ArqJson.Trim.Length > 0 Then
                ' If the text is not valid JSON the deserializer throws and the Catch at the end
                ' logs the message; if it yields Nothing, the Else branch below shows an error
                ' box.
                PedidoDeliveryDireto = JsonConvert.DeserializeObject(Of DeliveryDiretoNovo.order)(ArqJson)
                Dim mCliente As Clientes = New Clientes
                Dim mEntrega As Entrega = New Entrega
                Dim mListaItens As New List(Of MovEntra)

                If PedidoDeliveryDireto IsNot Nothing Then

                    ' Converts the platform order into the entry, its item list and the customer.
                    ' ArqJsonCompleto is passed through unchanged so the converter can use the
                    ' full original payload.
                    FunDeliveryDireto.RetornaEntregaDeliveryDireto(PedidoDeliveryDireto, mEntrega, mListaItens, mCliente, mUFCliente, mEstadoCliente, mPaisCliente, ArqJsonCompleto)
                    ' InsereEntrega is expected to fill mVNumEntrega; a value above zero is taken
                    ' as proof the entry was saved.
                    Dim mVNumEntrega As Long = 0
                    Dim mVIdEntrega As Long = 0
                    ' On this manual path the fourth argument is True, while the polling path
                    ' below passes False; the other flags match between the two calls.
                    mVIdEntrega = mEntrega.InsereEntrega(mEntrega, mVNumEntrega, mListaItens, True, False, False, False, False, Nothing, False, True, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                    If mVNumEntrega > 0 Then
                        ' Grid row for a saved entry: column 4 holds the entry id, column 9 the
                        ' entry number, column 14 is checked when the customer picks the order up
                        ' at the counter, and column 15 is the marker "E". The note text includes
                        ' the platform order id so manual imports can be told apart.
                        DataGridView1.Rows.Add(False, "Delivery Direto", "Integrada", mVIdEntrega, "OK", " ", " ", "OK", mVNumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoDeliveryDireto.id, " ", "Integracao Manual - " & PedidoDeliveryDireto.id, IIf(mEntrega.RETIRARBALCAO = "S", True, False), "E")
                        ' Selecting the new last row first is required, because ExibeEntrega is
                        ' given the index of the current row.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                        ExibeEntrega(Me.DataGridView1.CurrentRow.Index)

                    Else
                        ' A failed save still gets a row so the operator sees it; it carries
                        ' mVNumEntrega as zero and an empty type marker.
                        DataGridView1.Rows.Add(False, "Delivery Direto", "Não Integrada", mVIdEntrega, "Falha", " ", " ", "Falha", mVNumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoDeliveryDireto.id, " ", PedidoDeliveryDireto.id, False, " ")
                        ' The red background is the only visual cue that separates failed rows
                        ' from integrated ones.
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If
                Else

                    ' Timer2 is enabled only for as long as the modal error box stays open, then
                    ' switched off again.
                    Timer2.Enabled = True
                    MsgBox("Erro nos Arquivos", MsgBoxStyle.Critical)
                    Timer2.Enabled = False

                End If

            Else
                ' The polling path needs the client id, client secret and store id to be
                ' non-empty; the login and password used for the admin token are not checked here.
                ' `And` evaluates all three lengths, so a Nothing value would throw into the
                ' Catch.
                If VClientIdDeliveryDireto.Length > 0 And VClientSecretDeliveryDireto.Length > 0 And VXDeliveryDiretoID.Length > 0 Then

                    ' Store token reuse: if a token with a non-blank access_token expires more
                    ' than 30 seconds from now, the store request is skipped and execution jumps
                    ' to the admin token check.
                    If Not XTokenStoreAPI Is Nothing Then
                        If mCstr(XTokenStoreAPI.access_token).Trim.Length <> 0 Then
                            ' Example: a token received at 10:00:00 with expires_in 3600 has
                            ' DataHora_Token 11:00:00 and is reused until 10:59:30, after which a
                            ' new one is requested.
                            If XTokenStoreAPI.DataHora_Token > Now.AddSeconds(30) Then
                                GoTo GeraAtualizaTokenAdmin
                            End If
                        End If
                    End If

                    ' ServicePointManager.SecurityProtocol is a process-wide setting, so this also
                    ' affects every other HTTPS call the application makes after this point.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    Dim VUrlToken As String = "https://deliverydireto.com.br/store-api/token"
                    Dim TokenStoreAPI_Client = New RestClient(VUrlToken)
                    ' The store token is requested by POST with the client credentials grant; the
                    ' client id and store id go both in headers and, for the id, in the JSON body.
                    Dim TokenStoreAPI_Request As RestRequest = New RestRequest(Method.POST)
                    TokenStoreAPI_Request.AddHeader("Content-Type", "application/json")
                    TokenStoreAPI_Request.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                    TokenStoreAPI_Request.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                    Dim TokenCredencial As New DeliveryDiretoNovo.TokenCredencial
                    TokenCredencial.grant_type = "client_credentials"
                    TokenCredencial.client_id = VClientIdDeliveryDireto
                    ' Only the secret is trimmed; the client id is sent as stored.
                    TokenCredencial.client_secret = VClientSecretDeliveryDireto.Trim
                    TokenStoreAPI_Request.AddParameter("undefined", JsonConvert.SerializeObject(TokenCredencial), ParameterType.RequestBody)

                    Dim TokenStoreAPI_Response As IRestResponse = TokenStoreAPI_Client.Execute(TokenStoreAPI_Request)
                    ' Any status from 200 through 205 counts as success here, as in every other
                    ' request in this function.
                    If TokenStoreAPI_Response.StatusCode >= 200 And TokenStoreAPI_Response.StatusCode <= 205 Then

                        InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "OK", "Status", "", TokenStoreAPI_Response.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "OK - Status - " & TokenStoreAPI_Response.StatusCode.ToString)
                        DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Token - Store - " & TokenStoreAPI_Response.StatusCode.ToString)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()

                        ' The new token replaces the shared one only on success; on failure the
                        ' previous value, even an expired one, stays in XTokenStoreAPI.
                        XTokenStoreAPI = JsonConvert.DeserializeObject(Of DeliveryDiretoNovo.Token)(TokenStoreAPI_Response.Content)
                        If XTokenStoreAPI IsNot Nothing Then
                            If mCstr(XTokenStoreAPI.access_token).Trim.Length > 0 Then
                                ' Expiry is computed from the local clock at the moment the
                                ' response is read, not from a server time.
                                XTokenStoreAPI.DataHora_Token = Now.AddSeconds(XTokenStoreAPI.expires_in)
                            End If
                        End If
                    Else
                        ' Failure log: the status code goes in one log field and the response body
                        ' is appended to the message text.
                        InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Falha", "Status", "", TokenStoreAPI_Response.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "Erro - Status - " & TokenStoreAPI_Response.StatusCode.ToString & " - " & TokenStoreAPI_Response.Content)
                        DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Token - Store - " & TokenStoreAPI_Response.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If



' Reached either after the store token step or directly from the jump above. The admin token
' follows the same 30 second reuse rule as the store token.
GeraAtualizaTokenAdmin:
                    If Not XTokenAdminAPI Is Nothing Then
                        If mCstr(XTokenAdminAPI.access_token).Trim.Length <> 0 Then
                            If XTokenAdminAPI.DataHora_Token > Now.AddSeconds(30) Then
                                ' A valid admin token skips straight to the order download.
                                GoTo GeraAtualizaTokenAdminVEZ2
                            End If
                        End If
                    End If

                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    ' The admin token uses the password grant, sending the stored login and
                    ' password together with the client id and secret.
                    Dim TokenAdmin_Client = New RestClient("https://deliverydireto.com.br/admin-api/token")
                    Dim TokenAdmin_Request As RestRequest = New RestRequest(Method.POST)
                    TokenAdmin_Request.AddHeader("Content-Type", "application/json")
                    TokenAdmin_Request.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                    TokenAdmin_Request.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                    Dim TokenCredencialAdmin As New DeliveryDiretoNovo.TokenCredencial
                    TokenCredencialAdmin.grant_type = "password"
                    TokenCredencialAdmin.client_id = VClientIdDeliveryDireto
                    TokenCredencialAdmin.client_secret = VClientSecretDeliveryDireto.Trim
                    TokenCredencialAdmin.username = VLoginDeliveryDireto
                    TokenCredencialAdmin.password = VSenhaDeliveryDireto
                    TokenAdmin_Request.AddParameter("undefined", JsonConvert.SerializeObject(TokenCredencialAdmin), ParameterType.RequestBody)
                    Dim TokenAdmin_Response As IRestResponse = TokenAdmin_Client.Execute(TokenAdmin_Request)
                    ' On success the admin token replaces the shared one and its expiry is set
                    ' from expires_in, the same as for the store token.
                    If TokenAdmin_Response.StatusCode >= 200 And TokenAdmin_Response.StatusCode <= 205 Then
                        InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "OK", "Status", "", TokenAdmin_Response.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "OK - Status - " & TokenAdmin_Response.StatusCode.ToString)
                        DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Token - Admin - " & TokenAdmin_Response.StatusCode.ToString)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                        ' If the body is not a token object, deserialization may throw, which
                        ' sends control to the Catch and stops the whole poll.
                        XTokenAdminAPI = JsonConvert.DeserializeObject(Of DeliveryDiretoNovo.Token)(TokenAdmin_Response.Content)
                        If XTokenAdminAPI IsNot Nothing Then
                            If mCstr(XTokenAdminAPI.access_token).Trim.Length > 0 Then
                                XTokenAdminAPI.DataHora_Token = Now.AddSeconds(XTokenAdminAPI.expires_in)
                            End If
                        End If
                    Else
                        ' Here the response body is placed in the detail field of the log rather
                        ' than in the message text.
                        InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Falha", "Status", "", TokenAdmin_Response.StatusCode.ToString & " - " & TokenAdmin_Response.Content, "", "", "", "", "", "", "", "", "", "Erro - Status - " & TokenAdmin_Response.StatusCode.ToString)
                        DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Token - Admin - " & TokenAdmin_Response.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If

' From this label on, only the admin token is used; every later request carries it as a Bearer
' header.
GeraAtualizaTokenAdminVEZ2:

                    ' Orders are fetched only when an admin token with a non-blank access_token is
                    ' available; otherwise the function ends with no further log entry beyond the
                    ' token failure already written.
                    If XTokenAdminAPI IsNot Nothing AndAlso mCstr(XTokenAdminAPI.access_token).Trim.Length > 0 And XTokenAdminAPI IsNot Nothing AndAlso mCstr(XTokenAdminAPI.access_token).Trim.Length > 0 Then

                        ' The query asks for up to 100 WAITING orders with items and extras
                        ' between DataInicialImportacaoDePedidos and tomorrow. Dates are rebuilt
                        ' from dd/MM/yyyy text by position: "05/03/2024" gives Mid(7,4)="2024",
                        ' Mid(4,2)="03", Mid(1,2)="05", so the parameter becomes 2024-03-05.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        'Implementação Docto Integração DeliveryDireto Novo - Buscando Pedidos de InTERVALO A DEFINIR
                        Dim VUrlStatus As String = "https://deliverydireto.com.br/admin-api/v1/orders?showItems=true&showExtras=true&dateStart=" & Mid(DataInicialImportacaoDePedidos, 7, 4) & "-" & Mid(DataInicialImportacaoDePedidos, 4, 2) & "-" & Mid(DataInicialImportacaoDePedidos, 1, 2) & "&dateEnd=" & Mid(DataFinalSTR, 7, 4) & "-" & Mid(DataFinalSTR, 4, 2) & "-" & Mid(DataFinalSTR, 1, 2) & "&status=WAITING&limit=100"
                        ' A new RestClient is created for this one URL; nothing is shared between
                        ' the requests in this function.
                        Dim StatusClient = New RestClient(VUrlStatus)
                        Dim StatusRequest As RestRequest = New RestRequest(Method.GET)
                        StatusRequest.AddHeader("Content-Type", "application/json")
                        StatusRequest.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                        StatusRequest.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                        StatusRequest.AddHeader("Authorization", "Bearer " & XTokenAdminAPI.access_token)
                        Dim StatusResponse As IRestResponse = StatusClient.Execute(StatusRequest)

                        ' Only a 200 to 205 response is parsed; anything else goes to the error
                        ' log at the end of this block.
                        If StatusResponse.StatusCode >= 200 And StatusResponse.StatusCode <= 205 Then
                            ' The list is deserialized before any logging, so a malformed body
                            ' throws here and none of the success log rows below are written.
                            Dim ListaDeDeliveryDireto As DeliveryDiretoNovo.ListaDePedidos = JsonConvert.DeserializeObject(Of DeliveryDiretoNovo.ListaDePedidos)(StatusResponse.Content)

                            ' VRotinaLog starts as a fixed prefix and later gains one "Pedido: id"
                            ' entry per returned order.
                            Dim VRotinaLog As String = "OK - Status = SUCCESS  -  "

                            ' Both branches log the same request; only the wording differs,
                            ' mentioning the stored offset when one exists and the start date when
                            ' it is still zero. The full response body is kept in the log's detail
                            ' field.
                            If VIdPedidoDeliveryDireto > 0 Then

                                InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "",
                                                     "OK - Status = https://deliverydireto.com.br/admin-api/v1/orders?showItems=true&showExtras=true  -  offset=" &
                                                     VIdPedidoDeliveryDireto & " - StatusCode: " & StatusResponse.StatusCode.ToString & " -  StatusDescription: " & StatusResponse.StatusDescription,
                                                     "Content", "", StatusResponse.Content.ToString, "", "", "", "", "", "", "", "", "", "OK - Status = " & StatusResponse.StatusCode.ToString & "-" & StatusResponse.StatusDescription)
                                ' This grid row reports the offset value even though the request
                                ' itself filters by date.
                                DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK - Status = https://deliverydireto.com.br/admin-api/v1/orders?showItems=true&showExtras=true  -  offset=" &
                                         VIdPedidoDeliveryDireto & " - StatusCode: " & StatusResponse.StatusCode.ToString & "-  StatusDescription: " & StatusResponse.StatusDescription)
                            Else

                                ' The URL in this message shows only dateStart, not the end date
                                ' or status filter that were actually sent.
                                InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "",
                                                     "OK - Status = https://deliverydireto.com.br/admin-api/v1/orders?showItems=true&showExtras=true  -  dateStart=" &
                                                     Mid(DataInicialImportacaoDePedidos, 7, 4) & "-" & Mid(DataInicialImportacaoDePedidos, 4, 2) & "-" & Mid(DataInicialImportacaoDePedidos, 1, 2) &
                                                     " - StatusCode: " & StatusResponse.StatusCode.ToString & " -  StatusDescription: " & StatusResponse.StatusDescription,
                                                     "Content", "", StatusResponse.Content.ToString, "", "", "", "", "", "", "", "", "", "OK - Status = " & StatusResponse.StatusCode.ToString & "-" & StatusResponse.StatusDescription)
                                ' The grid text matches the offset branch above even when no
                                ' offset is stored yet.
                                DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK - Status = https://deliverydireto.com.br/admin-api/v1/orders?showItems=true&showExtras=true  -  offset=" &
                                         VIdPedidoDeliveryDireto & " - StatusCode: " & StatusResponse.StatusCode.ToString & "-  StatusDescription: " & StatusResponse.StatusDescription)
                            End If
                            ' At this point VRotinaLog is still only the prefix, because the order
                            ' ids are appended in the loop further down.
                            DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, VRotinaLog)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                            ' Three checks guard the loop: the list must exist, its status must
                            ' read SUCCESS, and data must be present. Each failing check logs
                            ' "Nenhum Pedido Retornado" and skips the loop and the offset save. A
                            ' null status string throws into the Catch.
                            If ListaDeDeliveryDireto IsNot Nothing Then
                                If ListaDeDeliveryDireto.status.Trim.ToUpper = "SUCCESS" Then
                                    If Not ListaDeDeliveryDireto.data Is Nothing Then

                                        ' First pass: collects every returned order id into
                                        ' VRotinaLog so that the per-order log below lists the
                                        ' whole batch, e.g. "Pedido: 101  -  Pedido: 105  -  ".
                                        For Each item As DeliveryDiretoNovo.order In ListaDeDeliveryDireto.data.orders
                                            VRotinaLog = VRotinaLog & "Pedido: " & item.id & "  -  "
                                        Next

                                        ' Second pass: records each order and tracks the highest
                                        ' numeric id seen.
                                        For Each Orders As DeliveryDiretoNovo.order In ListaDeDeliveryDireto.data.orders
                                            ' Example: with a stored offset of 100 and ids 101,
                                            ' 105 and 103 in that order, the value becomes 101,
                                            ' then 105, and stays at 105. Ids that mCint cannot
                                            ' read do not raise it.
                                            If mCint(Orders.id, 0) > VIdPedidoDeliveryDireto Then
                                                VIdPedidoDeliveryDireto = Orders.id
                                            End If

                                            ' An order is handled only if its id is non-blank and
                                            ' its status is WAITING, WARNING or HIDDEN. The
                                            ' request filters on WAITING, so the other two pass
                                            ' only if the platform returns them anyway.
                                            If mCstr(Orders.id).Trim.Length > 0 And (mCstr(Orders.status).Trim.ToUpper = "WAITING" Or mCstr(Orders.status).Trim.ToUpper = "WARNING" Or mCstr(Orders.status).Trim.ToUpper = "HIDDEN") Then
                                                ' PedidoJaProcessado is asked whether this order id,
                                                ' under the "D" app code, already has a local
                                                ' record; only orders it reports as not processed go
                                                ' on.
                                                Dim PedidoProcessado As IFood = Nothing
                                                ' The IFood record that marks an order as handled is
                                                ' written for a table order once its lines are
                                                ' recorded, whether or not the platform accepts the
                                                ' APPROVED status, and for a delivery only after the
                                                ' platform accepts it. A delivery whose confirmation
                                                ' fails is still found here through its Entrega row.
                                                If PedidoJaProcessado(mCstr(Orders.id).Trim, "D", "", PedidoProcessado) = False Then
                                                    ' "D" is the app code stored in the IFood record for
                                                    ' every order recorded on this path.
                                                    Dim TipoEntrega As String = "D"
                                                    ' Each new order writes a log line carrying the
                                                    ' whole batch's id list plus the id being handled.
                                                    InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "OK - Pedidos = " & VRotinaLog & " - Novo Pedido: " & mCstr(Orders.id).Trim, "", "", "", "", "", "", "", "", "", "", "", "", "OK - Pedidos = " & VRotinaLog & " - Novo Pedido: " & mCstr(Orders.id).Trim)
                                                    DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, VRotinaLog)
                                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()

                                                    ' The folder under the program's start path is
                                                    ' created on first use so the file write below
                                                    ' cannot fail for a missing folder.
                                                    If Not System.IO.Directory.Exists(Application.StartupPath & "\DeliveryDireto") Then
                                                        System.IO.Directory.CreateDirectory(Application.StartupPath & "\DeliveryDireto")
                                                    End If

                                                    'Este bloco FOI INCLUIDO na GRAVAÇÃO CENTRAL DE LEITURA 28/11/2023
                                                    If System.IO.Directory.Exists(Application.StartupPath & "\DeliveryDireto") Then
                                                        ' The file is opened in append mode, so the same
                                                        ' order written twice ends up as two JSON lines in
                                                        ' one PedSimplificado_<id>.Json file.
                                                        Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\DeliveryDireto" & "\PedSimplificado_" & Orders.id.Trim & ".Json", True)
                                                            sw.WriteLine(JsonConvert.SerializeObject(Orders))
                                                            sw.Close()
                                                        End Using
                                                    End If

                                                    ' ArqJson is reused to hold this order's JSON; it is
                                                    ' stored in the grid row and in the IFood record
                                                    ' below.
                                                    ArqJson = JsonConvert.SerializeObject(Orders)

                                                    Dim mCliente As Clientes = New Clientes
                                                    Dim mEntrega As Entrega = New Entrega
                                                    Dim mListaItens As New List(Of MovEntra)
                                                    ' An empty full-JSON argument is passed here, unlike
                                                    ' the manual path, which forwards the caller's
                                                    ' complete payload.
                                                    FunDeliveryDireto.RetornaEntregaDeliveryDireto(Orders, mEntrega, mListaItens, mCliente, mUFCliente, mEstadoCliente, mPaisCliente, "")


                                                    ' Table orders need both type TABLE and a table
                                                    ' object; any other type except DELIVERY and TAKEOUT
                                                    ' falls through without creating any record.
                                                    If mCstr(Orders.type).Trim.ToUpper = "TABLE" And Orders.table IsNot Nothing Then
                                                        ' Only the digits of the table number are kept, e.g.
                                                        ' "Mesa 12" becomes "12"; a number without digits
                                                        ' leaves the order unrecorded.
                                                        If RetornaSomenteNumero(Orders.table.number).Length > 0 Then

                                                            ' The digits become mEntrega.Mesa and are used to
                                                            ' look up the open card for that table; an empty
                                                            ' CARTAO means no card was found and nothing is
                                                            ' recorded for the order.
                                                            Dim mCartao As New Cartao
                                                            mEntrega.Mesa = RetornaSomenteNumero(Orders.table.number)
                                                            'exibição da entrada
                                                            mCartao = mCartao.RetornaCartao(mEntrega.Mesa)

                                                            If mCartao.CARTAO.Length > 0 Then
                                                                Dim VstrColeta As String = ""
                                                                ' Each converted item becomes one table line tied to
                                                                ' the card and to the platform order through
                                                                ' IdLanctoAppIntegracao.
                                                                For Each Itens As MovEntra In mListaItens
                                                                    Dim Termin1 As New Termin1
                                                                    Termin1.aplicacao = "I"
                                                                    Termin1.CANCELA = ""
                                                                    ' The card key is the card code followed by its
                                                                    ' sequence formatted to 4 characters by
                                                                    ' ColocaEspaco.
                                                                    Termin1.CARTAO = mCartao.CARTAO & ColocaEspaco(mCartao.SEQUENCIA.ToString.Trim, 4)
                                                                    Termin1.CODLOJA = mCartao.CODLOJA
                                                                    ' Commission is applied only when both the card and
                                                                    ' the item allow it; any other combination stores
                                                                    ' "N".
                                                                    If mCartao.COMISSAO = "S" And Itens.Comissao = "S" Then
                                                                        Termin1.COMISSAO = "S"
                                                                    Else
                                                                        Termin1.COMISSAO = "N"
                                                                    End If
                                                                    Termin1.COZA = Itens.COZA
                                                                    Termin1.COZB = Itens.COZB
                                                                    Termin1.COZC = Itens.COZC
                                                                    Termin1.DEPART = Itens.DEPART
                                                                    Termin1.FINALIDADE = "VENDA"
                                                                    Termin1.FISCAL = Itens.FISCAL
                                                                    Termin1.FUNCIONAR = Operador
                                                                    ' TimeString starts with hours and minutes, so the
                                                                    ' first five characters give "HH:mm", e.g. "14:35".
                                                                    Termin1.HORA = Mid(TimeString, 1, 5)
                                                                    Termin1.IMPRA = Itens.IMPRA
                                                                    Termin1.IMPRB = Itens.IMPRB
                                                                    Termin1.IMPRC = Itens.IMPRC
                                                                    Termin1.IMPRESSO = Itens.IMPRESSO
                                                                    Termin1.IMPRESSE = Itens.IMPRESSE
                                                                    Termin1.IMPRESSI = Itens.IMPRESSI
                                                                    Termin1.MAIOR = Itens.MAIOR
                                                                    Termin1.MESA = mCartao.CARTAO
                                                                    Termin1.NOMEPROD = Itens.NOMEPROD
                                                                    Termin1.NOMEVENDED = NomeOperador
                                                                    ' Lines start with print count "0" and type "C";
                                                                    ' both print slots are set to "P".
                                                                    Termin1.NroImpressao = "0"
                                                                    Termin1.OBS = Itens.OBS
                                                                    Termin1.PROD = Itens.PRODUTO
                                                                    Termin1.QUANT = Itens.QUANT
                                                                    Termin1.TIPO = "C"
                                                                    Termin1.USOIMP1 = "P"
                                                                    Termin1.USOIMP2 = "P"
                                                                    Termin1.VALOBS = Itens.VALOBS
                                                                    Termin1.VALOR = Itens.VALOR
                                                                    ' VALORREAL copies the item value, since no discount
                                                                    ' is applied to lines from this integration.
                                                                    Termin1.VALORREAL = Itens.VALOR
                                                                    Termin1.DESCONTO = ""
                                                                    Termin1.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    Termin1.IdLanctoAppIntegracao = Orders.id
                                                                    ' InsereTermin1 returns the new line id; only
                                                                    ' positive ids are collected, so lines that fail to
                                                                    ' save are left out of the kitchen print.
                                                                    Dim VLcto_mCartao As Long = Termin1.InsereTermin1(Termin1, Nothing, False)
                                                                    If VLcto_mCartao > 0 Then
                                                                        If VstrColeta.Trim.Length > 0 Then
                                                                            VstrColeta = VstrColeta & "," & VLcto_mCartao.ToString.Trim
                                                                        Else
                                                                            VstrColeta = VLcto_mCartao.ToString.Trim
                                                                        End If
                                                                    End If
                                                                Next
                                                                ' The kitchen print runs once for all saved lines of
                                                                ' the order, and only if at least one line was
                                                                ' saved.
                                                                If VstrColeta.Trim.Length > 0 Then
                                                                    Dim Termin1 As New Termin1
                                                                    Termin1.ImprimeProdutosCozinha(VstrColeta)
                                                                End If

                                                                ' Table grid row: column 4 holds the line id list
                                                                ' instead of an entry id, column 9 the table number,
                                                                ' the marker is "T", and the order JSON goes in an
                                                                ' extra column. The time uses the long format here.
                                                                DataGridView1.Rows.Add(False, "Delivery Direto", "Integrada", VstrColeta, "OK", " ", " ", "OK", mEntrega.Mesa, Now.ToShortDateString & " " & Now.ToLongTimeString, Orders.id, " ", Orders.id, False, "T", ArqJson)
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Me.Refresh()
                                                                ExibeEntrega(Me.DataGridView1.CurrentRow.Index)

                                                                ' After the lines are saved, the order is sent back
                                                                ' to the platform with status APPROVED through a PUT
                                                                ' carrying the admin token.
                                                                Dim VUrlConfirma As String = "https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status"
                                                                Dim ConfirmaClient = New RestClient(VUrlConfirma)
                                                                Dim ConfirmaRequest As RestRequest = New RestRequest(Method.PUT)
                                                                ConfirmaRequest.AddHeader("Content-Type", "application/json")
                                                                ConfirmaRequest.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                                                                ConfirmaRequest.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                                                                ConfirmaRequest.AddHeader("Authorization", "Bearer " & XTokenAdminAPI.access_token)
                                                                Dim PedidoConfirmado As New DeliveryDiretoNovo.AtualizaStatus
                                                                PedidoConfirmado.status = "APPROVED"
                                                                ConfirmaRequest.AddParameter("undefined", JsonConvert.SerializeObject(PedidoConfirmado), ParameterType.RequestBody)
                                                                Dim ConfirmaResponse As IRestResponse = ConfirmaClient.Execute(ConfirmaRequest)
                                                                ' The handled-order record for a table: NumEntrega
                                                                ' holds the table number, IdEntrega is 0 because no
                                                                ' delivery entry exists, and the platform id fills
                                                                ' Code, IdDelivery and IdPedidoIFood. TipoLcto "T"
                                                                ' separates it from delivery records.
                                                                Dim RegistroIFood As New IFood
                                                                RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                                RegistroIFood.Motivo = ""
                                                                RegistroIFood.NumEntrega = mEntrega.Mesa
                                                                RegistroIFood.PastaLeitura = ""
                                                                RegistroIFood.Situacao = "T"
                                                                RegistroIFood.IdEntrega = 0
                                                                RegistroIFood.AppDelivery = TipoEntrega
                                                                RegistroIFood.Code = Orders.id.Trim
                                                                RegistroIFood.IdDelivery = Orders.id.Trim
                                                                RegistroIFood.IdPedidoIFood = Orders.id.Trim
                                                                RegistroIFood.TipoLcto = "T"
                                                                RegistroIFood.JSon = ArqJson
                                                                RegistroIFood.InsereIFood(RegistroIFood)
                                                                If Not (ConfirmaResponse.StatusCode >= 200 And ConfirmaResponse.StatusCode <= 205) Then
                                                                    ' When the platform rejects the status update, the
                                                                    ' failure is logged and the IFood record above
                                                                    ' is kept.
                                                                    InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", ConfirmaResponse.StatusCode.ToString & " - " & ConfirmaResponse.Content, "Status", "", "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status", "", "", "", "", "", "", "", "", "", "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status")
                                                                    ' The failure is also shown on the grid with the
                                                                    ' status code, description and response body.
                                                                    DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status    - Status = " & ConfirmaResponse.StatusCode.ToString & "-" & ConfirmaResponse.StatusDescription & " - " & ConfirmaResponse.Content)
                                                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()
                                                                End If

                                                            End If

                                                            'Aqui termina buscando pelo numéro da mesa

                                                        End If

                                                    ElseIf mCstr(Orders.type).Trim.ToUpper = "DELIVERY" Or mCstr(Orders.type).Trim.ToUpper = "TAKEOUT" Then
                                                        ' Delivery and takeout orders become one delivery
                                                        ' entry with all converted items.
                                                        Dim mNumEntrega As Long = 0
                                                        Dim mVIdEntrega As Long = 0
                                                        ' As on the manual path, a positive entry number
                                                        ' filled by InsereEntrega is the success test; the
                                                        ' returned id is kept for the grid and the IFood
                                                        ' record.
                                                        mVIdEntrega = mEntrega.InsereEntrega(mEntrega, mNumEntrega, mListaItens, False, False, False, False, False, Nothing, False, True, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)

                                                        If mNumEntrega > 0 Then
                                                            ' Column 14 is checked when the entry is a counter
                                                            ' pickup; the marker "E" separates entries from
                                                            ' table rows.
                                                            DataGridView1.Rows.Add(False, "Delivery Direto", "Integrada", mVIdEntrega, "OK", " ", " ", "OK", mNumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                                                   Orders.id, " ", Orders.id, IIf(mEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)

                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                            ExibeEntrega(Me.DataGridView1.CurrentRow.Index)
                                                            ' The confirmation request matches the one sent for
                                                            ' table orders.
                                                            Dim VUrlConfirma As String = "https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status"
                                                            Dim ConfirmaClient = New RestClient(VUrlConfirma)
                                                            Dim ConfirmaRequest As RestRequest = New RestRequest(Method.PUT)
                                                            ConfirmaRequest.AddHeader("Content-Type", "application/json")
                                                            ConfirmaRequest.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                                                            ConfirmaRequest.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                                                            ConfirmaRequest.AddHeader("Authorization", "Bearer " & XTokenAdminAPI.access_token)
                                                            Dim PedidoConfirmado As New DeliveryDiretoNovo.AtualizaStatus
                                                            PedidoConfirmado.status = "APPROVED"
                                                            ConfirmaRequest.AddParameter("undefined", JsonConvert.SerializeObject(PedidoConfirmado), ParameterType.RequestBody)
                                                            Dim ConfirmaResponse As IRestResponse = ConfirmaClient.Execute(ConfirmaRequest)
                                                            ' The handled-order record is written only after the
                                                            ' platform accepts APPROVED. It stores the entry
                                                            ' number and id, TipoLcto "E", and the platform id
                                                            ' in IdDelivery and Code, but leaves IdPedidoIFood
                                                            ' unset.
                                                            If ConfirmaResponse.StatusCode >= 200 And ConfirmaResponse.StatusCode <= 205 Then
                                                                Dim RegistroIFood As New IFood
                                                                RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                RegistroIFood.Motivo = ""
                                                                RegistroIFood.NumEntrega = mNumEntrega
                                                                RegistroIFood.PastaLeitura = ""
                                                                RegistroIFood.Situacao = "T"
                                                                RegistroIFood.IdEntrega = mVIdEntrega
                                                                RegistroIFood.AppDelivery = TipoEntrega
                                                                RegistroIFood.IdDelivery = Orders.id
                                                                RegistroIFood.Code = Orders.id
                                                                RegistroIFood.TipoLcto = "E"
                                                                RegistroIFood.JSon = ArqJson
                                                                RegistroIFood.InsereIFood(RegistroIFood)
                                                            Else
                                                                ' A rejected confirmation leaves the saved entry and
                                                                ' its grid row in place and only logs the failure.
                                                                InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", ConfirmaResponse.StatusCode.ToString & " - " & ConfirmaResponse.Content, "Status", "", "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status", "", "", "", "", "", "", "", "", "", "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status")
                                                                DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha Na Confirmação do Pedido - https://deliverydireto.com.br/admin-api/v1/orders/" & Orders.id & "/status    - Status = " & ConfirmaResponse.StatusCode.ToString & "-" & ConfirmaResponse.StatusDescription & " - " & ConfirmaResponse.Content)
                                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                                Me.Refresh()
                                                            End If
                                                        Else
                                                            ' When the entry was not saved, nothing is sent to
                                                            ' the platform and no grid row is added to
                                                            ' DataGridView1; only the log and request grid
                                                            ' report it.
                                                            InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Falha Na Gravação do Pedido de Entrega - " & Orders.id, "", "", "", "", "", "", "", "", "", "", "", "", "Falha Na Gravação do Pedido de Entrega - " & Orders.id)
                                                            DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha Na Gravação do Pedido de Entrega - " & Orders.id)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If

                                                    End If

                                                End If
                                            End If


                                        Next

                                        ' The highest id seen is saved once, after every order in
                                        ' the batch has been handled; an exception inside the loop
                                        ' skips this save.
                                        FunDeliveryDireto.GravaIdOffSet(VIdPedidoDeliveryDireto)
                                    Else
                                        ' Reached when the response reports SUCCESS but carries no
                                        ' data.
                                        InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", VRotinaLog & "- Nenhum Pedido Retornado", "Status", "", StatusResponse.StatusCode.ToString, "", "", "", "", "", "", "", "", "", VRotinaLog & "- Nenhum Pedido Retornado")
                                        DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, VRotinaLog & "Nenhum Pedido Retornado")
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Me.Refresh()
                                    End If
                                Else
                                    ' Reached when the list's status is anything other than
                                    ' SUCCESS.
                                    InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", VRotinaLog & "- Nenhum Pedido Retornado", "Status", "", StatusResponse.StatusCode.ToString, "", "", "", "", "", "", "", "", "", VRotinaLog & "- Nenhum Pedido Retornado")
                                    DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, VRotinaLog & "Nenhum Pedido Retornado")
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If
                            Else
                                ' Reached when the response body deserialized to Nothing.
                                InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", VRotinaLog & "- Nenhum Pedido Retornado", "Status", "", StatusResponse.StatusCode.ToString, "", "", "", "", "", "", "", "", "", VRotinaLog & "- Nenhum Pedido Retornado")
                                DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, VRotinaLog & "Nenhum Pedido Retornado")
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            End If

                        Else
                            ' The order download itself failed: the code, description and body are
                            ' logged, and no order or offset is touched.
                            InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Erro - Status = " & StatusResponse.StatusCode.ToString & "-" & StatusResponse.StatusDescription & " - " & StatusResponse.Content, "Status", "", StatusResponse.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "Erro - Status = " & StatusResponse.StatusCode.ToString & "-" & StatusResponse.StatusDescription & " - " & StatusResponse.Content)
                            DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Erro - Status = " & StatusResponse.StatusCode.ToString + "-" + StatusResponse.StatusDescription + " - " + StatusResponse.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If

                    End If

                Else
                    ' Missing credentials stop the poll before any network call.
                    InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Erro - EMail - Senha - IdLoja  Incompletos", "Status", "", "Erro", "", "", "", "", "", "", "", "", "", "Erro - EMail - Senha - IdLoja  Incompletos")
                    DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "EMail - Senha - IdLoja  Incompletos")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()
                End If

            End If

        Catch ex As Exception
            ' Any exception in either path ends the call here. Records already written for earlier
            ' orders stay, and the id offset for the batch is not saved.
            InsereLogOperacional(Operador, "Integração", "Delivery Direto", "Status", 2, "Status", "", "Erro - " & ex.Message, "", "", "", "", "", "", "", "", "", "", "", "", "Erro - " & ex.Message)
            DataGridRequisicao.Rows.Add("Delivery Direto", Now.ToShortDateString & " " & Now.ToShortTimeString, "Erro - " & ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Me.Refresh()
        End Try

    End Function

End Class
