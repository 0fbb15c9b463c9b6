Imports System.IO
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one poll. It reads new orders, inserts the approved ones and reports their status back,
    ''' then reads cancelled orders and cancels the matching local records.
    ''' </summary>
    Public Function ProcuraPedidosPendentesGoomer(Optional ArqJSon As String = "")
        ' The poll runs as one Try block. It takes the manual path when ArqJSon has text;
        ' otherwise it runs the new-order pass and then the cancelled-order pass. Both passes read
        ' and write the form-level XRetornoToken, and each request sends its authToken.
        Try
            ' Goomer_Order is shared by the manual path, the new-order loop and the cancelled
            ' loop. Each successful details request overwrites it, so inside a loop it only ever
            ' holds the order whose id is being handled.
            Dim Goomer_Order As New Goomer.order
            Dim Funcao_Goomer As New Goomer.Funcoes
            ' This flag gates the new-order pass. It starts False and is set True only when
            ' AutorizaTokenGoomer succeeds.
            Dim Integracao_Goomer As Boolean = False
            ' This flag gates the cancelled-order pass. Every 401 in the new-order pass clears it
            ' together with Integracao_Goomer.
            Dim Busca_Cancelado As Boolean = False

            ' The refresh token is fetched only while none is held. An empty result leaves it
            ' unset, so the next call tries again.
            If mCstr(XRetornoToken.refreshToken).Trim.Length = 0 Then
                ' XRetornoToken is form-level state, so a refresh token stored here is kept across
                ' later calls to this method.
                Dim Token As String = Funcao_Goomer.RetornaRefreshToken()
                If mCstr(Token).Trim.Length > 0 Then
                    ' Only a non-blank result is stored. A blank one leaves refreshToken empty, so
                    ' the If above retries on the next call.
                    XRetornoToken.refreshToken = Token
                End If
            End If


            ' A non-empty ArqJSon skips authorization and every HTTP call. The order is inserted
            ' directly, with no approval dialog, no IFood record and no status sent back.
            If ArqJSon.Trim.Length > 0 Then '--> Se for garaga somemte eu leio um arquivo .... faco um TESTE 
                ' Only the text before the first CRLF is parsed, so the input must contain one.
                ' Without it IndexOf returns -1, Mid rejects the negative length, and the catch
                ' logs a failure.
                ArqJSon = Mid(ArqJSon, 1, ArqJSon.IndexOf(vbCrLf))
                ' The trimmed first line is deserialized as a single order. This path never sees
                ' the details endpoint or the new-order list.
                Goomer_Order = JsonConvert.DeserializeObject(Of Goomer.order)(ArqJSon)

                ' XEntrega and TMoventra are created empty and handed to RetornaEntregaGoomer. The
                ' insert below uses them in the state that call leaves them.
                Dim XEntrega As New Entrega
                Dim TMoventra As New List(Of MovEntra)()
                ' No customer object is built on this path, because no approval dialog is shown.
                Funcao_Goomer.RetornaEntregaGoomer(Goomer_Order, XEntrega, TMoventra)

                ' XId starts at 0 and is passed as InsereEntrega's second argument. It is read
                ' after the call, so a value still at 0 counts as a failed insert.
                Dim XId As Long = 0
                ' XIdEntrega takes the function result. It becomes the delivery id shown in the
                ' grid and stamped on the items.
                Dim XIdEntrega As Long = 0
                ' This is the same insert call, with the same flags, as the approval branch, so
                ' test orders are stored like real ones.
                XIdEntrega = XEntrega.InsereEntrega(XEntrega, XId, TMoventra,
                                            False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False,
                                            False, False, False, False, False, False, False, False, False, True, False)

                ' As in the approval branch, only XId decides success. A nonzero XIdEntrega with
                ' XId at 0 still produces a failure row.
                If XId > 0 Then
                    ' The in-memory delivery and every movement line get the returned id, so
                    ' ExibeEntrega works with objects that match the stored record.
                    XEntrega.IDENTREGA = XIdEntrega
                    For Each Mov As MovEntra In TMoventra
                        Mov.id_entrega = XIdEntrega
                    Next
                    ' Values are positional and follow the column order used by the polled rows.
                    ' This manual row has 15 values, so its JSON column is left unset.
                    DataGridView1.Rows.Add(False, "Goomer", "Integrada", XIdEntrega, "OK", " ", " ", "OK", XId, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                           Goomer_Order.id, " ", Goomer_Order.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                    ' The new row must be current before ExibeEntrega runs, because it is passed
                    ' CurrentRow.Index.
                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                    ' Refresh repaints the form before ExibeEntrega runs, so the new row is
                    ' visible first.
                    Refresh()
                    ' ExibeEntrega is given the index of the row made current just above.
                    Me.ExibeEntrega(DataGridView1.CurrentRow.Index)
                Else
                    ' The failure row keeps XIdEntrega and XId exactly as the insert left them,
                    ' and has no IFood record behind it.
                    DataGridView1.Rows.Add(False, "Goomer", "Não Integrada", XIdEntrega, "Falha", " ", " ", "Falha", XId, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                           Goomer_Order.id, " ", Goomer_Order.id, False, " ")
                    ' Red marks the failed insert. Only the newest row is painted, through
                    ' RowCount - 1.
                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                    ' Making the row current scrolls the grid to it. No ExibeEntrega call follows
                    ' for a failure.
                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                    ' The repaint shows the red row before control leaves the method.
                    Refresh()
                End If
            Else
                ' Both passes depend on authorization. When it fails, neither list is requested.
                If Me.AutorizaTokenGoomer() Then
                    ' Integracao_Goomer is set only when authorization succeeds. Without it
                    ' neither list request is made.
                    Integracao_Goomer = True
                    ' Busca_Cancelado is set together with Integracao_Goomer, so the cancelled
                    ' pass also needs a successful authorization in this same call.
                    Busca_Cancelado = True
                End If

                '----> Busco Pedidos Novos ...
                If Integracao_Goomer Then
                    ' Msg gathers each new id whose details are requested, each followed by " - ".
                    ' For example, ids 101 and 102 give "Pedidos Novos : 101 - 102 - ".
                    Dim Msg As String = "Pedidos Novos : "
                    ' The client is built per request, because the host depends on the ComboBox2
                    ' text at the moment of the call.
                    Dim client As RestSharp.RestClient
                    ' Only the exact text "Produçao" selects the production host; any other
                    ' selection goes to the other host. Every request below repeats this check on
                    ' its own.
                    If ComboBox2.Text = "Produçao" Then
                        client = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/list/new")
                    Else
                        client = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/list/new")
                    End If

                    ' The list call is a GET with no body. Its only header is the API key.
                    Dim request As New RestSharp.RestRequest(RestSharp.Method.GET)
                    ' The key is read from XRetornoToken.authToken when the request is built. A
                    ' 401 later in the pass clears it for later requests.
                    request.AddHeader("x-api-key", XRetornoToken.authToken)

                    ' RestSharp reports transport failures in the response object instead of
                    ' throwing, so this call continues to the status check.
                    Dim ResponseTks As RestSharp.IRestResponse = client.Execute(request)
                    ' Codes 200 to 205 count as success. A transport error gives no such code and
                    ' falls to the else branch, where only 401 changes state.
                    If ResponseTks.StatusCode >= 200 And ResponseTks.StatusCode <= 205 Then
                        ' The list response is expected to carry an orders collection of id
                        ' strings.
                        Dim Pedidos_Novos As Goomer.RelacaoPedidos
                        ' A body that does not parse into the list shape makes the deserializer
                        ' throw, and the outer catch ends the poll.
                        Pedidos_Novos = JsonConvert.DeserializeObject(Of Goomer.RelacaoPedidos)(ResponseTks.Content)
                        ' A Nothing result skips the loop, but the log row for the list call below
                        ' is still added.
                        If Pedidos_Novos IsNot Nothing Then
                            ' A response without an orders list makes For Each throw. The catch
                            ' logs it and the rest of the poll is skipped.
                            For Each Pedido As String In Pedidos_Novos.orders
                                '--> Verifico se possui alguma integracao pendente no app de delivery
                                '----> Buscar Os Pedidos ....
                                If Pedido.Trim.Length > 0 Then
                                    ' App is passed to PedidoJaProcessado and is not read again in
                                    ' this method.
                                    Dim App As IFood = Nothing
                                    ' Code "V" is the app code written into every IFood record
                                    ' below. An id already processed under it is skipped here,
                                    ' before any details request or file is written.
                                    If Not PedidoJaProcessado(Pedido.Trim, "V", "", App) Then
                                        ' The id is added to Msg before the details request, so it
                                        ' appears in the log even if that request fails.
                                        Msg = Msg & Pedido.ToString & " - "
                                        Dim client_Pedido As RestSharp.RestClient
                                        If ComboBox2.Text = "Produçao" Then
                                            ' The details URL uses the trimmed id, the same as the
                                            ' duplicate check above.
                                            client_Pedido = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/details/" & Pedido.Trim)
                                        Else
                                            client_Pedido = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/details/" & Pedido.Trim)
                                        End If
                                        ' The details request is a GET that sends the same API key
                                        ' as the list call.
                                        Dim Request2 As New RestSharp.RestRequest(RestSharp.Method.GET)
                                        Request2.AddHeader("x-api-key", XRetornoToken.authToken)

                                        ' A status outside 200 to 205 goes to the else branch,
                                        ' where only a 401 changes state.
                                        Dim ResponseStatus As RestSharp.IRestResponse = client_Pedido.Execute(Request2)
                                        ' Only a 200-205 details reply is parsed. Otherwise this
                                        ' id gets no file, no insert and no record.
                                        If ResponseStatus.StatusCode >= 200 And ResponseStatus.StatusCode <= 205 Then
                                            ' The details body replaces the order from the
                                            ' previous id, or from the manual path, in
                                            ' Goomer_Order.
                                            Goomer_Order = JsonConvert.DeserializeObject(Of Goomer.order)(ResponseStatus.Content)
                                            ' A Nothing order skips both the pending and the
                                            ' canceled handling, so the id leaves only its trace
                                            ' in Msg.
                                            If Goomer_Order IsNot Nothing Then
                                                ' Only pending orders are inserted. The canceled
                                                ' check below is a separate If on the same order, so
                                                ' a canceled id on the new list is cancelled locally
                                                ' instead.
                                                If Goomer_Order.status = "pending" Then
                                                    ' The folder sits under the application's startup
                                                    ' path and is created on first use.
                                                    If Not Directory.Exists(Application.StartupPath & "\Goomer") Then
                                                        Directory.CreateDirectory(Application.StartupPath & "\Goomer")
                                                    End If

                                                    ' The folder is checked again after creation, so a
                                                    ' failed create skips the file without stopping the
                                                    ' order.
                                                    If Directory.Exists(Application.StartupPath & "\Goomer") Then '--> Crio o arquivo JSOn na estrutura de diretórios
                                                        ' The file name is built as Ped_ plus the operation
                                                        ' label plus the id. For example, a "delivery" order
                                                        ' 123 gives "Ped_Delivery_123".
                                                        Dim ArquivoTXT As String = "Ped_"
                                                        If Goomer_Order.operation = "delivery" Then
                                                            ' Pedido is used here as received, not trimmed,
                                                            ' unlike in the URLs.
                                                            ArquivoTXT = ArquivoTXT & "Delivery_" & Pedido
                                                        ElseIf Goomer_Order.operation = "takeaway" Then
                                                            ArquivoTXT = ArquivoTXT & "Takeaway_" & Pedido
                                                        ElseIf Goomer_Order.operation = "table" Then
                                                            ArquivoTXT = ArquivoTXT & "Table_" & Pedido
                                                        ElseIf Goomer_Order.operation = "tab" Then
                                                            ArquivoTXT = ArquivoTXT & "Tab_" & Pedido
                                                        ElseIf Goomer_Order.operation = "terminal" Then
                                                            ArquivoTXT = ArquivoTXT & "Terminal_" & Pedido
                                                        ElseIf Goomer_Order.operation = "kiosk" Then
                                                            ArquivoTXT = ArquivoTXT & "Kiosk_" & Pedido
                                                        End If

                                                        ' The file is opened in append mode, so an order
                                                        ' fetched again adds another line to the same file.
                                                        ' It is written before the approval decision, so
                                                        ' refused orders are kept too. An operation outside
                                                        ' the six listed leaves the name as "Ped_", which
                                                        ' all such orders share.
                                                        Using sw As New StreamWriter(Application.StartupPath & "\Goomer\" & ArquivoTXT & ".Json", True)
                                                            ' The raw details body is written, not the
                                                            ' deserialized and reserialized order.
                                                            sw.WriteLine(ResponseStatus.Content)
                                                            sw.Close()
                                                        End Using
                                                    End If

                                                    ' Only delivery and takeaway become Entrega records.
                                                    ' Table and tab are handled below as card items, and
                                                    ' every other operation is written to file and then
                                                    ' left alone.
                                                    If mCstr(Goomer_Order.operation) = "delivery" Or mCstr(Goomer_Order.operation) = "takeaway" Then
                                                        ' ENTREGAS ...
                                                        '------------------------------------------------------------------------------------------------------------------
                                                        Dim XEntrega As New Entrega
                                                        Dim TMoventra As New List(Of MovEntra)()
                                                        ' RetornaEntregaGoomer fills the empty delivery and
                                                        ' movement list from the fetched order, as on the
                                                        ' manual path.
                                                        Funcao_Goomer.RetornaEntregaGoomer(Goomer_Order, XEntrega, TMoventra)

                                                        ' The customer is built from the delivery only to be
                                                        ' shown in the approval dialog. It is not saved
                                                        ' here.
                                                        Dim XCliente As New Clientes()
                                                        ' Every customer field is copied from the delivery
                                                        ' just built, so the dialog shows the same data the
                                                        ' insert will use.
                                                        With XCliente
                                                            .CODIGO = XEntrega.CLIENTE
                                                            .BAIRRO = XEntrega.BAIRRO
                                                            .CELULAR = XEntrega.CELULAR
                                                            .CEP = XEntrega.CEP
                                                            .CIDADE = XEntrega.Cidade
                                                            .CPF = XEntrega.cpf
                                                            .EMAIL = XEntrega.EMAIL
                                                            .ENDER = XEntrega.Endereco
                                                            ' The delivery address fills both ENDER and
                                                            ' ENDERENT.
                                                            .ENDERENT = XEntrega.Endereco
                                                            .ESTADO = XEntrega.UF
                                                            .FONE = XEntrega.FONE
                                                            .NOME = XEntrega.NOMCLIENTE
                                                            .NUMERO = XEntrega.NUMERO
                                                            .OBSCLI = XEntrega.OBSCLI
                                                        End With

                                                        ' Resp holds the DialogResult as an Integer, so it
                                                        ' compares directly with DialogResult.OK.
                                                        Dim Resp As Integer = 0
                                                        ' With automatic approval on, no dialog is shown and
                                                        ' Resp is set as if OK had been pressed, so every
                                                        ' pending delivery or takeaway order is inserted.
                                                        If AprovacaoAutomaticaIntegracao Then
                                                            ' Setting OK here sends automatic approval down the
                                                            ' same insert branch as an operator's OK.
                                                            Resp = DialogResult.OK
                                                        Else
                                                            ' A new dialog is made for each order and disposed
                                                            ' once its result is read.
                                                            Dim Frmpedidos As New FrmExibePedido
                                                            Frmpedidos.Text = "Pedido Goomer"
                                                            Frmpedidos.XEntrega = XEntrega
                                                            Frmpedidos.TMoventra = TMoventra
                                                            Frmpedidos.XCliente = XCliente
                                                            ' NomePlataforma is set only in this dialog. The
                                                            ' GloriaFood dialog does not set it.
                                                            Frmpedidos.NomePlataforma = "Goomer"
                                                            ' These two store codes get the dialog minimized and
                                                            ' without an owner form. Every other store shows it
                                                            ' modal over this form.
                                                            If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                Frmpedidos.WindowState = FormWindowState.Minimized
                                                                ' Without an owner, the dialog is still modal, but
                                                                ' it is not tied to this form's window.
                                                                Resp = Frmpedidos.ShowDialog()
                                                            Else
                                                                ' Passing Me makes this form the dialog's owner.
                                                                Resp = Frmpedidos.ShowDialog(Me)
                                                            End If
                                                            ' A form closed after ShowDialog is hidden, not
                                                            ' disposed, so it is disposed here explicitly.
                                                            Frmpedidos.Dispose()
                                                        End If

                                                        ' This runs after either decision, including
                                                        ' automatic approval, so any sound played through
                                                        ' My.Computer.Audio stops before the order is
                                                        ' handled.
                                                        My.Computer.Audio.Stop()
                                                        ' Only an OK close of the dialog approves. Cancel, closing
                                                        ' the window or any other result takes the refusal
                                                        ' branch and sends a deny to the platform.
                                                        If Resp = DialogResult.OK Then
                                                            ' ArqJSon is reused here to hold the order
                                                            ' serialized again. It goes into the grid's last
                                                            ' column and into the IFood record.
                                                            ArqJSon = JsonConvert.SerializeObject(Goomer_Order)
                                                            ' Both ids start at 0 for each approved order, so a
                                                            ' value left over from another order cannot read as
                                                            ' success.
                                                            Dim XId As Long = 0
                                                            Dim XIdEntrega As Long = 0
                                                            ' After the in-out XId come fixed flags and one
                                                            ' Nothing, which have meaning only by position. They
                                                            ' match the manual-path call and must stay aligned
                                                            ' with InsereEntrega's parameter list.
                                                            XIdEntrega = XEntrega.InsereEntrega(XEntrega, XId, TMoventra,
                                                                                 False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False,
                                                                                 False, False, False, False, False, False, False, False, False, True, False)

                                                            ' Success is judged by XId above zero, not by the
                                                            ' returned delivery id. That id is then stamped on
                                                            ' the delivery and its items in memory.
                                                            If XId > 0 Then
                                                                ' The returned id is copied onto the delivery so
                                                                ' later steps use the stored number.
                                                                XEntrega.IDENTREGA = XIdEntrega
                                                                For Each Mov As MovEntra In TMoventra
                                                                    ' Each movement line gets the same id as its
                                                                    ' delivery.
                                                                    Mov.id_entrega = XIdEntrega
                                                                Next
                                                                ' The last grid columns hold the pickup flag from
                                                                ' RETIRARBALCAO "S", then "E" for a delivery, then
                                                                ' the order JSON.
                                                                DataGridView1.Rows.Add(False, "Goomer", "Integrada", XIdEntrega, "OK", " ", " ", "OK", XId, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                                                       Goomer_Order.id, " ", Goomer_Order.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJSon)
                                                                ' The new row becomes current, because ExibeEntrega
                                                                ' below is given CurrentRow.Index.
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Refresh()
                                                                ' The delivery is shown before the IFood record is
                                                                ' written and the platform is updated.
                                                                Me.ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                                ''  Gravacao do Delivery ...
                                                                Dim NovoIFood As New IFood
                                                                ' Situacao "T" with TipoLcto "E" records an
                                                                ' integrated delivery, and NumEntrega carries XId.
                                                                NovoIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                ' Motivo stays empty for an accepted order. Only
                                                                ' cancellations and refusals with a reason set it.
                                                                NovoIFood.Motivo = ""
                                                                ' XId goes to NumEntrega. The function result
                                                                ' XIdEntrega goes to IdEntrega below.
                                                                NovoIFood.NumEntrega = XId
                                                                NovoIFood.PastaLeitura = ""
                                                                NovoIFood.Situacao = "T"
                                                                ' mCint turns the Long id into the record's
                                                                ' IdEntrega, with 0 as its fallback.
                                                                NovoIFood.IdEntrega = mCint(XIdEntrega, 0)
                                                                ' "V" must match the code passed to
                                                                ' PedidoJaProcessado, PedidoExistente and
                                                                ' PedidoJaCancelado, or this order is not found on
                                                                ' later polls.
                                                                NovoIFood.AppDelivery = "V"
                                                                NovoIFood.IdDelivery = Goomer_Order.id
                                                                NovoIFood.Code = Goomer_Order.id
                                                                NovoIFood.TipoLcto = "E"
                                                                ' The stored JSON is the reserialized order, not the
                                                                ' raw body saved to file.
                                                                NovoIFood.JSon = ArqJSon
                                                                ' The local delivery and its IFood record are
                                                                ' written before the platform is told. A failed
                                                                ' status update does not undo them.
                                                                NovoIFood.InsereIFood(NovoIFood)

                                                                ' The update goes to the trimmed list id. The deny
                                                                ' request below uses the order's own id.
                                                                Dim client_Pedido2 As RestSharp.RestClient
                                                                If ComboBox2.Text = "Produçao" Then
                                                                    client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/update/" & Pedido.Trim)
                                                                Else
                                                                    client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/update/" & Pedido.Trim)
                                                                End If
                                                                ' The status update is a POST whose JSON body
                                                                ' carries the new status.
                                                                Dim Request3 As New RestSharp.RestRequest(RestSharp.Method.POST)
                                                                Request3.AddHeader("x-api-key", XRetornoToken.authToken)

                                                                ' AtualizaStatusPedido is serialized by Json.NET, so
                                                                ' the body holds its properties under their declared
                                                                ' names.
                                                                Dim UpStatus As New Goomer.AtualizaStatusPedido
                                                                ' Delivery and takeaway orders are moved to
                                                                ' "preparing", while table and tab orders below are
                                                                ' only marked "accepted".
                                                                UpStatus.status = "preparing"

                                                                ' For a RequestBody parameter, RestSharp uses the
                                                                ' name as the content type, so the body goes as
                                                                ' application/json.
                                                                Request3.AddParameter("application/json", JsonConvert.SerializeObject(UpStatus), RestSharp.ParameterType.RequestBody)

                                                                ' A failed update is not retried in this call.
                                                                Dim ResponseSt As RestSharp.IRestResponse = client_Pedido2.Execute(Request3)
                                                                ' Only 401 is acted on. The token is cleared and
                                                                ' both flags drop, which skips the cancelled-order
                                                                ' pass in this call. Other failures are ignored and
                                                                ' the loop goes on.
                                                                If Not (ResponseSt.StatusCode >= 200 And ResponseSt.StatusCode <= 205) Then
                                                                    ' A 401 clears the token and both flags at once, so
                                                                    ' the cancelled pass is skipped, even though the
                                                                    ' loop goes on with the remaining ids.
                                                                    If ResponseSt.StatusCode = 401 Then
                                                                        XRetornoToken.authToken = ""
                                                                        Integracao_Goomer = False
                                                                        Busca_Cancelado = False
                                                                    End If
                                                                End If
                                                            Else
                                                                ' A failed insert writes only this red row. No IFood
                                                                ' record, no status update and no deny follow.
                                                                DataGridView1.Rows.Add(False, "Goomer", "Não Integrada", XIdEntrega, "Falha", " ", " ", "Falha", XId,
                                                                                       Now.ToShortDateString & " " & Now.ToShortTimeString, Goomer_Order.id, " ", Goomer_Order.id, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Refresh()
                                                            End If
                                                        Else
                                                            ' A refusal posts to deny with the trimmed order id.
                                                            Dim client_Pedido2 As RestSharp.RestClient
                                                            If ComboBox2.Text = "Produçao" Then
                                                                client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/deny/" & Goomer_Order.id.Trim)
                                                            Else
                                                                client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/deny/" & Goomer_Order.id.Trim)
                                                            End If

                                                            ' The deny request sends the same API key header as
                                                            ' the other calls.
                                                            Dim Request3 As New RestSharp.RestRequest(RestSharp.Method.POST)
                                                            Request3.AddHeader("x-api-key", XRetornoToken.authToken)
                                                            Dim Mensagem As New Goomer.EnvioMensagem
                                                            ' This fixed text is the refusal message sent to the
                                                            ' platform. No reason is taken from the operator.
                                                            Mensagem.message = "Pedido Recusado Pelo Operador de Caixa"

                                                            ' The message object is serialized by Json.NET into
                                                            ' the body, as with the status updates.
                                                            Request3.AddParameter("application/json", JsonConvert.SerializeObject(Mensagem), RestSharp.ParameterType.RequestBody)

                                                            ' The refusal is recorded locally only after this
                                                            ' call returns.
                                                            Dim ResponseNovo As RestSharp.IRestResponse = client_Pedido2.Execute(Request3)
                                                            ' The refusal is recorded locally, with Situacao "R"
                                                            ' and IdEntrega 0, only when the platform accepts
                                                            ' the deny.
                                                            If ResponseNovo.StatusCode >= 200 And ResponseNovo.StatusCode <= 205 Then
                                                                ' PaleVioletRed tells an operator refusal apart from
                                                                ' the red insert failures. Both ids in the row are
                                                                ' 0, since nothing was inserted.
                                                                DataGridView1.Rows.Add(False, "Goomer", "Rejeitada", 0, "Rejeitada Pelo Operador", " ", " ", " ", 0,
                                                                                             Now.ToShortDateString & " " & Now.ToShortTimeString, Goomer_Order.id, " ", Goomer_Order.id, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Refresh()

                                                                ' The refusal record leaves TipoLcto and JSon unset,
                                                                ' unlike the accepted delivery record.
                                                                Dim NovoIFood As New IFood
                                                                NovoIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                NovoIFood.Motivo = ""
                                                                ' NumEntrega gets the text "0" here, where the other
                                                                ' records assign numbers.
                                                                NovoIFood.NumEntrega = "0"
                                                                NovoIFood.PastaLeitura = ""
                                                                NovoIFood.Situacao = "R"
                                                                NovoIFood.IdEntrega = 0
                                                                NovoIFood.AppDelivery = "V"
                                                                NovoIFood.IdDelivery = Goomer_Order.id
                                                                NovoIFood.Code = Goomer_Order.id
                                                                ' The "R" record is written under app code "V", the
                                                                ' same code the duplicate check searches.
                                                                NovoIFood.InsereIFood(NovoIFood)
                                                            Else
                                                                ' A failed deny with any status other than 401
                                                                ' writes nothing locally, and leaves the token and
                                                                ' the flags as they are.
                                                                If ResponseNovo.StatusCode = 401 Then
                                                                    XRetornoToken.authToken = ""
                                                                    Integracao_Goomer = False
                                                                    Busca_Cancelado = False
                                                                End If
                                                            End If
                                                        End If
                                                    ElseIf (Goomer_Order.operation = "table" Or Goomer_Order.operation = "tab") AndAlso
                                                           (TemNumeroESomenteNumero(mCstr(Goomer_Order.table)) = True Or TemNumeroESomenteNumero(mCstr(Goomer_Order.tab)) = True) Then
                                                        '--------------------------------------------------------------------------------------------------------------------------------------
                                                        ' MESAS  ....
                                                        '--------------------------------------------------------------------------------

                                                        Dim XCartao As New Cartao
                                                        ' The table number is tried first. The tab number is
                                                        ' used only when the table holds no digits.
                                                        If RetornaSomenteNumero(mCstr(Goomer_Order.table)).Length > 0 Then
                                                            ' RetornaCartao looks up the card for the raw table
                                                            ' text and replaces the empty XCartao.
                                                            XCartao = XCartao.RetornaCartao(Goomer_Order.table)
                                                        ElseIf RetornaSomenteNumero(mCstr(Goomer_Order.tab)) Then
                                                            XCartao = XCartao.RetornaCartao(Goomer_Order.tab)
                                                        End If

                                                        ' An empty CARTAO means no card was found for the
                                                        ' number. Then nothing is inserted, printed or
                                                        ' reported for the order.
                                                        If XCartao.CARTAO.Length > 0 Then
                                                            ' ListaId collects the ids of inserted items. It
                                                            ' drives kitchen printing and fills the grid's id
                                                            ' column.
                                                            Dim ListaId As String = ""

                                                            ' The order is turned into an Entrega here only to
                                                            ' get its movement lines. No Entrega is inserted for
                                                            ' a table.
                                                            Dim XEntrega As New Entrega
                                                            Dim TMoventra As New List(Of MovEntra)()
                                                            Funcao_Goomer.RetornaEntregaGoomer(Goomer_Order, XEntrega, TMoventra)

                                                            If TMoventra IsNot Nothing Then
                                                                ' Each movement line becomes one Termin1 item on the
                                                                ' card.
                                                                For Each Mov As MovEntra In TMoventra
                                                                    Dim XTermin As New Termin1
                                                                    With XTermin
                                                                        ' aplicacao "I" and TIPO "C" are fixed for every
                                                                        ' item created from the app.
                                                                        .aplicacao = "I"
                                                                        .CANCELA = ""
                                                                        ' The item's card key is the card number followed by
                                                                        ' its sequence run through ColocaEspaco with width
                                                                        ' 4. MESA keeps the bare card number.
                                                                        .CARTAO = XCartao.CARTAO & ColocaEspaco(XCartao.SEQUENCIA.ToString.Trim, 4)
                                                                        ' CODLOJA comes from the card, not from VCodLoja.
                                                                        .CODLOJA = XCartao.CODLOJA
                                                                        ' Commission is "S" only when both the card and the
                                                                        ' item have "S". Any other pair gives "N".
                                                                        If XCartao.COMISSAO = "S" And Mov.Comissao = "S" Then
                                                                            .COMISSAO = "S"
                                                                        Else
                                                                            .COMISSAO = "N"
                                                                        End If
                                                                        .COZA = Mov.COZA
                                                                        .COZB = Mov.COZB
                                                                        .COZC = Mov.COZC
                                                                        .DEPART = Mov.DEPART
                                                                        .DEPENDE = 0
                                                                        .FISCAL = Mov.FISCAL
                                                                        ' The item is booked under the form's current
                                                                        ' Operador and NomeOperador, not under anyone from
                                                                        ' the platform.
                                                                        .FUNCIONAR = Operador
                                                                        ' TimeString is in 24-hour "HH:mm:ss" form, so the
                                                                        ' first five characters give "14:07" from
                                                                        ' "14:07:33".
                                                                        .HORA = Mid(TimeString, 1, 5)
                                                                        .IMPRA = Mov.IMPRA
                                                                        .IMPRB = Mov.IMPRB
                                                                        .IMPRC = Mov.IMPRC
                                                                        .IMPRESSO = Mov.IMPRESSO
                                                                        .IMPRESSE = Mov.IMPRESSE
                                                                        .IMPRESSI = Mov.IMPRESSI
                                                                        .MAIOR = Mov.MAIOR
                                                                        .MESA = XCartao.CARTAO
                                                                        .NOMEPROD = Mov.NOMEPROD
                                                                        .NOMEVENDED = NomeOperador
                                                                        ' NroImpressao starts at "0" before kitchen printing
                                                                        ' runs.
                                                                        .NroImpressao = "0"
                                                                        .OBS = Mov.OBS
                                                                        .PROD = Mov.PRODUTO
                                                                        .QUANT = Mov.QUANT
                                                                        .TIPO = "C"
                                                                        .USOIMP1 = "P"
                                                                        .USOIMP2 = "P"
                                                                        ' VALOBS is 0, so observations add nothing to the
                                                                        ' price.
                                                                        .VALOBS = 0
                                                                        .VALOR = Mov.VALOR
                                                                        ' The real value is the same as the list value,
                                                                        ' since app items get no discount here.
                                                                        .VALORREAL = .VALOR
                                                                        .DESCONTO = ""
                                                                        ' DATAC uses the local clock at integration time,
                                                                        ' not the order's time on the platform.
                                                                        .DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                        ' The cancellation branches call RetornaListaTermin1
                                                                        ' and ExcluiTermin1 with this same order id.
                                                                        .IdLanctoAppIntegracao = Goomer_Order.id.Trim
                                                                    End With

                                                                    ' XId is an Integer here, while the delivery path
                                                                    ' uses Long.
                                                                    Dim XId As Integer = 0
                                                                    ' InsereTermin1 is called with Nothing and False as
                                                                    ' its other arguments, for each item on its own. A
                                                                    ' failed item does not stop the rest.
                                                                    XId = XTermin.InsereTermin1(XTermin, Nothing, False)
                                                                    ' Any nonzero id counts as inserted. Only those ids
                                                                    ' go into ListaId and reach kitchen printing.
                                                                    If XId Then
                                                                        ' ListaId is comma-separated. For example, items
                                                                        ' inserted with ids 15, 16 and 17 give "15,16,17".
                                                                        If ListaId.Trim.Length > 0 Then
                                                                            ' Later ids are appended after a comma.
                                                                            ListaId = ListaId & "," & XId.ToString.Trim
                                                                        Else
                                                                            ' The first id starts the list with no leading
                                                                            ' comma.
                                                                            ListaId = XId.ToString.Trim
                                                                        End If
                                                                    End If
                                                                    '----> As Comandas Geradas Dentro Do App Vao Imprimir ...
                                                                Next
                                                            End If

                                                            ' Kitchen printing runs once for the whole order,
                                                            ' and only when at least one item was inserted.
                                                            If ListaId.Trim.Length > 0 Then
                                                                ' A fresh Termin1 is used only as the caller of
                                                                ' ImprimeProdutosCozinha. It is given the whole
                                                                ' comma-separated list.
                                                                Dim XTermin As New Termin1
                                                                XTermin.ImprimeProdutosCozinha(ListaId)
                                                            End If

                                                            ' For tables the id column holds the item id list,
                                                            ' the number column holds the card, and the last
                                                            ' column is "T" instead of "E".
                                                            DataGridView1.Rows.Add(False, "Goomer", "Integrada", ListaId, "OK", " ", " ", "OK", XCartao.CARTAO,
                                                                                   Now.ToShortDateString & " " & Now.ToShortTimeString, Goomer_Order.id, " ", Goomer_Order.id, False, "T")
                                                            ' Table rows are not shown with ExibeEntrega. They
                                                            ' are only made current and repainted.
                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                            Refresh()

                                                            ' The table record is written after printing and
                                                            ' before the status update.
                                                            Dim NovoIFood As New IFood
                                                            NovoIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                            NovoIFood.Motivo = ""
                                                            ' NumEntrega holds the card number, where a delivery
                                                            ' record holds XId.
                                                            NovoIFood.NumEntrega = XCartao.CARTAO
                                                            NovoIFood.PastaLeitura = ""
                                                            NovoIFood.Situacao = "T"
                                                            ' Table records carry no delivery id. The table
                                                            ' cancellation passes Code, not IdEntrega, to
                                                            ' CancelarIFood.
                                                            NovoIFood.IdEntrega = 0
                                                            NovoIFood.AppDelivery = "V"
                                                            NovoIFood.IdDelivery = Goomer_Order.id
                                                            NovoIFood.Code = Goomer_Order.id
                                                            ' TipoLcto is "E" here too, although the grid marks
                                                            ' table rows "T".
                                                            NovoIFood.TipoLcto = "E"
                                                            ' The record has no JSon, unlike the delivery
                                                            ' record.
                                                            NovoIFood.InsereIFood(NovoIFood)

                                                            ' The update uses the trimmed order id.
                                                            Dim client_Pedido2 As RestSharp.RestClient
                                                            If ComboBox2.Text = "Produçao" Then
                                                                client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/update/" & Goomer_Order.id.Trim)
                                                            Else
                                                                client_Pedido2 = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/update/" & Goomer_Order.id.Trim)
                                                            End If
                                                            Dim Request3 As New RestSharp.RestRequest(RestSharp.Method.POST)
                                                            Request3.AddHeader("x-api-key", XRetornoToken.authToken)

                                                            ' A table or tab order is sent "accepted", not
                                                            ' "preparing".
                                                            Dim UpStatus As New Goomer.AtualizaStatusPedido
                                                            UpStatus.status = "accepted"

                                                            Request3.AddParameter("application/json", JsonConvert.SerializeObject(UpStatus), RestSharp.ParameterType.RequestBody)

                                                            ' As in the delivery branch, a 401 is the only
                                                            ' failure acted on.
                                                            Dim ResponseSt As RestSharp.IRestResponse = client_Pedido2.Execute(Request3)
                                                            If Not (ResponseSt.StatusCode >= 200 And ResponseSt.StatusCode <= 205) Then
                                                                If ResponseSt.StatusCode = 401 Then
                                                                    XRetornoToken.authToken = ""
                                                                    Integracao_Goomer = False
                                                                    Busca_Cancelado = False
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' The order was fetched from the new list, yet a
                                                ' "canceled" status is handled here. Any status
                                                ' other than pending or canceled only leaves the id
                                                ' in Msg.
                                                If Goomer_Order.status = "canceled" Then
                                                    If Goomer_Order.operation = "delivery" Or Goomer_Order.operation = "takeaway" Then
                                                        Dim XEntrega As New Entrega
                                                        ' RetornaEntrega finds the local delivery by the
                                                        ' order id given as its fourth argument. The zeros
                                                        ' and Nothing fill its other parameters.
                                                        XEntrega = XEntrega.RetornaEntrega(0, 0, Nothing, Goomer_Order.id)
                                                        ' IDENTREGA 0 means no local delivery was found for
                                                        ' the order id, and BAIXA "C" marks one already
                                                        ' cancelled. Either case skips the cancellation.
                                                        If XEntrega.IDENTREGA > 0 And Not (XEntrega.BAIXA = "C") Then
                                                            ' CancelaEntrega gets a fixed reason, the order id
                                                            ' and the delivery's NUMERO. The IFood record is
                                                            ' cancelled only when it returns True.
                                                            If XEntrega.CancelaEntrega("Cancelamento Pela Plataforma", Goomer_Order.id, XEntrega.NUMERO, 0,
                                                                                       False, False, False, False, False, False, False, False, False, False, False, False,
                                                                                       False, False, False, False, False, False, False, False, True, False) Then
                                                                ' This record carries only the app code, the ids and
                                                                ' the reason. Situacao and DataEfetivacao are left
                                                                ' unset, unlike in the cancelled-list pass.
                                                                Dim NovoIFood As New IFood
                                                                NovoIFood.AppDelivery = "V"
                                                                NovoIFood.IdDelivery = Goomer_Order.id
                                                                NovoIFood.IdEntrega = XEntrega.IDENTREGA
                                                                NovoIFood.Motivo = "Cancelado Na Plataforma"
                                                                NovoIFood.CancelarIFood(NovoIFood)
                                                            End If
                                                        End If
                                                    ElseIf Goomer_Order.operation = "table" Or Goomer_Order.operation = "tab" Then
                                                        Dim XListaTermin As New List(Of Termin1)
                                                        Dim XTermin As New Termin1
                                                        ' Items are found through the IdLanctoAppIntegracao
                                                        ' value set when the table order was inserted.
                                                        XListaTermin = XTermin.RetornaListaTermin1(Goomer_Order.id, "", Nothing, False, False)

                                                        ' Items are deleted only when at least one is found
                                                        ' for the order id. The IFood record is cancelled
                                                        ' only if the delete succeeds.
                                                        If XListaTermin IsNot Nothing Then
                                                            If XListaTermin.Count > 0 Then
                                                                ' ExcluiTermin1 deletes by the same order id used in
                                                                ' the lookup above.
                                                                If XTermin.ExcluiTermin1(Goomer_Order.id) Then
                                                                    Dim NovoIFood As New IFood
                                                                    NovoIFood.AppDelivery = "V"
                                                                    NovoIFood.Code = Goomer_Order.id
                                                                    NovoIFood.Motivo = "Cancelado Na Plataforma"
                                                                    NovoIFood.CancelarIFood(NovoIFood)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            '_______________________________________________________
                                        Else
                                            ' The token is cleared, but the loop still goes on
                                            ' with the remaining ids.
                                            If ResponseStatus.StatusCode = 401 Then
                                                ' Clearing authToken means the remaining ids are
                                                ' requested with an empty key until a later call
                                                ' authorizes again.
                                                XRetornoToken.authToken = ""
                                                Integracao_Goomer = False
                                                Busca_Cancelado = False
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' A log row is added for every successful list call. When no new id was
                        ' fetched, Msg holds only its prefix.
                        DataGridRequisicao.Rows.Add("Goomer", Now.ToShortDateString & " " & Now.ToShortTimeString, Msg)
                        ' The log row is made current so the grid scrolls to it.
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    Else
                        If ResponseTks.StatusCode = 401 Then
                            XRetornoToken.authToken = ""
                            ' The flags drop along with the token, so the cancelled-order pass
                            ' below does not run in this call.
                            Integracao_Goomer = False
                            Busca_Cancelado = False
                        End If
                    End If
                End If

                '----> EXCLUSAO DE PEDIDOS
                If Busca_Cancelado Then
                    ' This Msg lists only cancelled ids that pass both local checks below.
                    Dim Msg As String = "Pedidos Cancelados : "
                    Dim client As RestSharp.RestClient

                    If ComboBox2.Text = "Produçao" Then
                        ' The cancelled list has the same shape as the new list, and this GET
                        ' follows the same production check.
                        client = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/list/cancelled")
                    Else
                        client = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/list/cancelled")
                    End If

                    Dim request As New RestSharp.RestRequest(RestSharp.Method.GET)
                    request.AddHeader("x-api-key", XRetornoToken.authToken)
                    ' This request uses the token as it stands after the new-order pass.
                    Dim ResponseTks As RestSharp.IRestResponse = client.Execute(request)
                    If ResponseTks.StatusCode >= 200 And ResponseTks.StatusCode <= 205 Then
                        Dim Pedidos_Novos As Goomer.RelacaoPedidos
                        ' The body must parse into the same list type as the new orders. A missing
                        ' orders collection makes the For Each throw into the outer catch.
                        Pedidos_Novos = JsonConvert.DeserializeObject(Of Goomer.RelacaoPedidos)(ResponseTks.Content)
                        If Pedidos_Novos IsNot Nothing Then
                            For Each Pedido As String In Pedidos_Novos.orders
                                '--> Verifico se possui alguma integracao pendente no app de delivery
                                '----> Buscar Os Pedidos ....
                                If Pedido.Trim.Length > 0 Then
                                    ' A details request is made only for ids known locally under
                                    ' app code "V" and not yet cancelled there. Unknown ids are
                                    ' ignored.
                                    If PedidoExistente(Pedido.Trim, "V") Then
                                        ' PedidoJaCancelado keeps an id that was already cancelled
                                        ' locally from being fetched and cancelled again on every
                                        ' poll.
                                        If Not PedidoJaCancelado(Pedido.Trim, "V") Then

                                            ' Only ids that reach the details request are added to
                                            ' Msg.
                                            Msg = Msg & Pedido.ToString & " - "
                                            Dim client_Pedido As RestSharp.RestClient

                                            If ComboBox2.Text = "Produçao" Then
                                                client_Pedido = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/details/" & Pedido.Trim)
                                            Else
                                                client_Pedido = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/details/" & Pedido.Trim)
                                            End If
                                            Dim Request2 As New RestSharp.RestRequest(RestSharp.Method.GET)
                                            Request2.AddHeader("x-api-key", XRetornoToken.authToken)
                                            ' A non-success reply here is skipped with no log and
                                            ' no token change, unlike in the new-order pass.
                                            Dim ResponseStatus As RestSharp.IRestResponse = client_Pedido.Execute(Request2)

                                            If ResponseStatus.StatusCode >= 200 And ResponseStatus.StatusCode <= 205 Then
                                                ' The details body again replaces Goomer_Order.
                                                Goomer_Order = JsonConvert.DeserializeObject(Of Goomer.order)(ResponseStatus.Content)
                                                If Goomer_Order IsNot Nothing Then
                                                    ' mCstr guards operation here, while the canceled
                                                    ' branch of the new-order pass compares it directly.
                                                    If mCstr(Goomer_Order.operation) = "delivery" Or mCstr(Goomer_Order.operation) = "takeaway" Then
                                                        Dim XEntrega As New Entrega
                                                        ' The lookup uses Pedido as received from the list,
                                                        ' not the order id from the details.
                                                        XEntrega = XEntrega.RetornaEntrega(0, 0, Nothing, Pedido)
                                                        ' As in the new-order pass, a missing delivery
                                                        ' (IDENTREGA 0) or one already marked BAIXA "C" is
                                                        ' left alone.
                                                        If XEntrega.IDENTREGA > 0 And Not (XEntrega.BAIXA = "C") Then
                                                            ' This call uses the same fixed reason and flags as
                                                            ' the cancellation in the new-order pass.
                                                            If XEntrega.CancelaEntrega("Cancelamento Pela Plataforma", Goomer_Order.id, XEntrega.NUMERO, 0,
                                                                                   False, False, False, False, False, False, False, False, False, False, False, False,
                                                                                   False, False, False, False, False, False, False, False, True, False) Then
                                                                Dim NovoIFood As New IFood
                                                                NovoIFood.AppDelivery = "V"
                                                                NovoIFood.IdDelivery = mCstr(Goomer_Order.id)
                                                                NovoIFood.IdEntrega = XEntrega.IDENTREGA
                                                                ' This record sets Situacao "C" and DataEfetivacao
                                                                ' but no Motivo, which is the reverse of the table
                                                                ' cancellation below.
                                                                NovoIFood.Situacao = "C"
                                                                NovoIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                NovoIFood.CancelarIFood(NovoIFood)
                                                            End If
                                                        End If
                                                    ElseIf mCstr(Goomer_Order.operation) = "table" Or mCstr(Goomer_Order.operation) = "tab" Then
                                                        Dim XTermin As New Termin1
                                                        ' Items are looked up by the order id from the
                                                        ' details response.
                                                        Dim XListaTermin As List(Of Termin1) = XTermin.RetornaListaTermin1(Goomer_Order.id, "", Nothing, False, False)

                                                        If XListaTermin IsNot Nothing Then
                                                            If XListaTermin.Count > 0 Then
                                                                ' Only a successful delete cancels the IFood record,
                                                                ' which is found by Code.
                                                                If XTermin.ExcluiTermin1(Goomer_Order.id) Then
                                                                    Dim NovoIFood As New IFood
                                                                    NovoIFood.AppDelivery = "V"
                                                                    NovoIFood.Code = Goomer_Order.id
                                                                    NovoIFood.Motivo = "Cancelado Na Plataforma"
                                                                    NovoIFood.CancelarIFood(NovoIFood)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        ' The cancelled pass adds its own log row, even when Msg holds only its
                        ' prefix.
                        DataGridRequisicao.Rows.Add("Goomer", Now.ToShortDateString & " " & Now.ToShortTimeString, Msg)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    Else
                        ' Only a 401 clears the token here. Clearing the flags has no effect at
                        ' this point, since the pass is already ending.
                        If ResponseTks.StatusCode = 401 Then
                            XRetornoToken.authToken = ""
                            Integracao_Goomer = False
                            Busca_Cancelado = False
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception ends the whole poll, so ids after the failing one, and the cancelled
            ' pass, wait for the next call. The message is logged in red.
            DataGridRequisicao.Rows.Add("Goomer", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - " & ex.Message)
            ' The whole failure row is painted red, the same as in the GloriaFood log.
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            ' The failure row is made current so the log scrolls to it.
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            ' The repaint shows the failure before the method returns, with no value.
            Refresh()
        End Try

    End Function

End Class
