' Imports orders from a remote delivery order API and turns them into local deliveries, either
' from one JSON order passed in or by polling the API. In polling mode,
' ProcuraPedidosPendentesAmericanas gets a bearer token with client credentials, opens the
' configured store once, and lists its orders. It then fetches each new order with status R or A
' in full, appends the raw JSON to a file under an Americanas folder beside the executable, and
' passes it to Americanas.Funcoes.RetornaEntregaAmericanas to build an Entrega, its MovEntra items
' and a Clientes. Accepted orders are inserted through Entrega.InsereEntrega, recorded through
' IFood.InsereIFood and approved remotely, while rejected ones are recorded and cancelled through
' CancelarEntrega. TokenAmericanas and VLojaAmericanasAberta are form fields that persist between
' calls, so the token request and the store opening run only when needed, and every outcome is
' shown as a row in DataGridView1 or DataGridRequisicao.
Imports System.IO
Imports System.Net
Imports System.Management
Imports System.Net.Mail

Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.JsonConverter
Imports RestSharp

Imports JWT
Imports MySql.Data.MySqlClient
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Has two modes chosen by ArqJSon: non-blank text is imported as a single order with no
    ''' network calls, while blank text (the default) runs one polling cycle against the remote API.
    ''' All failures, including exceptions from deserialization, HTTP calls or database inserts, are
    ''' caught at the end and logged as a red row in DataGridRequisicao, so callers see no
    ''' exception.
    ''' </summary>
    Public Function ProcuraPedidosPendentesAmericanas(Optional ArqJSon As String = "")
        Try
            ' One Funcoes instance serves both modes, and it converts each deserialized Order into
            ' the Entrega, MovEntra list and Clientes objects given to it.
            Dim Funcoes As New Americanas.Funcoes

            ' Whitespace-only input counts as empty and falls through to the polling branch.
            If ArqJSon.Trim.Length > 0 Then
                ' Only the text before the first CRLF is parsed. For example, with a CRLF at index
                ' 120 the first 120 characters are kept. A CRLF at index 0 gives 0, which fails
                ' the > 0 test, so the text is left whole.
                If ArqJSon.IndexOf(vbCrLf) > 0 Then
                    ArqJSon = Mid(ArqJSon, 1, ArqJSon.IndexOf(vbCrLf))
                End If

                ' A single Order object is expected here, not a list. Null deserialization results
                ' skip the import silently with no grid row.
                Dim pedido As Integracao.Americanas.Order = JsonConvert.DeserializeObject(Of Integracao.Americanas.Order)(ArqJSon)
                If pedido IsNot Nothing Then
                    Dim xentrega As New Entrega
                    Dim tmoventra As New List(Of MovEntra)
                    Dim xcliente As New Clientes

                    ' The three objects created just above are filled in place by
                    ' RetornaEntregaAmericanas, which is why they are created empty first.
                    Funcoes.RetornaEntregaAmericanas(pedido, xentrega, tmoventra, xcliente)

                    ' VNumEntrega starts at 0 and is tested after the insert, so InsereEntrega
                    ' must set it through its by-reference parameter. A value still at 0 is
                    ' treated as a failed insert.
                    Dim VNumEntrega As Long = 0
                    ' The flag list differs from the polling-mode insert further down only in the
                    ' first Boolean, which is True here and False there. Every other argument is
                    ' the same.
                    Dim VIdEntrega As Long = xentrega.InsereEntrega(xentrega, VNumEntrega, tmoventra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, True, False, False)
                    If VNumEntrega > 0 Then
                        ' The new id is copied onto the delivery and onto each item after the
                        ' insert, so later code that reads these objects sees the stored id.
                        xentrega.IDENTREGA = VIdEntrega
                        For Each it In tmoventra
                            it.id_entrega = VIdEntrega
                        Next

                        ' The manual row has 15 values, the last being "E". The polling-mode row
                        ' adds the serialized JSON as a 16th value. The 14th value is True only
                        ' when RETIRARBALCAO is exactly "S".
                        DataGridView1.Rows.Add(New Object() {False, "Americanas", "Integrada", VIdEntrega, "OK", " ", " ", "OK", VNumEntrega, Now.ToShortDateString + " " + Now.ToShortTimeString, pedido.id, " ", "Integração Manual - " + pedido.id, IIf(xentrega.RETIRARBALCAO = "S", True, False), "E"})
                        ' The new row is made current before ExibeEntrega, which receives
                        ' CurrentRow.Index, so the order of these two lines matters.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                        ExibeEntrega(DataGridView1.CurrentRow.Index)

                    Else
                        ' A failed manual insert still gets a row, coloured red, but ExibeEntrega
                        ' is not called for it.
                        DataGridView1.Rows.Add(New Object() {False, "Americanas", "Não Integrada", VIdEntrega, "Falha", " ", " ", "Falha", VNumEntrega, Now.ToShortDateString + " " + Now.ToShortTimeString, pedido.id, " ", pedido.id, False, " "})
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If
                End If

            Else
                ' Polling needs all three settings non-blank: client id, client secret and store
                ' id. If any one is missing, a red configuration-failure row is added instead, and
                ' no request is made.
                If (VClient_Id_Americanas.Trim.Length > 0 And VClient_Secret_Americanas.Trim.Length > 0 And VStore_Id1_Americanas.Trim.Length > 0) Then

                    ' A token is requested only while TokenAmericanas is empty and is then reused
                    ' on every call. It is cleared when a token request fails or a request is refused
                    ' as unauthorized. The field must not be Nothing here, since Trim is called on it.
                    If TokenAmericanas.Trim.Length = 0 Then

                        ' The protocol is set on the process-wide ServicePointManager before each
                        ' request, so it also affects other HTTP calls in the process.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim cliente As RestClient
                        ' Only the exact text "Produçao" selects the production host. Any other
                        ' ComboBox2 text, including a differently accented spelling, sends every
                        ' request in this method to the other host. The same test is repeated
                        ' before each request below.
                        If ComboBox2.Text = "Produçao" Then
                            cliente = New RestClient("https://merchant.api.packk.com.br/oauth/token")
                        Else
                            cliente = New RestClient("https://plataforma.guaxinim.packk.com.br/oauth/token")
                        End If

                        ' The token request is a POST with a JSON body that carries grant_type
                        ' client_credentials, the client id and secret, and an empty scope.
                        Dim request As New RestRequest(Method.POST)
                        request.AddHeader("Accept", "application/json")
                        request.AddHeader("Content-Type", "application/json")

                        Dim tokenenvio As New Integracao.Americanas.tokenEnvio
                        tokenenvio.grant_type = "client_credentials"
                        tokenenvio.client_id = VClient_Id_Americanas
                        tokenenvio.client_secret = VClient_Secret_Americanas
                        tokenenvio.scope = ""

                        ' The serialized tokenEnvio is attached as the raw request body, and the
                        ' "undefined" parameter name is not sent as a field.
                        request.AddParameter("undefined", JsonConvert.SerializeObject(tokenenvio), ParameterType.RequestBody)
                        Dim RetornoWeb As IRestResponse = cliente.Execute(request)

                        ' Statuses 200 through 205 inclusive count as success here and in every
                        ' other request below.
                        If RetornoWeb.StatusCode >= 200 And RetornoWeb.StatusCode <= 205 Then
                            Dim tok As Integracao.Americanas.token = JsonConvert.DeserializeObject(Of Integracao.Americanas.token)(RetornoWeb.Content)
                            ' TokenAmericanas is only overwritten when the response carries a
                            ' non-empty access_token. The "Token Gerado" row is logged either way.
                            If tok.access_token.Length > 0 Then
                                TokenAmericanas = tok.access_token
                            End If

                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Token Gerado"})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                        Else
                            ' A failed token request clears the token and ends this cycle through
                            ' Exit Function, so the store opening and order fetch wait for the
                            ' next call.
                            TokenAmericanas = ""
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha na Geração do Token"})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                            Exit Function
                        End If

                    End If

                    ' The store open request runs only while VLojaAmericanasAberta is False.
                    ' Within this method the flag is only ever set to True, so after one success
                    ' the store is not reopened by later cycles.
                    If TokenAmericanas.Trim.Length > 0 And VLojaAmericanasAberta = False Then
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim cliente As RestClient
                        If ComboBox2.Text = "Produçao" Then
                            cliente = New RestClient("https://merchant.api.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/open")
                        Else
                            cliente = New RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/open")
                        End If

                        ' The open request is a PUT with no body, authorized by the cached bearer
                        ' token.
                        Dim request As New RestRequest(Method.PUT)
                        request.AddHeader("Accept", "application/json")
                        request.AddHeader("Authorization", "Bearer " + TokenAmericanas)

                        Dim RetornoWeb As IRestResponse = cliente.Execute(request)

                        If RetornoWeb.StatusCode >= 200 And RetornoWeb.StatusCode <= 205 Then
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Loja " & VStore_Id1_Americanas & " Aberta"})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                            ' The flag is set only after the success row is logged, so a failed
                            ' open leaves it False and the next cycle tries again.
                            VLojaAmericanasAberta = True
                        Else
                            ' A 401 clears the token, so the next call requests a fresh one before
                            ' retrying the open. Other failure codes keep the token.
                            If RetornoWeb.StatusCode = HttpStatusCode.Unauthorized Then
                                TokenAmericanas = ""
                            End If
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Loja " & VStore_Id1_Americanas & " Não Aberta"})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If
                    End If

                    ' The order listing needs both a token and an opened store. If the open failed
                    ' earlier in this same call, the listing is skipped until a later cycle.
                    If TokenAmericanas.Trim.Length > 0 And VLojaAmericanasAberta = True Then
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                        Dim cliente As RestClient
                        If ComboBox2.Text = "Produçao" Then
                            cliente = New RestClient("https://merchant.api.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders")
                        Else
                            cliente = New RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders")
                        End If

                        ' A GET on the store's orders path returns a JSON array of order
                        ' summaries.
                        Dim request As New RestRequest(Method.GET)
                        request.AddHeader("Accept", "application/json")
                        request.AddHeader("Authorization", "Bearer " + TokenAmericanas)

                        Dim RetornoWeb As IRestResponse = cliente.Execute(request)

                        ' A success whose body is exactly "[]" goes to the ElseIf branch that logs
                        ' "Nenhum Pedido Encontrado". Any other success body, such as "[ ]", is
                        ' parsed here, and an empty list just does nothing.
                        If RetornoWeb.StatusCode >= 200 And RetornoWeb.StatusCode <= 205 AndAlso RetornoWeb.Content <> "[]" Then
                            ' The whole response body is written into the log row, so long
                            ' listings make long grid cells.
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Sucesso na Requisição de Pedidos - " + RetornoWeb.Content})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                            Dim pedido As List(Of Integracao.Americanas.Order) = JsonConvert.DeserializeObject(Of List(Of Integracao.Americanas.Order))(RetornoWeb.Content)
                            If pedido IsNot Nothing Then
                                For Each itemPedido In pedido
                                    ' Only summaries with status "R" or "A" are considered, and
                                    ' every other status is skipped without logging.
                                    If itemPedido.status = "R" Or itemPedido.status = "A" Then
                                        ' verificar se o pedido ja esta na base de dados
                                        If Not PedidoJaProcessado(itemPedido.id, "S", "", Nothing) Then
                                            ' The listing is only a summary, so each order not yet
                                            ' processed is fetched again by its id to get the full
                                            ' details used for the import.
                                            Dim cliente2 As RestClient
                                            If ComboBox2.Text = "Produçao" Then
                                                cliente2 = New RestClient("https://merchant.api.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + itemPedido.id)
                                            Else
                                                cliente2 = New RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + itemPedido.id)
                                            End If

                                            Dim request2 As New RestRequest(Method.GET)
                                            request2.AddHeader("Accept", "application/json")
                                            request2.AddHeader("Authorization", "Bearer " + TokenAmericanas)

                                            Dim RetornoWeb2 As IRestResponse = cliente2.Execute(request2)

                                            ' A failed detail request skips this order with no
                                            ' grid row or log entry. Nothing is recorded for it
                                            ' here, so it is handled again if a later listing
                                            ' still returns it.
                                            If RetornoWeb2.StatusCode >= 200 And RetornoWeb2.StatusCode <= 205 Then
                                                Dim Pedido2 As Integracao.Americanas.Order = JsonConvert.DeserializeObject(Of Integracao.Americanas.Order)(RetornoWeb2.Content)
                                                If Pedido2 IsNot Nothing Then


                                                    ' The folder is created on demand. The Exists check
                                                    ' after it guards the write if creation did not take
                                                    ' effect.
                                                    If Not System.IO.Directory.Exists(Application.StartupPath + "\Americanas") Then
                                                        System.IO.Directory.CreateDirectory(Application.StartupPath + "\Americanas")
                                                    End If
                                                    If System.IO.Directory.Exists(Application.StartupPath + "\Americanas") Then
                                                        ' The file is opened in append mode (True), so
                                                        ' fetching the same order id again adds another line
                                                        ' to its existing file instead of replacing it.
                                                        Using w As StreamWriter = New StreamWriter(Application.StartupPath + "\Americanas\" + itemPedido.id.Trim + ".Json", True)
                                                            w.WriteLine(RetornoWeb2.Content)
                                                            w.Close()
                                                        End Using
                                                    End If

                                                    ' ArqJSon now holds Pedido2 serialized again, not
                                                    ' the raw response body saved in the file above.
                                                    ' This string goes into the grid row and the IFood
                                                    ' record.
                                                    ArqJSon = JsonConvert.SerializeObject(Pedido2)

                                                    Dim xentrega As New Entrega
                                                    Dim tmoventra As New List(Of MovEntra)
                                                    Dim xcliente As New Clientes

                                                    ' Builds the delivery, items and customer from the
                                                    ' detailed order before the approval dialog, which
                                                    ' displays those same objects.
                                                    Funcoes.RetornaEntregaAmericanas(Pedido2, xentrega, tmoventra, xcliente)

                                                    ' Only DialogResult.OK approves, and any
                                                    ' other dialog result, such as Cancel, takes the
                                                    ' rejection branch. With
                                                    ' AprovacaoAutomaticaIntegracao set, no dialog is
                                                    ' shown and every fetched order is accepted.
                                                    Dim ExibePedido As Integer = 0
                                                    If AprovacaoAutomaticaIntegracao Then
                                                        ExibePedido = DialogResult.OK
                                                    Else
                                                        Dim FrmExibePedido2 As New FrmExibePedido
                                                        FrmExibePedido2.Text = "Pedido Americanas Delivery"
                                                        FrmExibePedido2.XEntrega = xentrega
                                                        FrmExibePedido2.TMoventra = tmoventra
                                                        FrmExibePedido2.XCliente = xcliente

                                                        ' For these two VCodLoja values the dialog opens
                                                        ' minimized and without an owner form. Every other
                                                        ' store gets a normal dialog owned by this form.
                                                        If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                            FrmExibePedido2.WindowState = FormWindowState.Minimized
                                                            ExibePedido = FrmExibePedido2.ShowDialog
                                                        Else
                                                            ExibePedido = FrmExibePedido2.ShowDialog(Me)
                                                        End If
                                                        ' The dialog is disposed right after its result is
                                                        ' read, and the result is kept in ExibePedido.
                                                        FrmExibePedido2.Dispose()
                                                    End If
                                                    ' Stops whatever My.Computer.Audio is playing,
                                                    ' whether the order was accepted or rejected, and
                                                    ' also when approval was automatic.
                                                    My.Computer.Audio.Stop()

                                                    Dim VNumEntrega As Long = 0
                                                    Dim VIdEntrega As Long = 0

                                                    ' The delivery is saved locally and recorded with
                                                    ' Situacao "T" before approve is sent. A failed
                                                    ' approve therefore leaves the local records in
                                                    ' place; its row turns red and it is logged.
                                                    If ExibePedido = DialogResult.OK Then
                                                        ' The insert happens only after approval. Its first
                                                        ' flag is False here, where the manual import passes
                                                        ' True.
                                                        VIdEntrega = xentrega.InsereEntrega(xentrega, VNumEntrega, tmoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, True, False, False)
                                                        ' VNumEntrega still at 0 means the insert failed. In
                                                        ' that case no IFood record is written and no
                                                        ' approve request is sent.
                                                        If VNumEntrega > 0 Then
                                                            xentrega.IDENTREGA = VIdEntrega
                                                            For Each it In tmoventra
                                                                it.id_entrega = VIdEntrega
                                                            Next

                                                            ' The 16th value, ArqJSon, keeps the serialized
                                                            ' order on the grid row itself.
                                                            DataGridView1.Rows.Add(New Object() {False, "Americanas", "Integrada", VIdEntrega, "OK", " ", " ", "OK", VNumEntrega, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido2.id, " ", Pedido2.id, IIf(xentrega.RETIRARBALCAO = "S", True, False), "E", ArqJSon})
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                            ' ExibeEntrega receives the index of the row just
                                                            ' made current.
                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                            ' An IFood record with Situacao "T" links the local
                                                            ' delivery (NumEntrega and IdEntrega) to the remote
                                                            ' order id, which fills both IdDelivery and Code.
                                                            ' mCint converts the Long id, with 0 as its second
                                                            ' argument.
                                                            Dim Delivery As New IFood()

                                                            Delivery.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                            Delivery.Motivo = ""
                                                            Delivery.NumEntrega = VNumEntrega
                                                            Delivery.PastaLeitura = ""
                                                            Delivery.Situacao = "T"
                                                            Delivery.IdEntrega = mCint(VIdEntrega, 0)
                                                            Delivery.AppDelivery = "S"
                                                            Delivery.IdDelivery = Pedido2.id
                                                            Delivery.Code = Pedido2.id
                                                            Delivery.TipoLcto = "E"
                                                            Delivery.JSon = ArqJSon
                                                            ' The record is saved before the approve request, so
                                                            ' it persists even when the approval below fails.
                                                            Delivery.InsereIFood(Delivery)


                                                            Dim cliente3 As New RestClient
                                                            If ComboBox2.Text = "Produçao" Then
                                                                cliente3 = New RestClient("https://merchant.api.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + itemPedido.id + "/approve")
                                                            Else
                                                                cliente3 = New RestClient("https://plataforma.guaxinim.packk.com.br/api/v2/stores/" + VStore_Id1_Americanas + "/orders/" + itemPedido.id + "/approve")
                                                            End If

                                                            ' The approve request is a POST carrying a
                                                            ' TempoPreparacao body.
                                                            Dim request3 As New RestRequest(Method.POST)
                                                            request3.AddHeader("Accept", "application/json")
                                                            request3.AddHeader("Content-Type", "application/json")
                                                            request3.AddHeader("Authorization", "Bearer " + TokenAmericanas)

                                                            Dim TempoPreparacao As New Integracao.Americanas.TempoPreparacao

                                                            ' The text of TxTempoEntrega is sent as the time
                                                            ' value without parsing or checks, so a blank or
                                                            ' non-numeric entry goes to the API as-is.
                                                            TempoPreparacao.time = TxTempoEntrega.Text
                                                            request3.AddParameter("application/json", JsonConvert.SerializeObject(TempoPreparacao), ParameterType.RequestBody)
                                                            Dim RetornoWeb3 As IRestResponse = cliente3.Execute(request3)

                                                            ' This relies on CurrentRow still being the row
                                                            ' added above, which the code after ExibeEntrega
                                                            ' does not reset.
                                                            If RetornoWeb3.StatusCode >= 200 And RetornoWeb3.StatusCode <= 205 Then
                                                                DataGridView1.Rows(DataGridView1.CurrentRow.Index).Cells(2).Value = "Integrada"
                                                            Else
                                                                DataGridView1.Rows(DataGridView1.CurrentRow.Index).DefaultCellStyle.BackColor = Color.Red
                                                                ' A failed approve marks the order's row red and
                                                                ' logs the status code and body. The local delivery
                                                                ' and its IFood record stay as they are.
                                                                DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Approve - Falha - " & RetornoWeb3.StatusCode & " - " & RetornoWeb3.Content})
                                                            End If
                                                        Else
                                                            ' A failed insert produces only a red "Não
                                                            ' Integrada" row for this order, with no remote call
                                                            ' and no IFood record.
                                                            DataGridView1.Rows.Add(New Object() {False, "Americanas", "Não Integrada", VIdEntrega, "Falha", " ", " ", "Falha", VNumEntrega, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido2.id, " ", Pedido2.id, False, " "})
                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If

                                                    Else

                                                        ' On rejection InsereEntrega was never called, so
                                                        ' VIdEntrega and VNumEntrega are still 0 in this row
                                                        ' and in the record below.
                                                        DataGridView1.Rows.Add(New Object() {False, "Americanas", "Rejeitada", VIdEntrega, "OK", " ", " ", "OK", VNumEntrega, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido2.id.Trim, " ", Pedido2.id.Trim, False, " "})
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Me.Refresh()

                                                        ' The rejection record uses Situacao "R" and sets
                                                        ' neither JSon nor TipoLcto, unlike the accepted
                                                        ' record.
                                                        Dim Delivery As New IFood()

                                                        Delivery.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                        Delivery.Motivo = ""
                                                        Delivery.NumEntrega = VNumEntrega
                                                        Delivery.PastaLeitura = ""
                                                        Delivery.Situacao = "R"
                                                        Delivery.IdEntrega = VIdEntrega
                                                        Delivery.AppDelivery = "S"
                                                        Delivery.IdDelivery = Pedido2.id
                                                        Delivery.Code = Pedido2.id

                                                        Delivery.InsereIFood(Delivery)

                                                        ' Cancels the entry for the red row just made
                                                        ' current, passing a fixed operator-cancellation
                                                        ' reason. No rejection request goes to the remote
                                                        ' API from this method.
                                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Americanas", False, False, "")

                                                    End If


                                                End If

                                            End If

                                        End If

                                    End If
                                Next
                            End If

                        ElseIf RetornoWeb.StatusCode >= 200 And RetornoWeb.StatusCode <= 205 Then
                            ' An exact "[]" body is a successful poll with no orders, so only a
                            ' log row is added.
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Sucesso na Requisição de Pedidos - Nenhum Pedido Encontrado"})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        Else
                            ' As with the store open, only a 401 clears the cached token, and
                            ' other failures keep it for the next cycle.
                            If RetornoWeb.StatusCode = HttpStatusCode.Unauthorized Then
                                TokenAmericanas = ""
                            End If
                            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha Na Requisição de Pedidos - " + RetornoWeb.Content})
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If
                    End If
                Else
                    ' Missing credentials produce a red row in the orders grid rather than the
                    ' request log, with the reason in the 12th column.
                    DataGridView1.Rows.Add(New Object() {False, "Americanas", "", "", "Falha", " ", " ", "Falha", "", Now.ToShortDateString + " " + Now.ToShortTimeString, "", "Informações Insuficientes na Configuração Americanas", " ", False, " "})
                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                    Me.Refresh()

                    ' Button1's click handler is then run directly with empty event arguments.
                    Button1_Click(Button1, New System.EventArgs)
                End If

            End If

        Catch ex As Exception
            ' Any exception ends the current cycle where it occurs. Orders already handled earlier
            ' in the loop keep their rows and records, while the remaining ones wait for the next
            ' call.
            DataGridRequisicao.Rows.Add(New Object() {"Americanas", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha - " + ex.Message})
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Me.Refresh()
            Exit Function
        End Try
    End Function

End Class
