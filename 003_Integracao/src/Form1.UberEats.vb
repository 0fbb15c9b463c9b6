' Polls the Uber Eats order API for one of up to two configured stores, or imports a single order
' given as JSON text, and turns each new order into a local delivery (Entrega) with its item list
' (MovEntra). When polling, the method gets a read-scoped token, lists created or cancelled
' orders, downloads each new created order and saves its raw JSON in an UberEats folder beside the
' executable. Unless automatic approval is on, it asks the operator; on approval it inserts the
' delivery and calls the accept endpoint with a second, order-scoped token. Cancelled orders are
' matched through the tracking records written in mMotivo on acceptance, rejection or
' cancellation, so a second poll of the same list does not cancel or record an order twice.
' Outcomes appear as rows in DataGridView1, and configuration or request failures appear in
' DataGridRequisicao.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.IO
Imports RestSharp
Imports System.Net
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json.Linq
Imports System.Data.DataTableExtensions
Imports MySql.Data.MySqlClient
Imports System.Drawing
Imports System.Net.Security
Imports System.Threading.Thread
Imports JWT
Imports JWT.Serializers
Imports JWT.Algorithms
Imports System.Web.Script.Serialization

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "[INTEGRACAO UBERS PEDIDOS BALCÃO ]"

    ''' <summary>
    ''' Has two modes. A non-empty ArqJson imports one order with no network calls. An empty ArqJson
    ''' polls the API: PegarPedidosCriados chooses the created-orders list, and otherwise the
    ''' canceled-orders list is fetched. No return value is assigned, so results go only to the
    ''' grids, the JSON files and the database.
    ''' </summary>
    Public Function ProcuraPedidosPendentesUberEats(PegarPedidosCriados As Boolean, PegarPedidosCancelados As Boolean, Optional ArqJson As String = "")
        ' Static keeps this counter across calls. With both store ids set, a call for cancelled
        ' orders moves it to the other store, so each store gets a created-orders call and a
        ' cancelled-orders call in turn. With only the first store set, it stays 1.
        Static var_conta As Integer = 1
        Dim token_url As String = ""
        Dim token_url2 As String
        Dim mCodLoja As String
        ' If neither store branch below matches, mCodLoja stays unset and is then used in the
        ' store URL. Any exception inside the Try ends the whole call, including the order loop,
        ' and is logged by the Catch at the end. Orders not yet reached in the loop wait for a
        ' later poll.
        Try
            Dim Funcoes As UberEats.Funcoes = New UberEats.Funcoes
            ' Store choice follows the static counter: counter 1 with the first store id set uses
            ' that store, and counter 2 with the second id set uses the second. The counter
            ' changes before any request is made, so a failed call still moves on to the other
            ' store.
            If Module1.Vid_loja_UberEats.Length > 0 And var_conta = 1 Then
                mCodLoja = Module1.Vid_loja_UberEats
                If Module1.Vid_loja_UberEats2.Length > 0 And PegarPedidosCancelados Then
                    var_conta = 2
                End If

            ElseIf Module1.Vid_loja_UberEats2.Length > 0 And var_conta = 2 Then
                mCodLoja = Module1.Vid_loja_UberEats2
                If Module1.Vid_loja_UberEats.Length > 0 And PegarPedidosCancelados Then
                    var_conta = 1
                End If
            End If

            ' Manual import path: one order is parsed from the text and inserted directly. This
            ' path has no operator dialog, no PedidoJaProcessado check and no accept call to the
            ' platform.
            If ArqJson.Length > 0 Then
                ' ArqJson must contain a CRLF, because only the text before the first one is
                ' parsed. Example: if "{...}" is followed by vbCrLf at index 10, Mid(…, 1, 10)
                ' returns characters 0 to 9, which is exactly the JSON. With no CRLF, IndexOf
                ' gives -1, Mid raises an error, and the Catch logs it.
                ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                Dim Order As UberEats.[Order] = New UberEats.Order
                Order = JsonConvert.DeserializeObject(Of UberEats.Order)(ArqJson)


                If Not (Order Is Nothing) Then
                    ' States CREATED and ACCEPTED are both accepted here, compared
                    ' case-sensitively, whereas the polling loop upper-cases the state and accepts
                    ' only CREATED.
                    If (Order.current_state = "CREATED" Or Order.current_state = "ACCEPTED") And mCstr(Order.eater.first_name & " " & Order.eater.last_name).Length > 0 Then
                        Dim EntregaID As String
                        Dim mEntrega As Entrega = New Entrega
                        Dim mMovEntra As List(Of MovEntra) = New List(Of MovEntra)
                        EntregaID = Order.id

                        ' Fills mEntrega and mMovEntra from the order, and InsereEntrega below
                        ' consumes exactly these two objects.
                        Funcoes.RetornaEntregaUberEats(Order, mEntrega, mMovEntra)
                        Dim id As Long = 0
                        Dim IdEntrega As Long = 0

                        ' Returns the new delivery id and sets id through the second argument. A
                        ' positive id is the only success test used. Apart from the first flag,
                        ' the flag list matches the one in the polling path; there the first flag
                        ' is False and here it is True.
                        IdEntrega = mEntrega.InsereEntrega(mEntrega, id, mMovEntra, True, False, False, False, False, Nothing, False, False, False, True, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                        If id > 0 Then
                            ' The element order in this array must match the column order of
                            ' DataGridView1. The polling path adds a sixteenth element carrying
                            ' the order JSON.
                            DataGridView1.Rows.Add(New Object() {False, "UberEats", "Integrada", IdEntrega, "OK",
                                                                  " ", " ", "OK", id, Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, Order.id,
                                                                  " ", "Integração Manual - " & Order.id, IIf(mEntrega.RETIRARBALCAO = "S", True, False), "E"})
                            ' CurrentCell is moved to the new row first because ExibeEntrega is
                            ' given CurrentRow.Index. Without this step, the previously selected
                            ' row would be displayed.
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                        End If
                    ElseIf mCstr(Order.eater.first_name & " " & Order.eater.last_name).Length = 0 Then

                        ' Records the order as not integrated. It shows a red row explaining that
                        ' the customer cannot be identified, and nothing is inserted.
                        DataGridView1.Rows.Add(New Object() {False, "UberEats", "Não Integrada", "0", "Pedido Cancelado",
                                                                  " ", " ", "OK", " ", Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, Order.eater.first_name & " " & Order.eater.last_name,
                                                                  "Pedido Sem Nome/Sobrenome. Não há como identificar o Cliente", Order.id,
                                                                  False, " "})
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red


                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If
                End If
            Else
                ' Both the client id and the client secret must be non-blank after trimming.
                ' Otherwise the Else at the end of this block logs a configuration failure and no
                ' request is sent.
                If (Vclient_id_UberEats.Trim.Length > 0 And Vclient_secret_UberEats.Trim.Length > 0) Then
                    Dim id As Long = 0
                    Dim IdEntrega As Long = 0

                    ' Sets TLS 1.2 on ServicePointManager, which affects every later connection in
                    ' the process, not just these requests.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                    ' Client-credentials token request with the read scope. That scope is enough
                    ' to list and read orders, but accepting an order needs the separate
                    ' eats.order token requested after insertion.
                    Dim client As RestClient = New RestClient("https://login.uber.com/oauth/v2/token?client_id=" & Vclient_id_UberEats.Trim & "&client_secret=" & Vclient_secret_UberEats.Trim & "&grant_type=client_credentials&scope=eats.store.orders.read")
                    Dim request As RestRequest = New RestRequest(Method.POST)

                    Dim response As IRestResponse = client.Execute(request)

                    If response.StatusCode = HttpStatusCode.OK Then

                        Dim Token As UberEats.Token = New UberEats.Token
                        Token = JsonConvert.DeserializeObject(Of UberEats.Token)(response.Content)

                        ' Token must deserialize and carry a non-empty access_token. Any other
                        ' content silently ends the poll with no grid row.
                        If Not (Token Is Nothing) AndAlso Token.access_token.Length > 0 Then
                            token_url = Token.access_token
                            Dim response2 As IRestResponse
                            If PegarPedidosCriados = True Then
                                ' Created orders are requested with a limit of 50 per call, and
                                ' any beyond that wait for later polls. The canceled-orders
                                ' request below sets no limit.
                                Dim client2 As RestClient = New RestClient("https://api.uber.com/v1/eats/stores/" & mCodLoja & "/created-orders?limit=50")
                                Dim request2 As RestRequest = New RestRequest(Method.GET)
                                request2.AddHeader("Authorization", "Bearer " & token_url)
                                request2.AddHeader("Content-Type", "application/json")
                                response2 = client2.Execute(request2)
                            Else
                                Dim client2 As RestClient = New RestClient("https://api.uber.com/v1/eats/stores/" & mCodLoja & "/canceled-orders")
                                Dim request2 As RestRequest = New RestRequest(Method.GET)
                                request2.AddHeader("Authorization", "Bearer " & token_url)
                                request2.AddHeader("Content-Type", "application/json")
                                response2 = client2.Execute(request2)
                            End If

                            If response2.StatusCode = HttpStatusCode.OK Then

                                ' The folder is created when missing and checked again before
                                ' writing. Each list response is appended to a file named from the
                                ' current short date and time, so polls within the same minute add
                                ' to one file.
                                If Not System.IO.Directory.Exists(Application.StartupPath & "\UberEats") Then
                                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\UberEats")
                                End If

                                If System.IO.Directory.Exists(Application.StartupPath & "\UberEats") Then
                                    Using file As System.IO.StreamWriter = New StreamWriter(Application.StartupPath & "\UberEats\ListaPed" & Module1.RetornaSomenteNumero(Date.Now.ToShortDateString.Trim) & "_" & Module1.RetornaSomenteNumero(Date.Now.ToShortTimeString) & ".Json", True)

                                        file.WriteLine(response2.Content)
                                        file.Close()
                                    End Using
                                End If

                                Dim orders As UberEats.Orders
                                orders = JsonConvert.DeserializeObject(Of UberEats.Orders)(response2.Content)

                                ' Orders whose list is null or empty are skipped without any grid
                                ' row.
                                If Not (orders Is Nothing) AndAlso orders.orders.Count > 0 Then

                                    For Each item As UberEats.Ordernacao In orders.orders
                                        ' With PegarPedidosCriados set, the list fetched is
                                        ' created-orders, but an item in a CANCELED state in that
                                        ' list can still reach the ElseIf if
                                        ' PegarPedidosCancelados is also True.
                                        If PegarPedidosCriados = True And item.current_state.ToUpper = "CREATED" Then

                                            Dim client3 As RestClient = New RestClient("https://api.uber.com/v2/eats/order/" & item.id.Trim)
                                            Dim request3 As RestRequest = New RestRequest(Method.GET)
                                            request3.AddHeader("Authorization", "Bearer " & token_url)
                                            request3.AddHeader("Content-Type", "application/json")

                                            Dim response3 As IRestResponse = client3.Execute(request3)

                                            ' Details are used only when the fetch returns 200 and
                                            ' PedidoJaProcessado does not report the id as already
                                            ' handled under the "U" code. This keeps orders that
                                            ' stay in the created list across polls from being
                                            ' inserted again.
                                            If response3.StatusCode = HttpStatusCode.OK And Not PedidoJaProcessado(item.id, "U", "", Nothing) Then

                                                If Not System.IO.Directory.Exists(Application.StartupPath & "\UberEats") Then
                                                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\UberEats")
                                                End If

                                                If System.IO.Directory.Exists(Application.StartupPath & "\UberEats") Then
                                                    ' Raw order JSON goes to Ped<order id>.Json in
                                                    ' append mode, so fetching the same order again adds
                                                    ' another copy to that file.
                                                    Using file As System.IO.StreamWriter = New StreamWriter(Application.StartupPath & "\UberEats\Ped" & item.id.Trim & ".Json", True)

                                                        file.WriteLine(response3.Content)
                                                        file.Close()
                                                    End Using
                                                End If

                                                Dim Order As UberEats.Order = New UberEats.Order
                                                Order = JsonConvert.DeserializeObject(Of UberEats.Order)(response3.Content)
                                                ' At least one of first or last name must be
                                                ' non-empty. This is looser than the manual path,
                                                ' which tests the joined full name.
                                                If mCstr(Order.eater.first_name).Length > 0 Or mCstr(Order.eater.last_name).Length > 0 Then
                                                    ' The sound file, if present, loops in the
                                                    ' background while the operator decides. Audio.Stop
                                                    ' after the decision ends it in both the automatic
                                                    ' and dialog cases.
                                                    If IO.File.Exists(Application.StartupPath & "\sino.wav") Then My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                    Dim EntregaID As String
                                                    Dim mEntrega As Entrega = New Entrega
                                                    Dim mMovEntra As List(Of MovEntra) = New List(Of MovEntra)
                                                    EntregaID = Order.id

                                                    Funcoes.RetornaEntregaUberEats(Order, mEntrega, mMovEntra)
                                                    ' Copies the delivery's customer fields into a
                                                    ' Clientes object, which is used only to fill the
                                                    ' review dialog. ENDER and ENDERENT both receive the
                                                    ' delivery address.
                                                    Dim mCliente As Clientes = New Clientes

                                                    mCliente.CODIGO = mEntrega.CLIENTE
                                                    mCliente.BAIRRO = mEntrega.BAIRRO
                                                    mCliente.CELULAR = mEntrega.CELULAR
                                                    mCliente.CEP = mEntrega.CEP
                                                    mCliente.CIDADE = mEntrega.Cidade
                                                    mCliente.CPF = mEntrega.cpf
                                                    mCliente.EMAIL = mEntrega.EMAIL
                                                    mCliente.ENDER = mEntrega.Endereco
                                                    mCliente.ENDERENT = mEntrega.Endereco
                                                    mCliente.ESTADO = mEntrega.UF
                                                    mCliente.FONE = mEntrega.FONE
                                                    mCliente.NOME = mEntrega.NOMCLIENTE
                                                    mCliente.NUMERO = mEntrega.NUMERO
                                                    mCliente.OBSCLI = mEntrega.OBSCLI


                                                    Dim Pedido As UberEats.Pedido = New UberEats.Pedido

                                                    Dim mUberCliente As UberEats.customer = New UberEats.customer
                                                    Dim deliveryAddress As UberEats.deliveryAddress = New UberEats.deliveryAddress

                                                    Pedido.createdAt = mEntrega.DATAC
                                                    mUberCliente.email = mEntrega.EMAIL
                                                    mUberCliente.name = mEntrega.NOMCLIENTE
                                                    mUberCliente.phone = mEntrega.FONE
                                                    Pedido.customer = mUberCliente

                                                    deliveryAddress.city = mEntrega.Cidade
                                                    deliveryAddress.complement = mEntrega.Complement
                                                    deliveryAddress.neighborhood = mEntrega.BAIRRO
                                                    deliveryAddress.postalCode = mEntrega.CEP
                                                    deliveryAddress.reference = mEntrega.Reference
                                                    deliveryAddress.state = mEntrega.UF
                                                    deliveryAddress.streetName = mEntrega.Endereco
                                                    deliveryAddress.streetNumber = mEntrega.NUMERO
                                                    Pedido.deliveryAddress = deliveryAddress

                                                    Pedido.deliveryDateTime = mEntrega.DATAENTREGA
                                                    Pedido.deliveryFee = mEntrega.TARIFA

                                                    Pedido.id = mEntrega.NumeroPedidoDelivery

                                                    Dim Resposta As Integer = 0
                                                    ' With automatic approval, the result is forced to
                                                    ' OK and no dialog opens. Each CREATED order is then
                                                    ' inserted and accepted without operator input.
                                                    If AprovacaoAutomaticaIntegracao Then
                                                        Resposta = DialogResult.OK
                                                    Else
                                                        Dim FrmExibePedido As FrmExibePedido = New FrmExibePedido
                                                        FrmExibePedido.Text = "Pedido UberEats"

                                                        FrmExibePedido.XEntrega = mEntrega
                                                        FrmExibePedido.TMoventra = mMovEntra
                                                        FrmExibePedido.XCliente = mCliente
                                                        ' The dialog gets the mapped delivery, its items,
                                                        ' the customer copy and the raw order. Any change it
                                                        ' makes to mEntrega or mMovEntra is what
                                                        ' InsereEntrega later saves.
                                                        FrmExibePedido.PedidoUberEats = Order

                                                        ' For store codes 2296 and 2367 the dialog opens
                                                        ' minimized and without an owner form. Every other
                                                        ' store gets a normal modal dialog owned by this
                                                        ' form.
                                                        If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                            FrmExibePedido.WindowState = FormWindowState.Minimized
                                                            Resposta = FrmExibePedido.ShowDialog

                                                        Else
                                                            Resposta = FrmExibePedido.ShowDialog(Me)
                                                        End If
                                                        ' Disposed right after ShowDialog returns, because a
                                                        ' form shown modally is not disposed when it closes.
                                                        FrmExibePedido.Dispose()
                                                    End If


                                                    My.Computer.Audio.Stop()
                                                    If Resposta = DialogResult.OK Then
                                                        ' The serialized order is reused as the JSON stored
                                                        ' in the grid row and in the tracking record. The
                                                        ' ArqJson parameter is free here because it was
                                                        ' empty to reach this path.
                                                        ArqJson = JsonConvert.SerializeObject(Order)
                                                        id = 0
                                                        IdEntrega = 0
                                                        IdEntrega = mEntrega.InsereEntrega(mEntrega, id, mMovEntra, False, False, False, False, False, Nothing, False, False, False, True, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                        If id > 0 Then

                                                            ' Second token, scoped for order actions, is
                                                            ' requested only after the delivery is saved. If it
                                                            ' or the accept call fails, the delivery stays
                                                            ' inserted, but no grid row or tracking record is
                                                            ' written.
                                                            Dim client4 As RestClient = New RestClient("https://login.uber.com/oauth/v2/token?client_id=" & Vclient_id_UberEats.Trim & "&client_secret=" & Vclient_secret_UberEats.Trim & "&grant_type=client_credentials&scope=eats.order")
                                                            Dim request4 As RestRequest = New RestRequest(Method.POST)

                                                            Dim response4 As IRestResponse = client4.Execute(request4)

                                                            If response4.StatusCode = HttpStatusCode.OK Then

                                                                Dim Token2 As UberEats.Token = New UberEats.Token
                                                                Token2 = JsonConvert.DeserializeObject(Of UberEats.Token)(response4.Content)

                                                                If Not (Token2 Is Nothing) AndAlso Token2.access_token.Length > 0 Then
                                                                    token_url2 = Token2.access_token
                                                                    Dim client5 As RestClient = New RestClient("https://api.uber.com/v1/eats/orders/" & item.id.Trim & "/accept_pos_order")
                                                                    Dim request5 As RestRequest = New RestRequest(Method.POST)
                                                                    request5.AddHeader("Authorization", "Bearer " & token_url2)
                                                                    request5.AddHeader("Content-Type", "application/json")

                                                                    Dim mReason As String = "Pedido Aceito"
                                                                    ' Builds the body {"reason" : "Pedido Aceito"} by
                                                                    ' hand, with Chr(34) supplying each double quote.
                                                                    Dim mBody As String = "{" & Chr(34) & "reason" & Chr(34) & " : " & Chr(34) & mReason.Trim & Chr(34) & "}"

                                                                    ' Sends mBody as the raw request body of the accept
                                                                    ' POST.
                                                                    request5.AddParameter("undefined", mBody, ParameterType.RequestBody)

                                                                    Dim response5 As IRestResponse = client5.Execute(request5)
                                                                    ' Both 200 and 204 count as accepted, and only then
                                                                    ' are the grid row and tracking record written.
                                                                    If response5.StatusCode = HttpStatusCode.OK Or response5.StatusCode = HttpStatusCode.NoContent Then
                                                                        DataGridView1.Rows.Add(New Object() {False, "UberEats", "Integrada", IdEntrega, "OK",
                                                                                                                  " ", " ", "OK", id, Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, item.id,
                                                                                                                  " ", Order.id, IIf(mEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson})
                                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                        Me.Refresh()
                                                                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                        ' This tracking record links the platform order
                                                                        ' (Code and IdDelivery) to the local delivery
                                                                        ' (IdEntrega, NumEntrega) with state "T". The
                                                                        ' cancelled-orders branch later finds it by order id
                                                                        ' and uses IdEntrega to cancel the delivery.
                                                                        Dim mMotivo As IFood = New IFood
                                                                        mMotivo.DataEfetivacao = Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString
                                                                        mMotivo.Motivo = ""
                                                                        mMotivo.NumEntrega = id
                                                                        mMotivo.Situacao = "T"
                                                                        mMotivo.IdEntrega = IdEntrega
                                                                        mMotivo.AppDelivery = "U"
                                                                        mMotivo.Code = item.id
                                                                        mMotivo.IdDelivery = Order.id
                                                                        mMotivo.PastaLeitura = mCstr(Order.external_reference_id)
                                                                        mMotivo.TipoLcto = "E"
                                                                        mMotivo.JSon = ArqJson
                                                                        mMotivo.InsereIFood(mMotivo)

                                                                    End If
                                                                End If

                                                            End If


                                                        End If

                                                    Else
                                                        'Rejeitar Pedido

                                                        DataGridView1.Rows.Add(New Object() {False, "UberEats", "Rejeitada", "", "OK",
                                                                                                  " ", " ", "OK", "", Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, Order.id,
                                                                                                  "Pedido Rejeitado Com Senha Pelo Operador", Order.id, False, " "})
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.PaleVioletRed
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Me.Refresh()
                                                        Dim mMotivo As IFood = New IFood
                                                        mMotivo.DataEfetivacao = Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString
                                                        mMotivo.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                                        mMotivo.NumEntrega = 0
                                                        mMotivo.Situacao = "R"
                                                        mMotivo.IdEntrega = 0
                                                        mMotivo.AppDelivery = "U"
                                                        mMotivo.IdDelivery = Order.id
                                                        mMotivo.Code = Order.id
                                                        mMotivo.PastaLeitura = " "
                                                        mMotivo.InsereIFood(mMotivo)
                                                        ' Acts on the row just added and made current above,
                                                        ' so the row selection must not change between these
                                                        ' steps.
                                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "UberEats", False, False, "")
                                                    End If


                                                End If

                                            End If

                                        ElseIf PegarPedidosCancelados = True And item.current_state.ToUpper = "CANCELED" Then

                                            Dim mMotivo As IFood = New IFood
                                            ' Looks up the tracking record by platform order id
                                            ' under app code "U". A Nothing result means the order
                                            ' was never accepted or rejected here.
                                            mMotivo = mMotivo.RetornaIFood("", item.id, "U", "", "")
                                            If Not (mMotivo Is Nothing) Then
                                                ' Cancels only a linked delivery that is not yet in
                                                ' state "C". Because the canceled list repeats on
                                                ' every poll, this check stops a second
                                                ' cancellation; if CancelaEntrega fails, the record
                                                ' stays unchanged and the next poll retries.
                                                If (mCint(mMotivo.IdEntrega, 0)) > 0 And mMotivo.Situacao <> "C" Then
                                                    Dim mEntrega As Entrega = New Entrega
                                                    mEntrega = mEntrega.RetornaEntrega(mMotivo.IdEntrega, 0, Nothing, "")

                                                    ' The reloaded delivery must exist and have a
                                                    ' positive NUMERO, which is the number
                                                    ' CancelaEntrega is given.
                                                    If Not (mEntrega Is Nothing) AndAlso mCint(mEntrega.NUMERO, 0) > 0 Then
                                                        If mEntrega.CancelaEntrega("", "", mEntrega.NUMERO, Nothing, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False) Then

                                                            ' Updates the same record to state "C" only after a
                                                            ' successful local cancellation, so the next poll
                                                            ' skips it.
                                                            mMotivo.DataEfetivacao = Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString
                                                            mMotivo.Motivo = "Cancelado Pela Plataforma"
                                                            mMotivo.Situacao = "C"
                                                            mMotivo.AppDelivery = "U"
                                                            mMotivo.Code = item.id
                                                            mMotivo.CancelarIFood(mMotivo)
                                                            DataGridView1.Rows.Add(New Object() {False, "UberEats", "Cancelada", "0", "Cancelada Entrega",
                                                                                               " ", " ", "OK", mEntrega.NUMERO, Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, item.id,
                                                                                               " ", item.id, False, " "})
                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' An order cancelled before any local handling gets
                                                ' a "C" record with IdEntrega 0. Later polls then
                                                ' find this record and skip the order instead of
                                                ' adding it again.
                                                mMotivo = New IFood
                                                mMotivo.DataEfetivacao = Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString
                                                mMotivo.Motivo = "Cancelado Pela Plataforma"
                                                mMotivo.Situacao = "C"
                                                mMotivo.AppDelivery = "U"
                                                mMotivo.IdEntrega = 0
                                                mMotivo.IdDelivery = item.id
                                                mMotivo.Code = item.id
                                                mMotivo.NumEntrega = 0
                                                mMotivo.InsereIFood(mMotivo)
                                            End If

                                        End If

                                    Next
                                End If


                            End If
                        End If
                    Else
                        ' Reached when the token request does not return 200 OK. It logs a red row
                        ' in DataGridRequisicao.
                        DataGridRequisicao.Rows.Add(New Object() {"UberEats", Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, "Falha - Dados de Configuração UberEats Incompletos"})
                        DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If

                Else
                    ' Reached when the client id or client secret is blank, so no request was
                    ' attempted.
                    DataGridRequisicao.Rows.Add(New Object() {"UberEats", Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, "Falha - Dados de Configuração UberEats Incompletos"})
                    DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()
                End If
            End If

        Catch ex As Exception
            ' Catches any failure in either path, such as a bad JSON shape, a missing eater object
            ' or a database error. It logs the message as a red row, while the store counter
            ' already changed at the start keeps its new value.
            DataGridRequisicao.Rows.Add(New Object() {"UberEats", Date.Now.ToShortDateString & " " & Date.Now.ToShortTimeString, "Falha - " & ex.Message})
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = System.Drawing.Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Me.Refresh()
        End Try
    End Function
#End Region
End Class
