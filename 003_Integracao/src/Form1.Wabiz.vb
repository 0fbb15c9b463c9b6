' Imports a Wabiz delivery order into the store's delivery system, either from a JSON array passed
' in by hand or by polling the Wabiz API for pending orders. In polling mode the form gets a
' bearer token, downloads the pending orders, logs a summary line and saves the raw response to
' disk, then sends each order down one branch: new, already processed, dispatched, cancelled or
' unidentifiable. A new order is turned into an Entrega plus its MovEntra lines, reviewed by the
' operator unless approval is automatic, then inserted, confirmed back to Wabiz and recorded in an
' IFood tracking record. DataGridView1 shows the outcome per order and DataGridRequisicao logs
' each request or error.
Imports System.Threading.Thread
Imports System.IO.Ports
Imports System.IO
Imports RestSharp
Imports RestSharp.Deserializers
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A non-empty ArqJson is taken as a JSON array of Wabiz orders for manual import, with no API
    ''' calls and no review form. An empty ArqJson starts a poll of the Wabiz API. Results go only
    ''' to the grids, the database and Wabiz itself; the function body sets no return value.
    ''' </summary>
    Public Function ProcuraPedidosPendentesWabiz(Optional ArqJson As String = "")
        Dim PedidoNumero As String = ""
        ' Holds the bearer token from the token call so that every orders/status request later in
        ' this same call can reuse it; it is not kept between calls.
        Dim TokenWabiz As String = ""
        Try


            ' RetornaEntregaWabiz is given an empty Entrega and an empty MovEntra list and fills
            ' both from one Wabiz order. Every branch below that builds or changes a delivery goes
            ' through it.
            Dim vwabiz As New Wabiz.Funcoes
            If ArqJson.Length > 0 Then
                ' A null or empty array just ends the call, because both checks below must pass
                ' before the loop runs.
                Dim PedidosWabiz As List(Of Wabiz.Pedido) = JsonConvert.DeserializeObject(Of List(Of Wabiz.Pedido))(ArqJson)
                If PedidosWabiz IsNot Nothing Then
                    If PedidosWabiz.Count > 0 Then
                        For Each PedWabiz In PedidosWabiz
                            ' An order is imported only when its status is "1" and at least one of
                            ' document, email, phone number or name is non-empty. All four fields
                            ' go through mCstr before their Length is read.
                            If PedWabiz.status = "1" And (mCstr(PedWabiz.customer.document).Length > 0 Or mCstr(PedWabiz.customer.email).Length > 0 Or mCstr(PedWabiz.customer.phoneNumber).Length > 0 Or mCstr(PedWabiz.customer.name).Length > 0) Then
                                PedidoNumero = PedWabiz.orderNumber
                                Dim Xentrega1 As New Entrega
                                Dim TMoventra1 As New List(Of MovEntra)
                                vwabiz.RetornaEntregaWabiz(PedWabiz, Xentrega1, TMoventra1)
                                Dim numentre As Long = 0
                                Dim identrega1 As Long = 0
                                ' The fourth argument is True here and False in the polling path's
                                ' InsereEntrega call; every other argument is the same in both.
                                ' numentre starts at 0 and is acted on only when the call leaves
                                ' it above zero.
                                identrega1 = Xentrega1.InsereEntrega(Xentrega1, numentre, TMoventra1, True, False, False, False, False, Nothing, True, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                If numentre > 0 Then
                                    ' The thirteenth column gets the prefix "Integração Manual - "
                                    ' before the order number, so order 1234 shows as "Integração
                                    ' Manual - 1234" and the row can be told apart from polled
                                    ' imports.
                                    DataGridView1.Rows.Add(False, "Wabiz", "Integrada", identrega1, "OK", " ", " ", "OK", numentre, Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, " ", "Integração Manual - " & PedWabiz.orderNumber, IIf(Xentrega1.RETIRARBALCAO = "S", True, False), "E")
                                    ' Making the new last row current also makes it CurrentRow, so
                                    ' ExibeEntrega receives that row's index.
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                End If
                            ElseIf mCstr(PedWabiz.customer.document).Length = 0 Then
                                ' This branch runs when the import test failed and the document is
                                ' empty. Either the status was not "1", or all four identifying
                                ' fields were empty. A red row is added, but nothing is sent to
                                ' Wabiz and nothing is stored.
                                DataGridView1.Rows.Add(False, "Wabiz", "Não Integrada", "0", "Pedido Cancelado", " ", " ", "OK", " ", Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, "Pedido Sem CPF. Não há como identificar o Cliente", PedWabiz.orderNumber, False, " ")
                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            End If
                        Next
                    End If
                End If
            Else


                ' Every request in this path is resolved against the same API base.
                Dim client = New RestClient("https://delivery.wabiz.com.br/api/v1/")
                Dim request = New RestRequest(Method.POST)

                ' This Static local keeps its value between calls, so the choice of credential
                ' pair survives from one poll to the next. With both pairs filled in, calls
                ' alternate: a call that sees 1 logs in with pair 1 and sets 2, and the next call
                ' logs in with pair 2 and sets 1 again.
                Static xlogintoken As Integer = 1

                ' The token request uses the OAuth password grant with form-encoded username and
                ' password fields.
                If VEmailLoginWabiz.Trim.Length > 0 And VSenhaLoginWabiz.Trim.Length > 0 And xlogintoken = 1 Then
                    request.Resource = "token"
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddParameter("grant_type", "password")
                    request.AddParameter("username", VEmailLoginWabiz)
                    request.AddParameter("password", VSenhaLoginWabiz)

                    ' The switch to 2 happens only when the second pair is filled in, so with only
                    ' one pair every poll keeps using pair 1.
                    If VEmailLoginWabiz2.Trim.Length > 0 And VSenhaLoginWabiz2.Trim.Length > 0 Then
                        xlogintoken = 2
                    End If

                ElseIf VEmailLoginWabiz2.Trim.Length > 0 And VSenhaLoginWabiz2.Trim.Length > 0 And xlogintoken = 2 Then
                    request.Resource = "token"
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddParameter("grant_type", "password")
                    request.AddParameter("username", VEmailLoginWabiz2)
                    request.AddParameter("password", VSenhaLoginWabiz2)
                    ' The switch back to 1 likewise needs the first pair filled in.
                    If VEmailLoginWabiz.Trim.Length > 0 And VSenhaLoginWabiz.Trim.Length > 0 Then
                        xlogintoken = 1
                    End If
                End If

                Dim response As IRestResponse = client.Execute(request)

                ' Only status codes 200 through 205 count as success, so 204 passes and 206 or 401
                ' does not. A failed token call adds no row to any grid.
                If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then

                    Dim token As Wabiz.RetornoToken = JsonConvert.DeserializeObject(Of Wabiz.RetornoToken)(response.Content)

                    If token IsNot Nothing Then
                        ' The pending-orders request runs only when a non-empty access token came
                        ' back.
                        If token.access_token.Length > 0 Then

                            TokenWabiz = token.access_token

                            Dim client2 = New RestClient("https://delivery.wabiz.com.br/api/v1/")
                            Dim request2 = New RestRequest(Method.GET)
                            ' GET orders/pending with the bearer token returns the orders still
                            ' waiting for the store, as a JSON array of Wabiz.Pedido.
                            request2.Resource = "orders/pending"
                            request2.AddHeader("Accept", "application/json")
                            request2.AddHeader("Authorization", "Bearer " + TokenWabiz)
                            Dim response2 As IRestResponse = client2.Execute(request2)
                            If CInt(response2.StatusCode) >= 200 And CInt(response2.StatusCode) <= 205 Then
                                'atualiza controle
                                Dim PedidosWabiz As List(Of Wabiz.Pedido) = JsonConvert.DeserializeObject(Of List(Of Wabiz.Pedido))(response2.Content)
                                ' The summary line starts with "OK - " and adds an "orderNumber -
                                ' name   -   " chunk for each order. Two orders give "OK - 10 - A
                                ' -   11 - B   -   ". An empty or null list gives "OK - Nenhum
                                ' Pedido Retornado".
                                Dim LinhaPedidos As String = ""
                                LinhaPedidos = "OK - "
                                If PedidosWabiz IsNot Nothing AndAlso PedidosWabiz.Count > 0 Then
                                    For Each PedWabiz In PedidosWabiz
                                        LinhaPedidos = LinhaPedidos + PedWabiz.orderNumber.ToString + " - " + PedWabiz.customer.name + "   -   "
                                    Next
                                Else
                                    LinhaPedidos = LinhaPedidos + "Nenhum Pedido Retornado"
                                End If
                                DataGridRequisicao.Rows.Add("Wabiz", Now.ToShortDateString + " " + Now.ToShortTimeString, LinhaPedidos)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                                'salva arquivo da requisição
                                If Not Directory.Exists(Application.StartupPath & "\Wabiz") Then
                                    Directory.CreateDirectory(Application.StartupPath & "\Wabiz")
                                End If
                                If Directory.Exists(Application.StartupPath & "\Wabiz") Then
                                    ' The file name is "Ped", then only the digits of the short
                                    ' date, "_", the digits of the short time, and ".Json". The
                                    ' writer opens in append mode (True), so polls within the same
                                    ' minute add their responses to one file instead of
                                    ' overwriting it.
                                    Using sw As New StreamWriter(Application.StartupPath & "\Wabiz" & "\Ped" & RetornaSomenteNumero(Now.ToShortDateString.Trim) & "_" + RetornaSomenteNumero(Now.ToShortTimeString) & ".Json", True)
                                        sw.WriteLine(response2.Content)
                                        sw.Close()
                                    End Using
                                End If
                                If PedidosWabiz IsNot Nothing Then
                                    If PedidosWabiz.Count > 0 Then
                                        For Each PedWabiz In PedidosWabiz
                                            ' The three status checks below are written with And,
                                            ' which does not short-circuit. PedidoJaProcessado is
                                            ' therefore called for every order whatever its
                                            ' status.
                                            Dim statusA = PedWabiz.status = "1"
                                            Dim PedidoA As String = CStr(PedWabiz.orderNumber)
                                            Dim AppdeliveryA As String = "W"
                                            Dim NumeroPedidoDeliveryA = ""
                                            ' RegistroExistente is passed in empty for each lookup
                                            ' and is reset before each later lookup.
                                            Dim RegistroExistente As IFood = Nothing
                                            ' This branch handles orders that are new to the
                                            ' store: status "1", no earlier processing under app
                                            ' code "W", and at least one identifying customer
                                            ' field.
                                            If statusA And Not PedidoJaProcessado(PedidoA, AppdeliveryA, NumeroPedidoDeliveryA, RegistroExistente) And (mCstr(PedWabiz.customer.document).Length > 0 Or mCstr(PedWabiz.customer.email).Length > 0 Or mCstr(PedWabiz.customer.phoneNumber).Length > 0 Or mCstr(PedWabiz.customer.name).Length > 0) Then

                                                PedidoNumero = PedWabiz.orderNumber

                                                Dim Xentrega1 As New Entrega
                                                Dim TMoventra1 As New List(Of MovEntra)
                                                vwabiz.RetornaEntregaWabiz(PedWabiz, Xentrega1, TMoventra1)
                                                Dim numentre As Long = 0
                                                Dim identrega1 As Long = 0


                                                ' The sound loops in the background so the operator
                                                ' notices the new order. It keeps playing through
                                                ' the review form and stops only after the decision,
                                                ' at Audio.Stop.
                                                If IO.File.Exists(Application.StartupPath + "\sino.wav") Then
                                                    My.Computer.Audio.Play(Application.StartupPath + "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                End If

                                                ' The Clientes object exists only so the review form
                                                ' can show the customer. Its values all come from
                                                ' the Entrega that RetornaEntregaWabiz filled, and
                                                ' ENDER and ENDERENT both get the same street.
                                                Dim cliente As New Clientes
                                                cliente.CODIGO = Xentrega1.CLIENTE
                                                cliente.BAIRRO = Xentrega1.BAIRRO
                                                cliente.CELULAR = Xentrega1.CELULAR
                                                cliente.CEP = Xentrega1.CEP
                                                cliente.CIDADE = Xentrega1.Cidade
                                                cliente.CPF = Xentrega1.cpf
                                                cliente.EMAIL = Xentrega1.EMAIL
                                                cliente.ENDER = Xentrega1.Endereco
                                                cliente.ENDERENT = Xentrega1.Endereco
                                                cliente.ESTADO = Xentrega1.UF
                                                cliente.FONE = Xentrega1.FONE
                                                cliente.NOME = Xentrega1.NOMCLIENTE
                                                cliente.NUMERO = CStr(Xentrega1.NUMERO)
                                                cliente.OBSCLI = Xentrega1.OBSCLI


                                                Dim customer1 As New Wabiz.customer
                                                Dim deliveryAddress1 As New Wabiz.deliveryAddress

                                                customer1.email = Xentrega1.EMAIL
                                                customer1.name = Xentrega1.NOMCLIENTE
                                                customer1.phone = Xentrega1.FONE

                                                deliveryAddress1.city = Xentrega1.Cidade
                                                deliveryAddress1.complement = Xentrega1.Complement
                                                deliveryAddress1.neighborhood = Xentrega1.BAIRRO
                                                deliveryAddress1.postalCode = Xentrega1.CEP
                                                deliveryAddress1.reference = Xentrega1.Reference
                                                deliveryAddress1.state = Xentrega1.UF
                                                deliveryAddress1.streetName = Xentrega1.Endereco
                                                deliveryAddress1.streetNumber = CStr(Xentrega1.NUMERO)


                                                Dim resRevisao As Integer = 0

                                                ' With automatic approval, the order is treated as
                                                ' if the operator had pressed OK, and no form is
                                                ' shown.
                                                If AprovacaoAutomaticaIntegracao Then
                                                    resRevisao = DialogResult.OK
                                                Else
                                                    Dim CExibe As New FrmExibePedido
                                                    CExibe.Text = "Pedido Wabiz"
                                                    CExibe.XEntrega = Xentrega1
                                                    CExibe.TMoventra = TMoventra1
                                                    CExibe.XCliente = cliente
                                                    CExibe.PedidoWabiz = PedWabiz

                                                    ' Only for these two store codes is the review form
                                                    ' opened minimized and without Me as its owner.
                                                    ' Every other store gets a normal modal dialog owned
                                                    ' by this form.
                                                    If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                        CExibe.WindowState = FormWindowState.Minimized
                                                        resRevisao = CExibe.ShowDialog
                                                    Else
                                                        resRevisao = CExibe.ShowDialog(Me)
                                                    End If
                                                    ' The form is disposed right after ShowDialog
                                                    ' returns, so only its DialogResult is kept.
                                                    CExibe.Dispose()

                                                End If
                                                My.Computer.Audio.Stop()
                                                ' Any result other than OK, such as closing or
                                                ' cancelling the form, takes the rejection branch
                                                ' below.
                                                If resRevisao = DialogResult.OK Then
                                                    ' ArqJson is reused to hold this single order
                                                    ' serialized back to JSON. That text is kept in the
                                                    ' last grid column and in the IFood record's JSon
                                                    ' field.
                                                    ArqJson = Newtonsoft.Json.JsonConvert.SerializeObject(PedWabiz)
                                                    identrega1 = Xentrega1.InsereEntrega(Xentrega1, numentre, TMoventra1, False, False, False, False, False, Nothing, True, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                    If numentre > 0 Then
                                                        Dim client1 = New RestClient()
                                                        client1.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                                        Dim request1 = New RestRequest(Method.POST)
                                                        request1.Resource = "orders/status"
                                                        request1.AddHeader("content-type", "application/x-www-form-urlencoded")
                                                        request1.AddHeader("Authorization", "Bearer " + TokenWabiz)
                                                        request1.AddHeader("accept", "application/json")
                                                        ' The form-encoded string is sent as the raw request
                                                        ' body. It moves the order to status 2, tells the
                                                        ' customer, and puts the store's delivery number
                                                        ' into the message, so delivery 57 gives
                                                        ' "additionalMessage=Nº Entrega No Estabelecimento:
                                                        ' 57".
                                                        request1.AddParameter("undefined", "internalKey=" + PedWabiz.internalKey + "&newOrderStatus=2&sendNotification=true&additionalMessage=Nº Entrega No Estabelecimento: " + numentre.ToString.Trim + "&isProcessed=true", ParameterType.RequestBody)
                                                        Dim response1 As IRestResponse = client1.Execute(request1)
                                                        ' The grid row, the ExibeEntrega call and the IFood
                                                        ' record happen only when Wabiz accepts the status
                                                        ' change. The delivery inserted above stays in place
                                                        ' either way.
                                                        If CInt(response1.StatusCode) >= 200 And CInt(response1.StatusCode) <= 205 Then
                                                            DataGridView1.Rows.Add(False, "Wabiz", "Integrada", identrega1, "OK", " ", " ", "OK", numentre, Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, " ", PedWabiz.orderNumber, IIf(Xentrega1.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                            ' The IFood record stores the delivery's number and
                                                            ' id, app code "W", the order number as Code and
                                                            ' IdDelivery, and the order's internalKey in
                                                            ' PastaLeitura. Later polls pass the same order
                                                            ' number and "W" to PedidoJaProcessado.
                                                            Dim ifood As New IFood
                                                            ifood.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                            ifood.Motivo = ""
                                                            ifood.NumEntrega = numentre
                                                            ifood.Situacao = "T"
                                                            ifood.IdEntrega = identrega1
                                                            ifood.AppDelivery = "W"
                                                            ifood.Code = PedWabiz.orderNumber
                                                            ifood.IdDelivery = CStr(PedWabiz.orderNumber)
                                                            ifood.PastaLeitura = PedWabiz.internalKey
                                                            ifood.TipoLcto = "E"
                                                            ifood.JSon = ArqJson
                                                            ifood.InsereIFood(ifood)
                                                        End If
                                                    End If
                                                Else
                                                    ' On rejection no request is sent to Wabiz and no
                                                    ' delivery is inserted. A pale red row is added and
                                                    ' becomes the current row.
                                                    DataGridView1.Rows.Add(False, "Wabiz", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, "Pedido Rejeitado Com Senha Pelo Operador", PedWabiz.orderNumber, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()
                                                    ' The rejection is stored with Situacao "R" and zero
                                                    ' for both delivery number and id.
                                                    Dim ifoodrej As New IFood
                                                    ifoodrej.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                    ifoodrej.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                                    ifoodrej.NumEntrega = 0
                                                    ifoodrej.Situacao = "R"
                                                    ifoodrej.IdEntrega = 0
                                                    ifoodrej.AppDelivery = "W"
                                                    ifoodrej.IdDelivery = CStr(PedWabiz.orderNumber)
                                                    ifoodrej.Code = CStr(PedWabiz.orderNumber)
                                                    ifoodrej.PastaLeitura = PedWabiz.internalKey
                                                    ifoodrej.InsereIFood(ifoodrej)
                                                    ' CancelarEntrega is given the index of the rejected
                                                    ' row that was just selected.
                                                    CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Wabiz", False, False, "")
                                                End If


                                            Else
                                                ' An order still at status "1" that was already
                                                ' processed under "W" needs no new delivery. It only
                                                ' has to be moved to status 2 at Wabiz.
                                                Dim statusB = PedWabiz.status = "1"
                                                Dim PedidoB As String = CStr(PedWabiz.orderNumber)
                                                Dim AppdeliveryB As String = "W"
                                                Dim NumeroPedidoDeliveryB = ""
                                                RegistroExistente = Nothing
                                                If statusB And PedidoJaProcessado(PedidoB, AppdeliveryB, NumeroPedidoDeliveryB, RegistroExistente) Then


                                                    Dim client1 = New RestClient()
                                                    client1.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                                    Dim request1 = New RestRequest(Method.POST)
                                                    request1.Resource = "orders/status"
                                                    request1.AddHeader("content-type", "application/x-www-form-urlencoded")
                                                    request1.AddHeader("Authorization", "Bearer " + TokenWabiz)
                                                    request1.AddHeader("accept", "application/json")
                                                    ' This update sends no notification and an empty
                                                    ' message, unlike the confirmation sent for a new
                                                    ' import. Nothing is done with the response.
                                                    request1.AddParameter("undefined", "internalKey=" + PedWabiz.internalKey + "&newOrderStatus=2&sendNotification=false&additionalMessage=&isProcessed=true", ParameterType.RequestBody)
                                                    Dim response1 As IRestResponse = client1.Execute(request1)
                                                    If CInt(response1.StatusCode) >= 200 And CInt(response1.StatusCode) <= 205 Then

                                                    End If


                                                Else
                                                    ' Statuses "2", "3" and "4" for an order that was
                                                    ' already processed lead to the existing delivery
                                                    ' being rebuilt from the order and updated.
                                                    Dim statusC = PedWabiz.status = "2" Or PedWabiz.status = "3" Or PedWabiz.status = "4"
                                                    Dim PedidoC As String = CStr(PedWabiz.orderNumber)
                                                    Dim AppdeliveryC As String = "W"
                                                    Dim NumeroPedidoDeliveryC = ""
                                                    RegistroExistente = Nothing
                                                    If statusC And PedidoJaProcessado(PedidoC, AppdeliveryC, NumeroPedidoDeliveryC, RegistroExistente) Then

                                                        Rem saiu pra viagem

                                                        Dim Xentrega11 As New Entrega
                                                        Dim TMoventra11 As New List(Of MovEntra)
                                                        vwabiz.RetornaEntregaWabiz(PedWabiz, Xentrega11, TMoventra11)
                                                        ' The delivery is rebuilt from the current order
                                                        ' data by RetornaEntregaWabiz, and AlteraEntrega
                                                        ' writes it with the fifth flag set.
                                                        Xentrega11.AlteraEntrega(Xentrega11, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False)


                                                    ElseIf PedWabiz.status = "7" And Not PedidoJaCancelado(CStr(PedWabiz.orderNumber), "W") Then

                                                        ' Reached for status "7" only when PedidoJaCancelado
                                                        ' finds no earlier cancellation for this order under
                                                        ' "W". A repeat poll of the same cancelled order
                                                        ' therefore does nothing here.
                                                        Dim Xentrega As New Entrega
                                                        Dim BCancel As Boolean = False
                                                        Dim NumeroEntregaCancelada As Long


                                                        ' NumeroEntregaCancelada is passed ByRef and is shown in the
                                                        ' grid's delivery number column when the
                                                        ' cancellation succeeds. On failure no grid row or
                                                        ' IFood record is written.
                                                        BCancel = Xentrega.CancelaEntrega("", CStr(PedWabiz.orderNumber), 0, NumeroEntregaCancelada, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                                        ' The IFood cancellation uses the order number as
                                                        ' IdEntrega, converted by mCint with 0 as the
                                                        ' default.
                                                        If BCancel Then
                                                            Dim ifood As New IFood
                                                            ifood.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                            ifood.Motivo = ""
                                                            ifood.NumEntrega = 0
                                                            ifood.PastaLeitura = ""
                                                            ifood.Situacao = "C"
                                                            ifood.IdEntrega = mCint(PedWabiz.orderNumber, 0)
                                                            ifood.AppDelivery = "W"
                                                            ifood.CancelarIFood(ifood)

                                                            ' The red row shows NumeroEntregaCancelada in the
                                                            ' delivery-number column, as filled by
                                                            ' CancelaEntrega.
                                                            DataGridView1.Rows.Add(False, "Wabiz", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", NumeroEntregaCancelada, Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, " ", PedWabiz.orderNumber, False, " ")
                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If
                                                    ElseIf mCstr(PedWabiz.customer.document).Length = 0 Then

                                                        ' Reached when no earlier branch matched and the
                                                        ' document is empty. For example, a status "1" order
                                                        ' with all four customer fields empty fails the
                                                        ' import test. It also fails the processed test,
                                                        ' since PedidoJaProcessado finds nothing, so it ends
                                                        ' up here.
                                                        Dim client1 = New RestClient()
                                                        client1.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                                        Dim request1 = New RestRequest(Method.POST)
                                                        request1.Resource = "orders/status"
                                                        request1.AddHeader("content-type", "application/x-www-form-urlencoded")
                                                        request1.AddHeader("Authorization", "Bearer " + TokenWabiz)
                                                        request1.AddHeader("accept", "application/json")
                                                        ' The order is cancelled at Wabiz by sending status
                                                        ' 7. Unlike the status-2 updates, the body also
                                                        ' carries the trimmed orderNumber along with the
                                                        ' internalKey.
                                                        request1.AddParameter("application/x-www-form-urlencoded", "orderNumber=" + PedWabiz.orderNumber.ToString.Trim + "&internalKey=" + PedWabiz.internalKey + "&newOrderStatus=7&sendNotification=false&additionalMessage=Cancelada&isProcessed=true", ParameterType.RequestBody)
                                                        Dim response11 As IRestResponse = client1.Execute(request1)
                                                        ' The IFood cancellation and the red grid row are
                                                        ' written only after Wabiz accepts the cancel. If
                                                        ' the call fails, the order stays pending and the
                                                        ' next poll tries again.
                                                        If CInt(response11.StatusCode) >= 200 And CInt(response11.StatusCode) <= 205 Then
                                                            Dim ifood As New IFood
                                                            ifood.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                            ifood.Motivo = "Pedido Sem CPF. Não há como identificar o Cliente"
                                                            ifood.NumEntrega = 0
                                                            ifood.PastaLeitura = ""
                                                            ifood.Situacao = "C"
                                                            ifood.IdEntrega = mCint(PedWabiz.orderNumber, 0)
                                                            ifood.AppDelivery = "W"
                                                            ifood.CancelarIFood(ifood)

                                                            DataGridView1.Rows.Add(False, "Wabiz", "Não Integrada", "0", "Pedido Cancelado", " ", " ", "OK", " ", Now.ToShortDateString + " " + Now.ToShortTimeString, PedWabiz.orderNumber, "Pedido Sem CPF. Não há como identificar o Cliente", " ", False, " ")
                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If


                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Else
                                ' A failed orders/pending call logs the status code and
                                ' description in red, using the long time string so the row shows
                                ' seconds.
                                DataGridRequisicao.Rows.Add("Wabiz", Now.ToShortDateString + " " + Now.ToLongTimeString, response2.StatusCode.ToString + " - " + response2.StatusDescription)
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


        Catch ex As Exception

            ' Any exception stops the loop, so the orders after the failing one are left for the
            ' next poll. The message is logged in red with the time in seconds.
            DataGridRequisicao.Rows.Add("Wabiz", Now.ToShortDateString + " " + Now.ToLongTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try


    End Function

End Class
