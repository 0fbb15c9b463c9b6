' Brings GloriaFood orders into the local delivery records. The orders come either from a JSON
' string passed in for a manual integration, or from one POST to the GloriaFood POS order endpoint
' when the string is blank. GloriaFood.Funcoes.RetornaEntregaGloriaFood maps each order into an
' Entrega, a MovEntra list and a Clientes. Entrega.InsereEntrega then saves them, and every
' outcome becomes a row in DataGridView1, with request results in DataGridRequisicao. For
' web-service orders, decisions are stored as IFood records with AppDelivery "K" and the order id,
' the same pair PedidoJaProcessado is asked about before any work is done.
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json
Imports JWT
Imports RestSharp
Imports MySql.Data.MySqlClient
Imports System.Security.Cryptography
Imports System.Management
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '#####################################################################################################################
    '# GLORIA FOOD
    '#####################################################################################################################
    Public Function ProcuraPedidosPendentesGloriaFood(Optional ArqJSon As String = "")
        ' Any exception raised outside the handling of a single popped order ends up here and
        ' stops the pass. Only one red row with the message is logged, and nothing
        ' is rethrown.
        Try
            ' One mapper instance serves both the manual branch and every order of the web-service
            ' loop.
            Dim gfFunction As New GloriaFood.Funcoes
            ' Trim makes a whitespace-only string count as blank, so the default "" and "   " both
            ' take the web-service path.
            If ArqJSon.Trim.Length > 0 Then

                'LEITURA DO PEDIDO ATRAVÉS DO JSON
                Dim Order As GloriaFood.Order = JsonConvert.DeserializeObject(Of GloriaFood.Order)(ArqJSon.Replace(vbCrLf, ""))
                ' CRLF pairs were stripped before deserializing. A JSON literal null yields
                ' Nothing, and then no grid row is added and nothing is saved.
                If Order IsNot Nothing Then
                    Dim XEntrega As New Entrega
                    Dim TMovEntra As List(Of MovEntra) = New List(Of MovEntra)
                    Dim XCliente As New Clientes
                    ' The three freshly created objects are handed over together with the order,
                    ' and the code below reads XEntrega and TMovEntra as the mapped delivery and
                    ' its items.
                    gfFunction.RetornaEntregaGloriaFood(Order, XEntrega, TMovEntra, XCliente)

                    Dim codigoEntrega As Long = 0
                    Dim NumeroEntrega As Long = 0
                    ' codigoEntrega starts at 0 and is tested after the call, so a value above
                    ' zero is the only success signal. This call differs from the web-service one
                    ' only in the first flag after TMovEntra, True here and False there.
                    NumeroEntrega = XEntrega.InsereEntrega(XEntrega, codigoEntrega, TMovEntra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False)
                    If codigoEntrega > 0 Then
                        ' The returned number is copied onto the delivery and each item so the
                        ' in-memory objects carry the number that was saved.
                        XEntrega.IDENTREGA = NumeroEntrega
                        For Each mv In TMovEntra
                            mv.id_entrega = NumeroEntrega
                        Next
                        ' Manual rows get "Integração Manual - " plus the id as their description
                        ' and, unlike web-service rows, no JSON column.
                        DataGridView1.Rows.Add(False, "GloriaFood", "Integrada", NumeroEntrega, "OK", " ", " ", "OK", codigoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id, " ", "Integração Manual - " & Order.id, False, "E")
                        ' Selecting the new last row makes it CurrentRow, whose index is what
                        ' ExibeEntrega receives two lines below.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Refresh()

                        ExibeEntrega(DataGridView1.CurrentRow.Index)

                    Else
                        ' The row logs whatever NumeroEntrega and codigoEntrega came back (the
                        ' code is zero or less here), and the red back colour marks it.
                        DataGridView1.Rows.Add(False, "GloriaFood", "Não Integrada", NumeroEntrega, "Falha", " ", " ", "Falha", codigoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id, " ", Order.id, False, " ")
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                End If
            Else

                'LEITURA DO PEDIDO ATRAVÉS DO WEB SERVICE
                If VGloriaFoodAuthorization.Length > 0 Then

                    ' ServicePointManager is process-wide, so this forces TLS 1.2 for every later
                    ' connection the application opens, not just this one.
                    System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' A POST with no body; the stored authorization value and the API version 2
                    ' header are all the request carries.
                    Dim client = New RestClient("https://pos.globalfoodsoft.com/pos/order/pop")
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Authorization", VGloriaFoodAuthorization)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Glf-Api-Version", "2")
                    ' RestSharp's Execute reports transport errors through the response instead of
                    ' throwing, and its StatusCode is then 0, which lands in the failure branch
                    ' below.
                    Dim response As IRestResponse = client.Execute(request)

                    ' Any status from 200 to 205 counts as success, for example 204 with an empty
                    ' body.
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                        ' One OK row is logged per successful call, even when the body holds no
                        ' orders.
                        DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK")
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()

                        Dim ListaOrders As GloriaFood.ListaOrder = JsonConvert.DeserializeObject(Of GloriaFood.ListaOrder)(response.Content)
                        If ListaOrders Is Nothing Then
                        Else

                            ' The loop is gated on the list's count field rather than on the
                            ' Orders collection itself.
                            If ListaOrders.count > 0 Then
                                For Each Order As GloriaFood.Order In ListaOrders.Orders
                                    ' This inner Try isolates each order, so one bad order logs a
                                    ' red row and the loop moves on to the next.
                                    Try
                                    Dim Status As String = ""
                                    ' Upper-casing makes the status check case-insensitive.
                                    ' Statuses other than ACCEPTED or PENDING are skipped with no
                                    ' row at all.
                                    Status = mCstr(Order.status).ToUpper
                                    If Status = "ACCEPTED" Or Status = "PENDING" Then
                                        Dim _IdDelivery As String = Order.id
                                        Dim _AppDelivery As String = "K"
                                        Dim _Code As String = ""
                                        Dim _Status As IFood = Nothing
                                        ' The IFood records written below use AppDelivery "K" and
                                        ' IdDelivery = order id, the same pair passed here. Orders
                                        ' found already processed are skipped silently.
                                        If Not PedidoJaProcessado(_IdDelivery, _AppDelivery, _Code, _Status) Then

                                            ' A second OK row is added for each order that passes
                                            ' the duplicate check.
                                            DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK")
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Refresh()

                                            ' Stays True unless the cutoff test below marks the
                                            ' order as too old.
                                            Dim Aceitar As Boolean = True

                                            Dim _DtNeemo As Date = Nothing
                                            ' The cutoff only applies when DataNeemo holds digits
                                            ' and parses as a date. A blank or masked-empty field
                                            ' leaves every order accepted.
                                            If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then
                                                If IsDate(DataNeemo.Text) Then
                                                    _DtNeemo = CDate(DataNeemo.Text)
                                                    ' This reads accepted_at as yyyy-MM-dd by position:
                                                    ' characters 9-10 give the day, 6-7 the month and
                                                    ' 1-4 the year. It rebuilds them as dd/MM/yyyy, so
                                                    ' CDate depends on a day-first culture. The time
                                                    ' part, characters 12-19, is appended so the
                                                    ' order compares with the cutoff's time of day.
                                                    ' An order with no accepted_at is not compared.
                                                    If mCstr(Order.accepted_at).Trim.Length > 0 AndAlso CDate(Mid(Order.accepted_at, 9, 2) & "/" & Mid(Order.accepted_at, 6, 2) & "/" & Mid(Order.accepted_at, 1, 4) & " " & Mid(Order.accepted_at, 12, 8)) < _DtNeemo Then
                                                        ' Rejected orders skip mapping and the JSON file
                                                        ' entirely and go to the cutoff-rejection branch
                                                        ' further down.
                                                        Aceitar = False
                                                    End If
                                                End If
                                            End If

                                            If Aceitar Then
                                                ' The GloriaFood folder under the application
                                                ' directory is created on first use.
                                                If Not Directory.Exists(Application.StartupPath & "\GloriaFood") Then
                                                    Directory.CreateDirectory(Application.StartupPath & "\GloriaFood")
                                                End If

                                                If Directory.Exists(Application.StartupPath & "\GloriaFood") Then
                                                    ' The writer opens in append mode, so if the same id
                                                    ' arrives again a second JSON line is added to its
                                                    ' file instead of replacing it. The file is written
                                                    ' before approval, so orders later rejected or
                                                    ' failing to save are kept as well.
                                                    Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\GloriaFood\" & Order.id.Trim & ".Json", True)
                                                        sw.WriteLine(JsonConvert.SerializeObject(Order))
                                                        sw.Close()
                                                    End Using
                                                End If

                                                Dim XEntrega As New Entrega
                                                Dim TMovEntra As List(Of MovEntra) = New List(Of MovEntra)
                                                Dim XCliente As New Clientes
                                                ' Same mapping as the manual path. It runs before
                                                ' the dialog so the operator sees the mapped
                                                ' delivery, items and customer.
                                                gfFunction.RetornaEntregaGloriaFood(Order, XEntrega, TMovEntra, XCliente)

                                                Dim _Retorno As Integer = 0
                                                ' With automatic approval the dialog is skipped and
                                                ' OK assumed. Otherwise any dialog result other than
                                                ' OK, such as closing the window, counts as an
                                                ' operator rejection.
                                                If AprovacaoAutomaticaIntegracao Then
                                                    _Retorno = DialogResult.OK
                                                Else
                                                    Dim FrmPedidos As New FrmExibePedido
                                                    FrmPedidos.Text = "Pedido GloriaFood"
                                                    FrmPedidos.XEntrega = XEntrega
                                                    FrmPedidos.TMoventra = TMovEntra
                                                    FrmPedidos.XCliente = XCliente
                                                    ' For these two store codes the dialog opens
                                                    ' minimized and with no owner window; for all others
                                                    ' it is owned by this form.
                                                    If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                        FrmPedidos.WindowState = FormWindowState.Minimized
                                                        _Retorno = FrmPedidos.ShowDialog()
                                                    Else
                                                        _Retorno = FrmPedidos.ShowDialog(Me)
                                                    End If
                                                    ' Forms shown with ShowDialog are hidden, not
                                                    ' disposed, when closed, so disposal is explicit.
                                                    FrmPedidos.Dispose()
                                                End If

                                                ' Stops any sound played through My.Computer.Audio,
                                                ' whichever way the order was decided.
                                                My.Computer.Audio.Stop()

                                                Dim codigoEntrega As Long = 0
                                                Dim NumeroEntrega As Long = 0
                                                If _Retorno = DialogResult.OK Then
                                                    ' ArqJSon is reused to hold the serialized order,
                                                    ' which goes into the grid row's last column and the
                                                    ' IFood record.
                                                    ArqJSon = JsonConvert.SerializeObject(Order)
                                                    ' Same save as the manual path except the first flag
                                                    ' after TMovEntra. Success is again codigoEntrega
                                                    ' above zero.
                                                    NumeroEntrega = XEntrega.InsereEntrega(XEntrega, codigoEntrega, TMovEntra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False)
                                                    If codigoEntrega > 0 Then
                                                        XEntrega.IDENTREGA = NumeroEntrega
                                                        For Each mv In TMovEntra
                                                            mv.id_entrega = NumeroEntrega
                                                        Next
                                                        ' The pickup column is set only when RETIRARBALCAO
                                                        ' is exactly "S". The trailing ArqJSon fills the
                                                        ' JSON column.
                                                        DataGridView1.Rows.Add(False, "GloriaFood", "Integrada", NumeroEntrega, "OK", " ", " ", "OK", codigoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id, " ", Order.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJSon)
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Refresh()
                                                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                        ' The integrated order is recorded with Situacao "T"
                                                        ' and TipoLcto "E". mCint narrows the Long delivery
                                                        ' number for IdEntrega, defaulting to 0.
                                                        Dim RegistroIFood As New IFood
                                                        RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                        RegistroIFood.Motivo = ""
                                                        RegistroIFood.NumEntrega = codigoEntrega
                                                        RegistroIFood.PastaLeitura = ""
                                                        RegistroIFood.Situacao = "T"
                                                        RegistroIFood.IdEntrega = mCint(NumeroEntrega, 0)
                                                        RegistroIFood.AppDelivery = "K"
                                                        RegistroIFood.IdDelivery = Order.id
                                                        RegistroIFood.Code = Order.id
                                                        RegistroIFood.TipoLcto = "E"
                                                        RegistroIFood.JSon = ArqJSon
                                                        RegistroIFood.InsereIFood(RegistroIFood)
                                                    Else
                                                        ' When the save fails, no IFood record is written
                                                        ' here, unlike the integrated and rejected branches.
                                                        DataGridView1.Rows.Add(False, "GloriaFood", "Não Integrada", NumeroEntrega, "Falha", " ", " ", "Falha", codigoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id, " ", Order.id, False, " ")
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Refresh()
                                                    End If
                                                Else
                                                    ' An operator rejection leaves NumeroEntrega and
                                                    ' codigoEntrega at their initial 0, and those zeros
                                                    ' are what the row and record store.
                                                    DataGridView1.Rows.Add(False, "GloriaFood", "Rejeitada", NumeroEntrega, "OK", " ", " ", "OK", codigoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id.Trim, " ", Order.id, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Refresh()
                                                    Dim RegistroIFood As New IFood
                                                    RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                    RegistroIFood.Motivo = ""
                                                    RegistroIFood.NumEntrega = codigoEntrega
                                                    RegistroIFood.PastaLeitura = ""
                                                    ' Situacao "R" with an empty Motivo and a
                                                    ' single-space TipoLcto distinguishes this from the
                                                    ' cutoff rejection, which stores a reason and an
                                                    ' empty TipoLcto.
                                                    RegistroIFood.Situacao = "R"
                                                    RegistroIFood.IdEntrega = NumeroEntrega
                                                    RegistroIFood.AppDelivery = "K"
                                                    RegistroIFood.IdDelivery = Order.id.Trim
                                                    RegistroIFood.Code = Order.id.Trim
                                                    RegistroIFood.TipoLcto = " "
                                                    RegistroIFood.InsereIFood(RegistroIFood)

                                                    ' This relies on the red row just selected being
                                                    ' CurrentRow, and it runs only after the IFood
                                                    ' record has been inserted.
                                                    CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "GloriaFood", False, False, "")

                                                End If

                                            Else
                                                ' A cutoff rejection stores zeros for both delivery
                                                ' numbers. The reason text goes into the row's note
                                                ' column and into Motivo.
                                                DataGridView1.Rows.Add(False, "GloriaFood", "Rejeitada", 0, "OK", " ", " ", "OK", 0, Now.ToShortDateString & " " & Now.ToShortTimeString, Order.id.Trim, "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos", Order.id, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()
                                                ' This record, Situacao "R" with AppDelivery "K" and
                                                ' the order id, is what lets the already-processed
                                                ' check recognise the order next time.
                                                Dim RegistroIFood As New IFood
                                                RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                RegistroIFood.Motivo = "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos"
                                                RegistroIFood.NumEntrega = 0
                                                RegistroIFood.PastaLeitura = ""
                                                RegistroIFood.Situacao = "R"
                                                RegistroIFood.IdEntrega = 0
                                                RegistroIFood.AppDelivery = "K"
                                                RegistroIFood.IdDelivery = Order.id.Trim
                                                RegistroIFood.Code = Order.id.Trim
                                                RegistroIFood.TipoLcto = ""
                                                RegistroIFood.InsereIFood(RegistroIFood)
                                            End If
                                        End If
                                    End If
                                    Catch exOrder As Exception
                                        ' The exception message is logged in the request grid.
                                        ' Anything the order already wrote (JSON file, rows,
                                        ' records) stays as it is.
                                        DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - " & exOrder.Message)
                                        DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    End Try
                                Next
                            End If
                        End If
                    Else
                        ' The response body is appended to the failure text, so a service error
                        ' message shows in the grid.
                        DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - Comunicação Não Estabelecida Com a GloriaFood - " & response.Content)
                        DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                Else
                    ' An empty authorization value means no request is made. After the red row,
                    ' Button1's click handler is invoked directly.
                    DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - Informações Insuficientes na Configuração GloriaFood")
                    DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Refresh()
                    Button1_Click(Button1, New EventArgs)
                End If
            End If

        Catch ex As Exception
            ' The outer handler logs only the message, in the same red-row format as the per-order
            ' handler.
            DataGridRequisicao.Rows.Add("GloriaFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - " & ex.Message)
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()
        End Try
    End Function

End Class
