' Imports delivery orders from the Melrelio service into local deliveries. The orders come either
' from a JSON string passed in by the caller or from a login followed by a pending-orders query
' covering today and tomorrow. Each order whose creation date is not earlier than the date typed
' in DataNeemo is turned into an Entrega plus a MovEntra list by
' Melrelio.Funcoes.RetornaEntregaMelrelio. It is then stored through Entrega.InsereEntrega and
' shown as a row in DataGridView1, selected and displayed with ExibeEntrega. On the API path, each
' integrated or rejected order is also recorded through IFood.InsereIFood, and integrated orders
' are advanced remotely. Configuration, communication and exception failures go to
' DataGridRequisicao instead.
Imports System.IO
Imports Newtonsoft.Json
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and no path assigns a result, so
    ''' callers always get Nothing. An empty or whitespace-only ArqJson selects the API path because
    ''' of the Trim check below.
    ''' </summary>
    Public Function ProcuraPedidosPendentesMelrelio(Optional ArqJson As String = "")
        Try
            Dim Melrelio As New Melrelio.Funcoes
            If ArqJson.Trim.Length > 0 Then
                ' Strips CR/LF pairs from the pasted text before parsing. Malformed JSON makes
                ' DeserializeObject throw, which lands in the Catch block and is logged in
                ' DataGridRequisicao.
                ArqJson = ArqJson.Replace(vbNewLine, "")
                Dim Pedidos As List(Of Melrelio.Pedido) = JsonConvert.DeserializeObject(Of List(Of Melrelio.Pedido))(ArqJson)
                If Not Pedidos Is Nothing Then
                    For Each Pedido As Melrelio.Pedido In Pedidos
                        Dim PedidoValido As Boolean = True
                        Dim DtNeemo As Date = Nothing
                        ' The date filter only applies when the DataNeemo text yields a non-empty
                        ' result from RetornaSomenteNumero and also passes IsDate. Otherwise
                        ' PedidoValido stays True and every order is accepted.
                        If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then
                            If IsDate(DataNeemo.Text) Then
                                DtNeemo = CDate(DataNeemo.Text)
                                ' created_at is read by position as yyyy-mm-dd...: characters 1-4,
                                ' 6-7 and 9-10 are reassembled as dd/mm/yyyy. Any time part is
                                ' dropped, so only the day is compared. CDate must read that
                                ' day-first text under the current culture.
                                Dim Dt As Date = CDate(Mid(Pedido.created_at, 9, 2) + "/" + Mid(Pedido.created_at, 6, 2) + "/" + Mid(Pedido.created_at, 1, 4))
                                If Dt < DtNeemo Then
                                    PedidoValido = False
                                End If
                            End If
                        End If

                        If PedidoValido Then
                            Dim Entrega As New Entrega
                            Dim MovEntra As New List(Of MovEntra)
                            Melrelio.RetornaEntregaMelrelio(Pedido, Entrega, MovEntra)

                            Dim Num As Long = 0
                            Dim Id As Long = 0
                            ' Manual imports pass True as the fourth flag, where the API path
                            ' below passes False; the remaining flags match. Num is filled by
                            ' reference and is greater than zero only when the insert succeeded.
                            Id = Entrega.InsereEntrega(Entrega, Num, MovEntra, True, False, False, False, True, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                            If Num > 0 Then
                                ' Copies the new id back into the Entrega and each MovEntra, so
                                ' the in-memory objects agree with the stored record.
                                Entrega.IDENTREGA = Id
                                For Each M As MovEntra In MovEntra
                                    M.id_entrega = Id
                                Next
                                ' The description column carries the "Integração Manual - "
                                ' prefix, which tells manual rows apart from API rows. The last
                                ' argument sets the counter-pickup checkbox from RETIRARBALCAO =
                                ' "S".
                                DataGridView1.Rows.Add(False, "Melrelio", "Integrada", Id, "OK", " ", " ", "OK", Num, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido._id, " ", "Integração Manual - " & Pedido.sequential, IIf(Entrega.RETIRARBALCAO = "S", True, False), "E")
                                ' Selects the newly added row so that CurrentRow.Index, passed to
                                ' ExibeEntrega, points at this delivery. Refresh repaints the grid
                                ' before the display step runs.
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                                ExibeEntrega(DataGridView1.CurrentRow.Index)
                            Else
                                ' Failed inserts still get a row, with Id and Num as returned,
                                ' marked "Falha" and painted red. The last column is a blank
                                ' rather than "E".
                                DataGridView1.Rows.Add(False, "Melrelio", "Não Integrada", Id, "Falha", " ", " ", "Falha", Num, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido._id, " ", Pedido.sequential, False, " ")
                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            End If
                        Else
                            ' Timer2 is enabled only while the modal MsgBox is open and disabled
                            ' once it is dismissed. The loop waits on the user for each rejected
                            ' order.
                            Timer2.Enabled = True
                            MsgBox("Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos", vbCritical)
                            Timer2.Enabled = False
                        End If
                    Next
                End If
            Else
                ' All three Melrelio settings must be non-empty. If any is empty, a configuration
                ' failure row is logged and Button1_Click is raised.
                If VEmailMelrelio.Length > 0 And VSenhaMelrelio.Length > 0 And VMelrelioNetwork.Length > 0 Then

                    ' Sets the process-wide protocol to TLS 1.2 before any HTTPS request below is
                    ' made.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                    'Abre o RestSharp para definirmos o endpoint
                    Dim client As New RestClient("https://api.melrelio.app/v1/auth/login")
                    ' Login is a form-urlencoded POST. Its token is reused for the pending-orders
                    ' query and for every "next" call in this run.
                    Dim request As New RestRequest(RestSharp.Method.POST)

                    'Adicionar o Header
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")

                    'adicionar os parametros da requisição
                    request.AddParameter("email", VEmailMelrelio)
                    request.AddParameter("password", VSenhaMelrelio)
                    request.AddParameter("network", VMelrelioNetwork)

                    'essa variavel recebe a resposta da requisição
                    Dim response As IRestResponse = client.Execute(request)

                    'depois da requisição, comparamos se o código é entre 200 e 205 (Códigos de Sucesso)
                    If response.StatusCode >= 200 And response.StatusCode <= 205 Then

                        'Criamos um objeto JSON e fazemos o parser com o JSON que veio da resposta da requisição.
                        Dim login As Melrelio.authentication = JsonConvert.DeserializeObject(Of Melrelio.authentication)(response.Content)

                        ' Caso sucesso a requisição retorna um token de autorização
                        If login.token.Length > 0 Then

                            ' Builds yyyy-mm-dd by position from the short date, which assumes a
                            ' dd/MM/yyyy format. Characters 7-10 give the year, 4-5 the month and
                            ' 1-2 the day. Dataf does the same for tomorrow, giving a two-day
                            ' $gte/$lte window.
                            Dim Datai As String = Mid(Now.ToShortDateString, 7, 4) & "-" & Mid(Now.ToShortDateString, 4, 2) & "-" & Mid(Now.ToShortDateString, 1, 2)
                            Dim Dataf As String = Mid(Now.AddDays(1).ToShortDateString, 7, 4) & "-" & Mid(Now.AddDays(1).ToShortDateString, 4, 2) & "-" & Mid(Now.AddDays(1).ToShortDateString, 1, 2)

                            'Abre o Restsharp para consulta e definir o endpoint
                            Dim client2 As New RestClient("https://api.melrelio.app/v1/order/pending?date[$gte]=" & Datai & "&date[$lte]=" & Dataf)
                            ' The pending query sends the same token and network id as headers. A
                            ' non-success status from this request adds no row anywhere.
                            Dim request2 As New RestRequest(RestSharp.Method.GET)

                            'adiciona no Header o token para que possa fazer a requisição
                            request2.AddHeader("Authorization", "Bearer " & login.token)
                            ' The network id is sent as a header here, whereas login sent it as a
                            ' form parameter.
                            request2.AddHeader("X-NETWORK-ID", VMelrelioNetwork)

                            'cria a variavel com a resposta da requisição
                            Dim response2 As IRestResponse = client2.Execute(request2)

                            'se o código de resposta for de sucesso cria o objeto JSON e faz o parser para um objeto de lista de pedidos
                            If response2.StatusCode >= 200 And response2.StatusCode <= 205 Then

                                'criamos um objeto JSON e fazemos o parser com o JSON com uma lista de pedidos
                                Dim Pedidos As List(Of Melrelio.Pedido) = JsonConvert.DeserializeObject(Of List(Of Melrelio.Pedido))(response2.Content)
                                ' A null or empty list writes no file and adds no rows.
                                If Not Pedidos Is Nothing Then
                                    If Pedidos.Count > 0 Then
                                        'Adiciona a pasta Melrelio caso não exista para salvar o Json recebido
                                        If Not Directory.Exists(Application.StartupPath & "\Melrelio") Then
                                            Directory.CreateDirectory(Application.StartupPath & "\Melrelio")
                                        End If
                                        If Directory.Exists(Application.StartupPath & "\Melrelio") Then
                                            ' The file name is the digits of the current date and
                                            ' time, so one file per second is possible. The True
                                            ' flag appends if two fetches fall in the same second.
                                            Using P As New StreamWriter(Application.StartupPath & "\Melrelio\" & RetornaSomenteNumero(Now.ToShortDateString().Trim) & "_" + RetornaSomenteNumero(Now.ToLongTimeString().Trim) & ".Json", True)
                                                P.WriteLine(response2.Content)
                                                P.Close()
                                            End Using
                                        End If
                                        ' Each order goes through the same date filter as the
                                        ' manual path before integration.
                                        For Each Pedido As Melrelio.Pedido In Pedidos
                                            Dim PedidoValido As Boolean = True
                                            Dim DtNeemo As Date = Nothing
                                            If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then
                                                If IsDate(DataNeemo.Text) Then
                                                    DtNeemo = CDate(DataNeemo.Text)
                                                    Dim Dt As Date = CDate(Mid(Pedido.created_at, 9, 2) + "/" + Mid(Pedido.created_at, 6, 2) + "/" + Mid(Pedido.created_at, 1, 4))
                                                    If Dt < DtNeemo Then
                                                        PedidoValido = False
                                                    End If
                                                End If
                                            End If

                                            If PedidoValido Then
                                                Dim Entrega As New Entrega
                                                Dim MovEntra As New List(Of MovEntra)
                                                Melrelio.RetornaEntregaMelrelio(Pedido, Entrega, MovEntra)

                                                Dim Num As Long = 0
                                                Dim Id As Long = 0

                                                ' Insertion is driven by the status history. It
                                                ' happens only for entries named "Realizado", and
                                                ' only while PedidoJaProcessado reports the order as
                                                ' new for app code "A", the same code saved in
                                                ' AppDelivery below. An order with no such entry is
                                                ' skipped without any row.
                                                For Each st In Pedido.status
                                                    If st.name = "Realizado" And PedidoJaProcessado(Pedido._id, "A", "", Nothing) = False Then
                                                        ' Same flag list as the manual call except the
                                                        ' fourth argument is False.
                                                        Id = Entrega.InsereEntrega(Entrega, Num, MovEntra, False, False, False, False, True, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                        If Num > 0 Then
                                                            Entrega.IDENTREGA = Id
                                                            For Each M As MovEntra In MovEntra
                                                                M.id_entrega = Id
                                                            Next
                                                            ' ArqJson is reused here to hold this order
                                                            ' serialized. The branch choice was already made at
                                                            ' the top, so the parameter's original value no
                                                            ' longer matters. The JSON goes into the grid's
                                                            ' extra last column and into the IFood record.
                                                            ArqJson = JsonConvert.SerializeObject(Pedido)
                                                            DataGridView1.Rows.Add(False, "Melrelio", "Integrada", Id, "OK", " ", " ", "OK", Num, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido._id, " ", Pedido.sequential, IIf(Entrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                            'Marcar Delivery Como Lido e em Processamento
                                                            Dim D As New IFood
                                                            ' Records the integration with Situacao "T", the
                                                            ' local delivery number and id, and the order's _id
                                                            ' and sequential code. PedidoJaProcessado is later
                                                            ' checked against these same order ids with code
                                                            ' "A".
                                                            D.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                            D.Motivo = ""
                                                            D.NumEntrega = Num
                                                            D.PastaLeitura = ""
                                                            D.Situacao = "T"
                                                            D.IdEntrega = mCint(Id, 0)
                                                            D.AppDelivery = "A"
                                                            D.IdDelivery = Pedido._id
                                                            D.Code = Pedido.sequential
                                                            D.TipoLcto = "E"
                                                            D.JSon = ArqJson
                                                            D.InsereIFood(D)
                                                            ' Only store code 2204 gets the extra
                                                            ' InsereEntregaAPI call, which uses the MovEntra
                                                            ' list already stamped with the new id.
                                                            If VCodLoja = 2204 Then
                                                                Entrega.InsereEntregaAPI(Num, Entrega, MovEntra, False, False, False, True, False, False, False, False)
                                                            End If
                                                            'Melrelio Segue para próxima Etapa
                                                            'Abre o RestSharp para definirmos o endpoint
                                                            Dim clientNext As New RestClient("https://api.melrelio.app/v1/order/" & Pedido._id.Trim & "/next")
                                                            Dim RespostaClientNext As New RestRequest(RestSharp.Method.POST)

                                                            'adiciona no Header o token para que possa fazer a requisição
                                                            RespostaClientNext.AddHeader("Authorization", "Bearer " & login.token)
                                                            RespostaClientNext.AddHeader("X-NETWORK-ID", VMelrelioNetwork)

                                                            'cria a variavel com a resposta da requisição
                                                            Dim responseNext As IRestResponse = clientNext.Execute(RespostaClientNext)

                                                            ' Success needs no action; only a non-2xx result is
                                                            ' logged, with the order id, status code and
                                                            ' description.
                                                            If responseNext.StatusCode >= 200 And responseNext.StatusCode <= 205 Then
                                                            Else
                                                                DataGridRequisicao.Rows.Add("Melrelio", Now.ToShortDateString & " " & Now.ToShortTimeString, "Pedido " & Pedido._id.Trim & ": " & responseNext.StatusCode.ToString & " - " & responseNext.StatusDescription)
                                                            End If

                                                        Else
                                                            ' The failure row here carries "E" in the last
                                                            ' column, unlike the manual failure row. No IFood
                                                            ' record is written and the order is not advanced.
                                                            DataGridView1.Rows.Add(False, "Melrelio", "Não Integrada", Id, "Falha", " ", " ", "Falha", Num, Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido._id, " ", Pedido.sequential, False, "E")
                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If
                                                    End If
                                                Next

                                            Else
                                                ' Rejected orders are each saved to their own file.
                                                ' The name holds the DataNeemo text with slashes
                                                ' turned into underscores plus the trimmed order id,
                                                ' and the file is appended if it already exists.
                                                If Not Directory.Exists(Application.StartupPath & "\Melrelio") Then
                                                    Directory.CreateDirectory(Application.StartupPath & "\Melrelio")
                                                End If
                                                If Directory.Exists(Application.StartupPath & "\Melrelio") Then
                                                    Using P As New StreamWriter(Application.StartupPath & "\Melrelio\PedidoRejeitadoPorData_" & DataNeemo.Text.Replace("/", "_") & "_" + Pedido._id.Trim + ".Json", True)
                                                        P.WriteLine(JsonConvert.SerializeObject(Pedido))
                                                        P.Close()
                                                    End Using
                                                End If
                                                ' Rejected rows have empty Id and Num, the rejection
                                                ' reason in the message column, and a PaleVioletRed
                                                ' background instead of red.
                                                DataGridView1.Rows.Add(False, "Melrelio", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString + " " + Now.ToShortTimeString, Pedido._id, "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos", Pedido.sequential, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                                ' The rejection is also recorded, with Situacao "R"
                                                ' and zero delivery number and id. IdPedidoIFood is
                                                ' filled from the sequential code, and no JSON is
                                                ' stored.
                                                Dim D As New IFood
                                                D.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString
                                                D.Motivo = "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos"
                                                D.NumEntrega = 0
                                                D.PastaLeitura = ""
                                                D.Situacao = "R"
                                                D.IdEntrega = 0
                                                D.AppDelivery = "A"
                                                D.IdDelivery = Pedido._id
                                                D.Code = Pedido.sequential
                                                D.IdPedidoIFood = mCstr(Pedido.sequential)
                                                D.InsereIFood(D)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Reached when the login request returns a status outside 200-205.
                        DataGridRequisicao.Rows.Add("Melrelio", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha - Comunicação Não Estabelecida Com a Melrelio")
                        DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If
                Else
                    DataGridRequisicao.Rows.Add("Melrelio", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha - Informações Insuficientes na Configuração Melrelio")
                    DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()
                    ' Raises the Button1 click handler directly with a fresh EventArgs after
                    ' logging the configuration failure.
                    Button1_Click(Button1, New System.EventArgs())
                End If
            End If
        Catch ex As Exception
            ' Any exception in either path ends the whole run, so the remaining orders in the list
            ' are not processed. Only ex.Message is kept, in a red DataGridRequisicao row.
            DataGridRequisicao.Rows.Add("Melrelio", Now.ToShortDateString + " " + Now.ToShortTimeString, "Falha - " + ex.Message)
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Me.Refresh()
            Exit Function
        End Try
    End Function

End Class
