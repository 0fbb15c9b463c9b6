Imports RestSharp
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports Rappi orders as local deliveries, either from JSON text passed in or by polling the
    ''' Rappi orders endpoint, and then follows each imported order's platform events. With JSON
    ''' given, only its first line is parsed as a list of orders, and each order is inserted
    ''' straight away with no approval, token or web call. Otherwise a token is requested once and
    ''' kept in TokenRappi across calls. Orders are then fetched, each saved to a file, approved by
    ''' dialog unless approval is automatic, inserted, recorded through IFood.InsereIFood and
    ''' confirmed with a take request; rejected orders are logged and cancelled. Any exception stops
    ''' the whole run and is written to DataGridRequisicao and the operational log.
    ''' </summary>
    Public Function ProcuraPedidosPendentesRappi(Optional ByVal ArqJson As String = "")

        Try

            Dim EntregaRappi = New Rappi.Funcoes

            If ArqJson.Trim.Length > 0 Then

                ' Only the text before the first CRLF is parsed: Mid is 1-based and IndexOf is
                ' 0-based, so for "[...]" followed by CRLF at index 5, Mid(ArqJson, 1, 5) keeps
                ' exactly the five characters before it. A CRLF at index 0 gives 0, not > 0, so
                ' the text is then parsed whole.
                If ArqJson.IndexOf(vbCrLf) > 0 Then
                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                End If

                ' Malformed JSON throws into the Catch below; Nothing is returned only for input
                ' such as "null", and then nothing is imported.
                Dim ArrPedidos As List(Of Rappi.Pedido) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Rappi.Pedido))(ArqJson)


                If ArrPedidos IsNot Nothing Then
                    ' In this branch one Entrega, one item list and one client are created before
                    ' the loop and shared by every order in the JSON, unlike the polling branch,
                    ' which creates fresh ones per order.
                    Dim XEntrega = New Entrega()
                    Dim TMoventra = New List(Of MovEntra)()
                    Dim xcliente = New Clientes

                    For Each Pedido In ArrPedidos

                        EntregaRappi.RetornaEntregaRappi(Pedido, XEntrega, TMoventra, xcliente)
                        Dim NumEntrega As Long = 0
                        Dim IdEntrega As Long = 0

                        ' Success is judged only by NumEntrega being positive after the call; it
                        ' starts at 0, so an unchanged value counts as a failure. The first flag
                        ' is True here but False in the polling branch; the rest of the flag list
                        ' is the same.
                        IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMoventra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, True, False, False, True, False, False, False, False, False, False, False, False)

                        If NumEntrega > 0 Then
                            ' The new id is copied onto the delivery and onto every item so that
                            ' ExibeEntrega and later code see the stored record.
                            XEntrega.IDENTREGA = IdEntrega

                            For Each Produtos In TMoventra
                                Produtos.id_entrega = IdEntrega
                            Next
                            ' The events scan below relies on this column layout: cell 1 holds the
                            ' platform, cell 2 the status, cell 3 the id, cell 8 the delivery
                            ' number and cell 10 the platform order id. The description cell is
                            ' prefixed "Integração Manual" to mark JSON-fed imports.
                            DataGridView1.Rows.Add(False, "Rappi", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.order_detail.order_id, " ", "Integração Manual - " & Pedido.order_detail.order_id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                            ' Selecting the new row makes it the CurrentRow, whose index is what
                            ' ExibeEntrega receives.
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                        Else
                            ' Failed inserts still get a row, marked "Não Integrada" and painted
                            ' red, with IdEntrega and NumEntrega left as whatever the call
                            ' returned.
                            DataGridView1.Rows.Add(False, "Rappi", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.order_detail.order_id, " ", Pedido.order_detail.order_id, False, " ")
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If

                    Next

                End If
            Else

                ' All four Rappi settings must be non-empty; if any is blank nothing is requested,
                ' and the branch at the end logs the gap and calls Button1_Click.
                If VRappiAudience.Length > 0 And VRappiClienteId.Length > 0 And VRappiClientSecret.Length > 0 And VRappiStoreID.Length > 0 Then

                    ' The token is requested only while TokenRappi is empty, so one token serves
                    ' every later call; a failed request clears it below so the next call tries
                    ' again.
                    If TokenRappi.Trim.Length = 0 Then
                        ' ServicePointManager.SecurityProtocol is process-wide, so this setting
                        ' also governs every other HTTPS connection the program opens afterwards.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Ssl3 Or System.Net.SecurityProtocolType.Tls12
                        Dim client As RestClient
                        ' Only the exact text "Produçao" selects production; any other ComboBox2
                        ' text sends the token, orders, take and events requests to the
                        ' development hosts.
                        If ComboBox2.Text = "Produçao" Then
                            client = New RestClient("https://rests-integrations.auth0.com/oauth/token")
                        Else
                            client = New RestClient("https://rests-integrations-dev.auth0.com/oauth/token")
                        End If

                        Dim request As RestRequest = New RestRequest(Method.POST)
                        request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        ' The body is a form-encoded client-credentials grant built from the three
                        ' trimmed settings.
                        request.AddParameter("undefined", "client_id=" & VRappiClienteId.Trim & "&client_secret=" & VRappiClientSecret.Trim & "&audience=" & VRappiAudience.Trim & "&grant_type=client_credentials", ParameterType.RequestBody)
                        Dim response As IRestResponse = client.Execute(request)


                        ' StatusCode is compared as a number, so 200 to 205 count as success (for
                        ' example 200 or 204) and 206 or anything else is a failure.
                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                            DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Token Gerado")
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                            Me.Refresh()

                            Dim MToken = New Rappi.token()
                            ' If the reply has no access_token field, the Length check below
                            ' throws, and the Catch logs it as a "Falha".
                            MToken = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Rappi.token)(response.Content)

                            ' An empty token leaves TokenRappi empty, so the orders block below is
                            ' skipped for this call.
                            If MToken.access_token.Length > 0 Then
                                TokenRappi = MToken.access_token
                            End If

                        Else
                            TokenRappi = ""

                            DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha na Geração do Token - " & response.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            InsereLogOperacional(Operador, "Integração", "Rappi", "Token", 2, "Token", "", response.Content, "Status", "", response.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")

                            Me.Refresh()
                        End If

                    End If

                    ' Runs with a token obtained just above or cached from an earlier call.
                    If TokenRappi.Trim.Length > 0 Then
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Ssl3 Or System.Net.SecurityProtocolType.Tls12
                        Dim client As RestClient

                        If ComboBox2.Text = "Produçao" Then
                            client = New RestClient("https://services.rappi.com.br/api/v2/restaurants-integrations-public-api/orders")
                        Else
                            client = New RestClient("https://microservices.dev.rappi.com/api/v2/restaurants-integrations-public-api/orders")
                        End If

                        Dim request As RestRequest = New RestRequest(Method.GET)
                        request.AddHeader("cache-control", "no-cache")
                        ' The store is picked by the storeId header, not by the URL.
                        request.AddHeader("storeId", VRappiStoreID.Trim)
                        request.AddHeader("Content-Type", "application/json")
                        request.AddHeader("x-authorization", "Bearer " & TokenRappi)
                        Dim response As IRestResponse = client.Execute(request)

                        If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                            ' The full response body is logged before parsing, so a failed parse
                            ' still leaves the raw orders visible.
                            DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Orders - " & response.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                            Me.Refresh()

                            Dim ArrPedidos As List(Of Rappi.Pedido) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Rappi.Pedido))(response.Content)

                            If ArrPedidos IsNot Nothing Then
                                For Each Pedido In ArrPedidos

                                    ' Each order's JSON is kept in a Rappi folder under the
                                    ' application's startup folder, which is created on first use.
                                    If Not Directory.Exists(Application.StartupPath & "\" & "Rappi") Then
                                        Directory.CreateDirectory(Application.StartupPath & "\" & "Rappi")
                                    End If
                                    'Grava Json em Pasta Rappi
                                    Dim PastaRappi As String = Path.GetFullPath(Application.StartupPath & "\" & "Rappi")
                                    ' The order id becomes the file name. The file is written only
                                    ' if the resolved path's folder equals the Rappi folder,
                                    ' ignoring case, so an id whose separators or ".." would
                                    ' resolve elsewhere is not written.
                                    Dim ArqPedidoRappi As String = Path.GetFullPath(PastaRappi & "\" & Pedido.order_detail.order_id.Trim & ".Json")
                                    If Directory.Exists(Application.StartupPath & "\" & "Rappi") AndAlso String.Equals(Path.GetDirectoryName(ArqPedidoRappi), PastaRappi, StringComparison.OrdinalIgnoreCase) Then
                                        Using sw As StreamWriter = New StreamWriter(ArqPedidoRappi, False)
                                            ' Writes the order as a one-element list on a single
                                            ' line, the same shape the ArqJson branch parses, so
                                            ' the first-line cut there keeps it whole.
                                            sw.WriteLine(Newtonsoft.Json.JsonConvert.SerializeObject(New List(Of Rappi.Pedido) From {Pedido}))
                                            sw.Close()
                                        End Using
                                    End If

                                    ' Unlike the ArqJson branch, each order here gets its own
                                    ' Entrega, item list and client.
                                    Dim XEntrega = New Entrega()
                                    Dim TMoventra = New List(Of MovEntra)()
                                    Dim xcliente = New Clientes

                                    EntregaRappi.RetornaEntregaRappi(Pedido, XEntrega, TMoventra, xcliente)
                                    Dim mRespAprovacao As Integer = 0

                                    ' With automatic approval every order is treated as if the
                                    ' dialog had returned OK.
                                    If AprovacaoAutomaticaIntegracao = True Then
                                        mRespAprovacao = DialogResult.OK
                                    Else
                                        Dim fp As New FrmExibePedido
                                        fp.Text = "Pedido Rappi"
                                        fp.XEntrega = XEntrega
                                        fp.TMoventra = TMoventra
                                        fp.XCliente = xcliente
                                        fp.PedidoRappi = Pedido
                                        ' For these two store codes the dialog opens minimized and
                                        ' without an owner form; all others open it owned by this
                                        ' form.
                                        If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                            fp.WindowState = FormWindowState.Minimized
                                            mRespAprovacao = fp.ShowDialog()
                                        Else
                                            mRespAprovacao = fp.ShowDialog(Me)
                                        End If
                                        fp.Dispose()


                                    End If
                                    ' Any sound started through My.Computer.Audio is stopped once
                                    ' the decision is made, whichever way it went.
                                    My.Computer.Audio.Stop()

                                    Dim NumEntrega As Long = 0
                                    Dim IdEntrega As Long = 0

                                    If mRespAprovacao = DialogResult.OK Then

                                        ' ArqJson is reused to hold this single order's JSON for
                                        ' the grid's extra column and the IFood record; the branch
                                        ' choice above was already made, so this does not affect
                                        ' it.
                                        ArqJson = Newtonsoft.Json.JsonConvert.SerializeObject(Pedido)

                                        ' Same insert as the ArqJson branch except for the first
                                        ' flag, which is False here.
                                        IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, True, False, False, True, False, False, False, False, False, False, False, False)

                                        If NumEntrega > 0 Then
                                            XEntrega.IDENTREGA = IdEntrega

                                            For Each Produtos In TMoventra
                                                Produtos.id_entrega = IdEntrega
                                            Next

                                            ' This row carries one extra cell beyond the ArqJson
                                            ' branch's rows: the order's JSON.
                                            DataGridView1.Rows.Add(False, "Rappi", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.order_detail.order_id, " ", Pedido.order_detail.order_id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Me.Refresh()

                                            ExibeEntrega(DataGridView1.CurrentRow.Index)

                                            ' Each imported order is recorded with AppDelivery "X"
                                            ' and Situacao "T"; rejected orders get "R" and the
                                            ' events scan later updates them to "C".
                                            Dim RegistroIFood = New IFood()
                                            With RegistroIFood
                                                .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                .Motivo = ""
                                                .NumEntrega = NumEntrega
                                                .PastaLeitura = ""
                                                .Situacao = "T"
                                                .IdEntrega = mCint(IdEntrega, 0)
                                                .AppDelivery = "X"
                                                .IdDelivery = Pedido.order_detail.order_id
                                                .Code = Pedido.order_detail.order_id
                                                .TipoLcto = "E"
                                                .JSon = ArqJson

                                                .InsereIFood(RegistroIFood)
                                            End With

                                            ' Enviando Take
                                            Dim ClientTake As New RestClient
                                            ' The take is sent only after a successful local
                                            ' insert; if it fails, the local delivery stays and
                                            ' only the row colour and the logs show the failure.
                                            If ComboBox2.Text = "Produçao" Then
                                                ClientTake = New RestClient("https://services.rappi.com.br/api/v2/restaurants-integrations-public-api/orders/" & Pedido.order_detail.order_id.Trim & "/take/")
                                            Else
                                                ClientTake = New RestClient("https://microservices.dev.rappi.com/api/v2/restaurants-integrations-public-api/orders/" & Pedido.order_detail.order_id.Trim & "/take/")
                                            End If

                                            Dim RequestTake As New RestRequest(Method.PUT)
                                            RequestTake.AddHeader("x-authorization", "Bearer " & TokenRappi)
                                            RequestTake.AddHeader("Content-Type", "application/json")
                                            Dim ResponseTake = ClientTake.Execute(RequestTake)

                                            ' On success the status cell is written "Integrada"
                                            ' again, the same value the row was added with.
                                            If ResponseTake.StatusCode >= 200 And ResponseTake.StatusCode <= 205 Then
                                                DataGridView1.Rows(DataGridView1.CurrentRow.Index).Cells(2).Value = "Integrada"
                                            Else
                                                DataGridView1.Rows(DataGridView1.CurrentRow.Index).DefaultCellStyle.BackColor = Color.Red
                                                DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Take - Falha - " & ResponseTake.StatusCode & " - " & ResponseTake.Content)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                InsereLogOperacional(Operador, "Integração", "Rappi", "Take", 2, "Take", "", ResponseTake.Content, "Status", "", ResponseTake.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                                Me.Refresh()
                                            End If

                                        Else
                                            ' A failed insert sends no take and writes no IFood
                                            ' record, so only this red row and NumEntrega show the
                                            ' attempt.
                                            DataGridView1.Rows.Add(False, "Rappi", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.order_detail.order_id, " ", Pedido.order_detail.order_id, False, " ")
                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Me.Refresh()

                                        End If
                                    Else
                                        ' Any dialog result other than OK, such as Cancel, counts
                                        ' as a rejection by the operator.
                                        InsereLogOperacional(Operador, "Integração", "Rappi", "Pedido", 2, "Pedido - " & Pedido.order_detail.order_id, "", "Cancelado Pelo Operador Com Senha", "", "", "", "", "", "", "", "", "", "", "", "", "")

                                        ' Nothing was inserted, so IdEntrega and NumEntrega are
                                        ' still 0 in this row and in the IFood record below.
                                        DataGridView1.Rows.Add(False, "Rappi", "Rejeitada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.order_detail.order_id.Trim, " ", Pedido.order_detail.order_id, False, " ")
                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Me.Refresh()

                                        Dim RegistroIFood = New IFood()
                                        With RegistroIFood
                                            .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                            .Motivo = ""
                                            .NumEntrega = NumEntrega
                                            .PastaLeitura = ""
                                            .Situacao = "R"
                                            .IdEntrega = IdEntrega
                                            .AppDelivery = "X"
                                            .IdDelivery = Pedido.order_detail.order_id
                                            .Code = Pedido.order_detail.order_id

                                            .InsereIFood(RegistroIFood)
                                        End With

                                        ' The row added just above is the current row, so its
                                        ' index identifies the order to cancel.
                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Rappi", False, False, "")
                                    End If

                                Next
                            End If
                        Else
                            ' A failed orders request is logged, but the events scan below still
                            ' runs with the same token.
                            DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Orders - Falha - " & response.StatusCode & " - " & response.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)

                            InsereLogOperacional(Operador, "Integração", "Rappi", "Orders", 2, "Orders", "", response.Content, "Status", "", response.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                            Me.Refresh()
                        End If

                        ' Scans every grid row, including rows from earlier calls and from the
                        ' Button3 search. Only Rappi rows marked Integrada, Expedida, Cancelada or
                        ' Finalizada are queried, so rows marked Rejeitada or Não Integrada never
                        ' are. Rows already Cancelada or Finalizada are queried again on every
                        ' call, and the guards below stop repeat updates.
                        For Each rowItem As DataGridViewRow In DataGridView1.Rows
                            If rowItem.Cells(1).Value = "Rappi" And
                               (rowItem.Cells(2).Value.ToString.Trim = "Integrada" Or rowItem.Cells(2).Value.ToString.Trim = "Expedida" Or rowItem.Cells(2).Value.ToString.Trim = "Cancelada" Or rowItem.Cells(2).Value.ToString.Trim = "Finalizada") Then

                                ' Obtendo Events Por Pedido'
                                Dim ClientEvents As New RestClient
                                If ComboBox2.Text = "Produçao" Then
                                    ClientEvents = New RestClient("https://services.rappi.com.br/api/v2/restaurants-integrations-public-api/orders/" & rowItem.Cells(10).Value.ToString.Trim & "/events")
                                Else
                                    ClientEvents = New RestClient("https://microservices.dev.rappi.com/api/v2/restaurants-integrations-public-api/orders/" & rowItem.Cells(10).Value.ToString.Trim & "/events")

                                End If
                                Dim RequestEvents As New RestRequest(Method.GET)
                                RequestEvents.AddHeader("x-authorization", "Bearer " & TokenRappi)
                                RequestEvents.AddHeader("Content-Type", "application/json")
                                Dim ResponseEvents = ClientEvents.Execute(RequestEvents)

                                If ResponseEvents.StatusCode >= 200 And ResponseEvents.StatusCode <= 205 Then

                                    Dim ArrEvents As List(Of Rappi.events) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Rappi.events))(ResponseEvents.Content)

                                    If ArrEvents IsNot Nothing Then
                                        For Each Events As Rappi.events In ArrEvents

                                            ' The status cell is read again for each event, so
                                            ' once the first cancellation event sets it to
                                            ' "Cancelada", later ones for the same order are
                                            ' ignored. Event names are upper-cased before the
                                            ' comparison, so any letter case matches.
                                            If rowItem.Cells(2).Value <> "Cancelada" And (Events.[event].ToUpper = "CANCEL_BY_USER" Or Events.[event].ToUpper = "CANCELED_WITH_CHARGE" Or Events.[event].ToUpper = "CANCEL_WITHOUT_CHARGES" Or Events.[event].ToUpper = "CANCEL_BY_SUPPORT" Or Events.[event].ToUpper = "CANCEL_BY_SUPPORT_WITH_CHARGE" Or Events.[event].ToUpper = "CANCEL_BY_APPLICATION_USER" Or
                                                 Events.[event].ToUpper = "CANCELED_FROM_CMS" Or Events.[event].ToUpper = "CANCELED_BY_FRAUD_AUTOMATION" Or Events.[event].ToUpper = "CANCELED_STORE_CLOSED" Or Events.[event].ToUpper = "CANCEL_BY_SK_WITH_CHARGE") Then

                                                DataGridView1.Rows(rowItem.Index).Cells(2).Value = "Cancelada"
                                                DataGridView1.Rows(rowItem.Index).DefaultCellStyle.BackColor = Color.Red
                                                Me.Refresh()

                                                Dim RegistroIFood = New IFood()
                                                With RegistroIFood
                                                    .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                    .Motivo = ""
                                                    ' The record is found by the delivery number in cell
                                                    ' 8 and the order id in cell 10; cell 3 is converted
                                                    ' with mCint, so a non-numeric id becomes 0.
                                                    .NumEntrega = DataGridView1.Rows(rowItem.Index).Cells(8).Value
                                                    .PastaLeitura = ""
                                                    .Situacao = "C"
                                                    .IdEntrega = mCint(DataGridView1.Rows(rowItem.Index).Cells(3).Value, 0)
                                                    .AppDelivery = "X"
                                                    .IdDelivery = DataGridView1.Rows(rowItem.Index).Cells(10).Value
                                                    .Code = DataGridView1.Rows(rowItem.Index).Cells(10).Value
                                                    ' Cancellation updates the IFood record written at
                                                    ' import instead of inserting a new one.
                                                    .AtualizarIFood(RegistroIFood)
                                                End With

                                                Dim mNumEntrega As Long
                                                Dim xEntrega = New Entrega

                                                'Código Interno
                                                xEntrega.CancelaEntrega("Cancelado Pela Plataforma", "", DataGridView1.Rows(rowItem.Index).Cells(8).Value, mNumEntrega, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False)

                                                DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Evento de Cancelamento da Plataforma - " & Events.[event].ToUpper & " - " & Events.event_time)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                InsereLogOperacional(Operador, "Integração", "Rappi", "Cancelamento", 2, "Cancelamento", "", "Evento de Cancelamento da Plataforma - " & Events.[event].ToUpper, "Status", "", Events.event_time, "", "", "", "", "", "", "", "", "", "")

                                                Me.Refresh()

                                            End If

                                            ' Trace: with events [CLOSE_ORDER, CANCEL_BY_USER],
                                            ' the row first becomes "Finalizada" and is then
                                            ' cancelled, because "Finalizada" differs from
                                            ' "Cancelada". With the reverse order, CLOSE_ORDER is
                                            ' ignored because the row is already "Cancelada".
                                            If rowItem.Cells(2).Value <> "Finalizada" And rowItem.Cells(2).Value <> "Cancelada" And rowItem.Cells(2).Value <> "Rejeitada" And Events.[event].ToUpper = "CLOSE_ORDER" Then
                                                DataGridView1.Rows(rowItem.Index).Cells(2).Value = "Finalizada"
                                                DataGridView1.Rows(rowItem.Index).DefaultCellStyle.BackColor = Color.Red
                                                Me.Refresh()

                                                Dim RegistroIFood = New IFood()
                                                With RegistroIFood
                                                    .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                    .Motivo = ""
                                                    .NumEntrega = DataGridView1.Rows(rowItem.Index).Cells(8).Value
                                                    .PastaLeitura = ""
                                                    ' Finalization also records Situacao "C", like
                                                    ' cancellation, but it makes no internal
                                                    ' CancelaEntrega call.
                                                    .Situacao = "C"
                                                    .IdEntrega = mCint(DataGridView1.Rows(rowItem.Index).Cells(3).Value, 0)
                                                    .AppDelivery = "X"
                                                    .IdDelivery = DataGridView1.Rows(rowItem.Index).Cells(10).Value
                                                    .Code = DataGridView1.Rows(rowItem.Index).Cells(10).Value
                                                    .AtualizarIFood(RegistroIFood)
                                                End With
                                                'Código Interno
                                                DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Evento de Finalização do Pedido na Plataforma - " & Events.[event].ToUpper & " - " & Events.event_time)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                InsereLogOperacional(Operador, "Integração", "Rappi", "Finalizado", 2, "Finalizado", "", "Evento de Finalização do Pedido na Plataforma - " & Events.[event].ToUpper, "Status", "", Events.event_time, "", "", "", "", "", "", "", "", "", "")

                                                Me.Refresh()

                                            End If

                                        Next
                                    End If
                                Else
                                    DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha em Events - " & ResponseEvents.StatusCode & " - " & ResponseEvents.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    InsereLogOperacional(Operador, "Integração", "Rappi", "Events", 2, "Events", "", ResponseEvents.Content, "Status", "", ResponseEvents.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                    Me.Refresh()
                                End If

                            End If

                        Next

                    End If
                Else
                    ' With incomplete settings no request is made; after logging, Button1_Click is
                    ' invoked directly as if the button had been clicked.
                    DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - Informações Insuficientes na Configuração Rappi")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    InsereLogOperacional(Operador, "Integração", "Rappi", "Configuração", 2, "Configuração", "", "Falha - Informações Insuficientes na Configuração Rappi", "", "", "", "", "", "", "", "", "", "", "", "", "")
                    Me.Refresh()
                    Button1_Click(Button1, New System.EventArgs)

                End If

            End If

        Catch ex As Exception
            ' An exception anywhere ends the whole run, skipping any remaining orders and the
            ' events scan, and ex.Message is logged to both places.
            DataGridRequisicao.Rows.Add("Rappi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - " & ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            InsereLogOperacional(Operador, "Integração", "Rappi", "Falha", 2, "Falha", "", "Falha - " & ex.Message, "", "", "", "", "", "", "", "", "", "", "", "", "")

            Me.Refresh()
        End Try

    End Function

End Class
