' Pulls delivery orders from the marketplace and turns each one into a local delivery record,
' either from JSON text the caller supplies or by polling the marketplace API with an account
' token. Both paths deserialize a Pedido and let FuncoesNeemo.RetornaEntregaNeemo fill an Entrega,
' its MovEntra items and a Clientes. They then call InsereEntrega and, on success, store an IFood
' tracking record and add a row to DataGridView1. The polling path lists pending orders and
' fetches each one in full. It saves the raw JSON under the Neemo folder, asks for approval, then
' inserts, rejects or cancels the order, and sends status 1 back for orders that arrived with
' status 0. Where PedidoJaProcessado is checked, orders already recorded are skipped, and outcomes
' are reported in DataGridView1, DataGridRequisicao or the operational log.
Imports System.IO
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient
Imports Integracao.Entrega
Imports RestSharp
Imports System.Net

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' An empty ArqJson selects polling, and any non-empty text is treated as manual input with one
    ''' JSON order per line. The function has no Return statement, so callers get Nothing and learn
    ''' the outcome only from the grids and the operational log.
    ''' </summary>
    Function ProcuraPedidosPendentesNeemo(Optional ByVal ArqJson As String = "")

        ' Static, so the value survives between calls and makes successive polls alternate between
        ' accounts. With both tokens set, the first call uses VNeemoToken and sets this to 2, and
        ' the next call uses VNeemoToken2 and sets it back to 1. With only VNeemoToken set, it
        ' stays at 1 and that token is used every time.
        Static NeemoToken As Integer = 1
        Dim TotalPedidos As String = ""
        Dim VarToken As String = ""


        Try

            Dim FuncoesNeemo As New NeemoPedido.Funcoes
            If VNeemoToken.Length > 0 And NeemoToken = 1 Then
                VarToken = VNeemoToken
                If VNeemoToken2.Length > 0 Then
                    NeemoToken = 2
                End If
            ElseIf VNeemoToken2.Length > 0 And NeemoToken = 2 Then
                VarToken = VNeemoToken2
                If VNeemoToken.Length > 0 Then
                    NeemoToken = 1
                End If
            End If

            ' Manual mode ignores the token chosen above, since VarToken is read only by the
            ' polling branch.
            If ArqJson.Length > 0 Then
                ' Execução Manual Json

                Dim linha() As String = ArqJson.Split(vbCrLf)
                ' Order ids already handled in this run, so a line repeated within the same input
                ' is processed only once.
                Dim listaok As New List(Of NeemoPedido.Orders)
                If linha.Count > 0 Then

                    For Each Itemlinha As String In linha

                        ' Blank lines and one-character fragments left over from the split are
                        ' skipped before deserialization.
                        If Itemlinha.Trim.Length > 1 Then

                            ' A line that is not valid JSON throws. The run then ends in the Catch
                            ' block, and no later lines are read.
                            Dim pedido As NeemoPedido.Pedido = JsonConvert.DeserializeObject(Of NeemoPedido.Pedido)(Itemlinha)

                            If Not pedido Is Nothing Then

                                If Not pedido.Order Is Nothing Then

                                    Dim TotalPedidos2 As String = ""
                                    Dim IdDelivery As String = pedido.Order.id.ToString.Trim
                                    TotalPedidos2 = IdDelivery

                                    ' The manual path uses the order's own updated_at as the
                                    ' delivery timestamp from the start.
                                    Dim DatahoraPedido As Date = pedido.Order.updated_at
                                    Dim XEntrega As New Entrega
                                    Dim TMoventra As New List(Of MovEntra)
                                    Dim XCliente As New Clientes

                                    If listaok.Where(Function(x) x.id = pedido.Order.id).ToList.Count = 0 Then

                                        listaok.Add(New NeemoPedido.Orders With {.id = IdDelivery})

                                        Dim idRegistro As String = IdDelivery
                                        Dim AppDelivery As String = "N"
                                        Dim NumeroEntrega As String = ""
                                        Dim XIfoodEnviado As IFood = Nothing

                                        ' The manual path shows no approval dialog and sends no
                                        ' confirmation back to the marketplace. Orders already
                                        ' recorded are skipped.
                                        If Not PedidoJaProcessado(idRegistro, AppDelivery, NumeroEntrega, XIfoodEnviado) AndAlso FuncoesNeemo.RetornaEntregaNeemo(pedido, XEntrega, TMoventra, DatahoraPedido, XCliente) = True Then

                                            Dim NumeroPedido As Long = 0
                                            Dim Res As Long = 0

                                            ' InsereEntrega returns the new delivery id and sets
                                            ' NumeroPedido by reference. A NumeroPedido of 0 is
                                            ' what marks a failed insert here. The manual path
                                            ' passes True as the fourth flag where polling passes
                                            ' False.
                                            Res = XEntrega.InsereEntrega(XEntrega, NumeroPedido, TMoventra, True, False, False, True, False)

                                            ' The returned id is copied to the header and to each
                                            ' MovEntra item before the row is displayed.
                                            If NumeroPedido > 0 Then
                                                XEntrega.IDENTREGA = Res
                                                For Each item In TMoventra
                                                    item.id_entrega = Res
                                                Next

                                                ' The tracking record uses Situacao T and keeps the
                                                ' raw line as JSon. The polling path writes the same
                                                ' shape, and uses R and C for rejected and cancelled
                                                ' orders.
                                                Dim ifood As New IFood
                                                ifood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString()
                                                ifood.Motivo = ""
                                                ifood.NumEntrega = NumeroPedido
                                                ifood.PastaLeitura = ""
                                                ifood.Situacao = "T"
                                                ifood.IdEntrega = Res
                                                ifood.AppDelivery = "N"
                                                ifood.IdDelivery = IdDelivery
                                                ifood.Code = mCstr(pedido.code)
                                                ifood.TipoLcto = "E"
                                                ifood.JSon = Itemlinha
                                                ifood.InsereIFood(ifood)


                                                ' Columns are positional and must match
                                                ' DataGridView1's layout. The pickup column is True
                                                ' only when RETIRARBALCAO is S.
                                                DataGridView1.Rows.Add(False, "Neemo", "Integrada", Res, "OK", " ", " ", "OK", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, TotalPedidos2, " ", "Importação Manual - " & pedido.code.Trim, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                                                ' Setting CurrentCell to the new last row is what
                                                ' makes DataGridView1.CurrentRow.Index point at it
                                                ' in the ExibeEntrega call.
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                                ExibeEntrega(DataGridView1.CurrentRow.Index)
                                            Else
                                                ' A failed insert still gets a row, painted red,
                                                ' showing NumeroPedido 0 and whatever id
                                                ' InsereEntrega returned. No IFood record is written
                                                ' for it.
                                                DataGridView1.Rows.Add(False, "Neemo", "Não Integrada", Res, "FALHA", " ", " ", "FALHA", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, TotalPedidos2, " ", pedido.code.Trim, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                            End If

                                        End If


                                    End If

                                End If

                            End If


                        End If

                    Next
                Else

                    ' Single-document branch: the whole text is one order, with no
                    ' PedidoJaProcessado check and no IFood record. A missing Order raises here
                    ' and lands in the Catch block.
                    Dim pedido As NeemoPedido.Pedido = JsonConvert.DeserializeObject(Of NeemoPedido.Pedido)(ArqJson)
                    Dim TotalPedidos2 As String = ""
                    Dim IdDelivery As String = pedido.Order.id.ToString.Trim
                    TotalPedidos2 = IdDelivery

                    Dim DatahoraPedido As Date = pedido.Order.updated_at
                    Dim XEntrega As New Entrega
                    Dim TMoventra As New List(Of MovEntra)
                    Dim XCliente As New Clientes


                    If FuncoesNeemo.RetornaEntregaNeemo(pedido, XEntrega, TMoventra, DatahoraPedido, XCliente) = True Then

                        Dim NumeroPedido As Long = 0
                        Dim Res As Long = 0

                        Res = XEntrega.InsereEntrega(XEntrega, NumeroPedido, TMoventra, True, False, False, True, False)

                        If NumeroPedido > 0 Then
                            XEntrega.IDENTREGA = Res
                            For Each item In TMoventra
                                item.id_entrega = Res
                            Next


                            DataGridView1.Rows.Add(False, "Neemo", "Integrada", Res, "OK", " ", " ", "OK", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, TotalPedidos2, " ", "Importação Manual - " & pedido.code.Trim, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                        Else
                            DataGridView1.Rows.Add(False, "Neemo", "Não Integrada", Res, "FALHA", " ", " ", "FALHA", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, TotalPedidos2, " ", pedido.code.Trim, False, " ")
                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If

                    End If

                End If

            Else
                ' Polling needs a token. If neither slot produced one, the call does nothing at
                ' all.
                If VarToken.Length > 0 Then

                    ' Execução Automática

                    Dim client As New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/")
                    ' Timeout is in milliseconds, so each marketplace call gives up after three
                    ' seconds, and the failed response flows into the status checks below.
                    client.Timeout = 3000
                    Dim request As New RestRequest(Method.POST)

                    ' The listing is a POST to the order resource with form parameters: the
                    ' account token, an optional date and status 0.
                    request.Resource = "order"
                    request.AddParameter("token_account", VarToken)
                    ' The date filter is sent only when the field holds digits. The field is read
                    ' as dd/mm/yyyy and rearranged by position, taking characters 7–10, then 4–5,
                    ' then 1–2, into yyyy-mm-dd 00:00:00.
                    If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then
                        request.AddParameter("created_at", Mid(DataNeemo.Text, 7, 4) & "-" & Mid(DataNeemo.Text, 4, 2) & "-" & Mid(DataNeemo.Text, 1, 2) & " " & "00:00:00")
                    End If
                    request.AddParameter("status", "0")

                    Dim response As IRestResponse = client.Execute(request)

                    Dim pedidos As New NeemoPedido.pedidos
                    ' Any HTTP code from 200 to 205 counts as success. Otherwise the empty
                    ' instance created above is kept and the body is not parsed.
                    If response.StatusCode >= HttpStatusCode.OK And response.StatusCode <= CType(205, HttpStatusCode) Then
                        pedidos = JsonConvert.DeserializeObject(Of NeemoPedido.pedidos)(response.Content)
                    End If

                    If Not pedidos Is Nothing AndAlso Not pedidos.Orders Is Nothing Then

                        ' The body carries its own code, compared as the string 200. An HTTP
                        ' success with another code, or with an empty list, goes to the Nenhum
                        ' Pedido Encontrado branch.
                        If pedidos.code = "200" AndAlso pedidos.Orders.Count > 0 Then

                            ' Builds one summary line of id - order_number pairs for the log and
                            ' the request grid. For example, orders 11 and 12 with numbers 5 and 6
                            ' give "11 - 5  #  12 - 6  #  ".
                            Dim LstPedidos As String = ""
                            For Each PedidoNeemo In pedidos.Orders
                                LstPedidos = LstPedidos & PedidoNeemo.id.ToString & " - " & mCstr(PedidoNeemo.order_number) & "  #  "
                            Next

                            InsereLogOperacional(Operador, "Integração", "Neemo", "Status", 2, "Status", "", LstPedidos, "Status", "", response.StatusCode.ToString & " - " & response.Content, "", "", "", "", "", "", "", "", "", "")
                            DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToShortTimeString, LstPedidos)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()

                            ' Makes the Neemo folder check run once per poll, on the first order
                            ' that needs work.
                            Dim LocalNeemo As Boolean = True
                            For Each pedido In pedidos.Orders

                                Dim PedidoOK = False
                                ' Only statuses 0, 1, 2 and 4 get past this point. Of the
                                ' cancellation conditions further down, only the payment rule can
                                ' therefore match.
                                If mCstr(pedido.status) = "0" Or mCstr(pedido.status) = "1" Or mCstr(pedido.status) = "2" Or mCstr(pedido.status) = "4" Then
                                    PedidoOK = True
                                Else
                                    PedidoOK = False
                                End If

                                Dim idRegistro As String = pedido.id
                                Dim AppDelivery As String = "N"
                                Dim NumeroEntrega As String = ""
                                Dim XIfoodEnviado As IFood = Nothing

                                If PedidoOK = True And Not PedidoJaProcessado(idRegistro, AppDelivery, NumeroEntrega, XIfoodEnviado) Then


                                    If LocalNeemo Then
                                        If Not System.IO.Directory.Exists(Application.StartupPath & "\Neemo") Then
                                            System.IO.Directory.CreateDirectory(Application.StartupPath & "\Neemo")
                                        End If
                                        LocalNeemo = False
                                    End If

                                    ' Fetches the full order by id with the same token. The
                                    ' listing entry still supplies status and order_number for
                                    ' every decision below.
                                    Dim client2 As New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/order/")
                                    client2.Timeout = 3000
                                    Dim request2 As New RestRequest(Method.POST)

                                    request2.Resource = pedido.id.ToString.Trim
                                    request2.AddParameter("token_account", VarToken)
                                    Dim response2 As IRestResponse = client2.Execute(request2)

                                    ' RetornaEntregaNeemo receives the date and time typed on the
                                    ' form, with midnight nudged to 00:00:01. The variable becomes
                                    ' the order's updated_at only after that call.
                                    Dim DatahoraPedido As Date = DataNeemo.Text + " " + IIf(HoraNeemo.Text = "00:00:00", "00:00:01", HoraNeemo.Text)

                                    Dim pedido2 As NeemoPedido.Pedido = JsonConvert.DeserializeObject(Of NeemoPedido.Pedido)(response2.Content)

                                    ' Orders whose detail cannot be read are skipped without a log
                                    ' entry or grid row.
                                    If pedido2 Is Nothing OrElse pedido2.Order Is Nothing Then
                                        Continue For
                                    End If

                                    If Directory.Exists(Application.StartupPath & "\Neemo") Then
                                        ' The file name is the date and time with non-digits
                                        ' removed, plus .Json, opened for append. Responses
                                        ' fetched within the same second land in one file, one per
                                        ' line, which is the layout the manual path reads back.
                                        Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\Neemo\" & RetornaSomenteNumero(Now.ToShortDateString) & "_" & RetornaSomenteNumero(Now.ToLongTimeString) & ".Json", True)
                                            writer.WriteLine(response2.Content)
                                            writer.Close()
                                        End Using

                                    End If

                                    Dim XEntrega As New Entrega
                                    Dim TMoventra As New List(Of MovEntra)
                                    Dim XCliente As New Clientes

                                    ' The return value is ignored here. The approval and payment
                                    ' checks below work on whatever XEntrega holds after the call.
                                    FuncoesNeemo.RetornaEntregaNeemo(pedido2, XEntrega, TMoventra, DatahoraPedido, XCliente)

                                    ' The bell loops in the background until Audio.Stop after the
                                    ' approval step, so it keeps sounding while the dialog is
                                    ' open.
                                    If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                        My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                    End If

                                    Dim varAprovar As Integer = 0

                                    ' Status 0 needs approval: automatic when
                                    ' AprovacaoAutomaticaIntegracao is set, otherwise the
                                    ' FrmExibePedido dialog result. Status 1 is approved outright.
                                    ' Statuses 2 and 4 leave varAprovar at 0, which is not Ok.
                                    If mCstr(pedido.status) = "0" Then

                                        If AprovacaoAutomaticaIntegracao Then
                                            varAprovar = MsgBoxResult.Ok
                                        Else
                                            Dim FrmExibePedido As New FrmExibePedido
                                            FrmExibePedido.Text = "Pedido Neemo"
                                            FrmExibePedido.XEntrega = XEntrega
                                            FrmExibePedido.TMoventra = TMoventra
                                            FrmExibePedido.XCliente = XCliente
                                            FrmExibePedido.pedidoNeemo = pedido2

                                            ' For these two store codes the dialog starts
                                            ' minimized and is shown without an owner form. All
                                            ' other stores show it modal over this form.
                                            If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                FrmExibePedido.WindowState = FormWindowState.Minimized
                                                varAprovar = FrmExibePedido.ShowDialog()
                                            Else
                                                varAprovar = FrmExibePedido.ShowDialog(Me)
                                            End If
                                            ' Disposed right after its result is read, because a
                                            ' form shown with ShowDialog is not disposed when it
                                            ' closes.
                                            FrmExibePedido.Dispose()
                                        End If

                                    ElseIf mCstr(pedido.status) = "1" Then
                                        varAprovar = MsgBoxResult.Ok
                                    End If

                                    My.Computer.Audio.Stop()

                                    ' From here on, the timestamp is the order's own updated_at.
                                    DatahoraPedido = pedido2.Order.updated_at

                                    Dim PermiteIntegrar As Boolean = False
                                    ' Insertion needs Ok, status 0, 1 or 2, and a payment rule: a
                                    ' FORMA starting with 06 is allowed only when FIADO equals
                                    ' FIADO. For example, FORMA 06 with an empty FIADO is refused
                                    ' here and reaches the cancellation branch at the end.
                                    If varAprovar = MsgBoxResult.Ok And (mCstr(pedido.status) = "0" Or mCstr(pedido.status) = "1" Or mCstr(pedido.status) = "2") Then
                                        If Mid(XEntrega.FORMA, 1, 2) <> "06" Or (Mid(XEntrega.FORMA, 1, 2) = "06" And XEntrega.FIADO = "FIADO") Then
                                            PermiteIntegrar = True
                                        End If
                                    End If


                                    Dim idRegistro2 As String = pedido.id
                                    Dim AppDelivery2 As String = "N"
                                    Dim NumeroEntrega2 As String = ""
                                    Dim XIfoodEnviado2 As IFood = Nothing

                                    ' PedidoJaProcessado is asked again after the approval step,
                                    ' so an order recorded while the dialog waited is not inserted
                                    ' twice.
                                    If PermiteIntegrar = True And Not PedidoJaProcessado(idRegistro2, AppDelivery2, NumeroEntrega2, XIfoodEnviado2) Then

                                        ' The re-serialized detail, not the raw response, is what
                                        ' gets stored in the IFood record and in the grid's extra
                                        ' last column.
                                        ArqJson = JsonConvert.SerializeObject(pedido2)

                                        Dim TotalPedidos2 As String = ""
                                        Dim NumeroPedido As Long = 0
                                        Dim Res As Long = 0
                                        Dim IdDelivery As String = ""
                                        IdDelivery = pedido2.Order.id
                                        TotalPedidos2 = IdDelivery

                                        ' Same insert as the manual path, except the fourth flag
                                        ' is False.
                                        Res = XEntrega.InsereEntrega(XEntrega, NumeroPedido, TMoventra, False, False, False, True, False)

                                        If NumeroPedido > 0 Then
                                            Dim ifood As New IFood
                                            ifood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString()
                                            ifood.Motivo = ""
                                            ifood.NumEntrega = NumeroPedido
                                            ifood.PastaLeitura = ""
                                            ifood.Situacao = "T"
                                            ifood.IdEntrega = Res
                                            ifood.AppDelivery = "N"
                                            ifood.IdDelivery = pedido.id
                                            ifood.Code = mCstr(pedido2.code)
                                            ifood.TipoLcto = "E"
                                            ifood.JSon = ArqJson
                                            ifood.InsereIFood(ifood)

                                            ' NUMERO and IDENTREGA are filled before ExibeEntrega
                                            ' and InsereEntregaAPI read the entrega.
                                            XEntrega.NUMERO = NumeroPedido
                                            XEntrega.IDENTREGA = Res

                                            DataGridView1.Rows.Add(False, "Neemo", "Integrada", Res, "OK", " ", " ", "OK", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, pedido.id, " ", mCstr(pedido.order_number).Trim, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)

                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Me.Refresh()

                                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                                            ' For this store code the delivery is also pushed
                                            ' through InsereEntregaAPI, with the same number and
                                            ' items.
                                            If VCodLoja = 2204 Then
                                                XEntrega.InsereEntregaAPI(NumeroPedido, XEntrega, TMoventra, False, False, True, False, False, False, False, False)
                                            End If

                                            ' Only orders that arrived with status 0 are confirmed
                                            ' back, with a PUT that sets status 1.
                                            If mCint(RetornaSomenteNumero(pedido.status), 0) = 0 Then

                                                Dim client13 As New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/order/" & pedido.id.ToString.Trim)
                                                client13.Timeout = 3000
                                                Dim request13 As New RestRequest(Method.PUT)
                                                request13.AddParameter("token_account", VarToken)
                                                request13.AddParameter("status", "1")
                                                Dim response13 As IRestResponse = client13.Execute(request13)
                                                ' Only 200 and 201 count as a delivered
                                                ' confirmation. Any other reply is logged and shown
                                                ' in the request grid, but the local delivery stays
                                                ' inserted.
                                                If response13.StatusCode = System.Net.HttpStatusCode.OK Or response13.StatusCode = System.Net.HttpStatusCode.Created Then
                                                Else
                                                    InsereLogOperacional(Operador, "Integração", "Neemo", "Status", 2, "Status", " ", pedido.id.ToString, "Status", "", response13.StatusCode.ToString & " - " & response13.Content & " " & response13.ErrorMessage, "", "", "", "", "", "", "", "", "", "")
                                                    DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToShortTimeString, "Confirmação não enviada - " & pedido.id.ToString)
                                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()
                                                End If
                                            End If
                                        Else
                                            ' The automatic path likewise writes no IFood record
                                            ' when the insert fails.
                                            DataGridView1.Rows.Add(False, "Neemo", "Não Integrada", Res, "FALHA", " ", " ", "FALHA", NumeroPedido, Now.ToShortDateString & " " & Now.ToShortTimeString, pedido.id, " ", mCstr(pedido2.code), False, " ")
                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        End If
                                    ElseIf varAprovar <> MsgBoxResult.Ok Then
                                        ' A rejected order gets a PaleVioletRed row, an IFood
                                        ' record with Situacao R and zeroed numbers, and
                                        ' CancelarEntrega on that row with its two boolean flags
                                        ' False. The cancellation branch passes True, True
                                        ' instead.
                                        DataGridView1.Rows.Add(False, "Neemo", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString & " " & Now.ToShortTimeString, pedido.id, "Pedido Rejeitado Com Senha Pelo Operador", mCstr(pedido2.code).Trim, False, " ")
                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Me.Refresh()

                                        Dim ifood As New IFood
                                        ifood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString()
                                        ifood.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                        ifood.NumEntrega = 0
                                        ifood.Situacao = "R"
                                        ifood.IdEntrega = 0
                                        ifood.AppDelivery = "N"
                                        ifood.IdDelivery = pedido.id
                                        ifood.Code = mCstr(pedido2.code)
                                        ifood.PastaLeitura = " "
                                        ifood.InsereIFood(ifood)

                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Neemo", False, False, "")

                                    ElseIf mCstr(pedido.status) = "3" Or mCstr(pedido.status) = "5" Or mCstr(pedido.status) = "6" Or mCstr(pedido.status) = "7" Or
                                    (Mid(XEntrega.FORMA, 1, 2) = "06" And XEntrega.FIADO <> "FIADO") Then

                                        ' Cancellation branch: records Situacao C and adds a red
                                        ' row before calling CancelarEntrega on it.
                                        Dim ifood As New IFood
                                        ifood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString()
                                        ifood.Motivo = ""
                                        ifood.NumEntrega = 0
                                        ifood.PastaLeitura = ""
                                        ifood.Situacao = "C"
                                        ifood.IdEntrega = 0
                                        ifood.AppDelivery = "N"
                                        ifood.IdDelivery = pedido.id
                                        ifood.Code = mCstr(pedido2.code)

                                        ifood.InsereIFood(ifood)

                                        DataGridView1.Rows.Add(False, "Neemo", "Cancelada", "0", "Entrega Cancelada", " ", " ", "OK", "", Now.ToShortDateString & " " & Now.ToShortTimeString, pedido.id, " ", mCstr(pedido2.code).Trim, False, " ")
                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Me.Refresh()
                                        ' When the payment rule caused the refusal, the message
                                        ' names the client and phone from XEntrega; otherwise it
                                        ' is Pedido Recusado. CancelaEntrega is called, keyed by
                                        ' order_number, only when CancelarEntrega returns True.
                                        If CancelarEntrega(DataGridView1.CurrentRow.Index, IIf(Mid(XEntrega.FORMA, 1, 2) = "06" And XEntrega.FIADO <> "FIADO", "Cliente " & XEntrega.NOMCLIENTE & " Não Está Autorizado No Convenio. Favor Entrar em Contato com o(a) Cliente " & XEntrega.FONE, "Pedido Recusado"), "Neemo", True, True, "") Then
                                            Dim x As New Entrega
                                            Dim IdCancelado As Long
                                            x.CancelaEntrega("", mCstr(pedido.order_number), 0, IdCancelado, False, False, True, False, False, False, False, False, False, False, False, False)

                                        End If

                                    End If
                                End If
                            Next


                        Else
                            ' Reached when the body's code is not 200 or the order list is empty.
                            ' The raw status and body are logged.
                            InsereLogOperacional(Operador, "Integração", "Neemo", "Status", 2, "Status", " ", " ", "Status", "", response.StatusCode.ToString & " - " & response.Content, "", "", "", "", "", "", "", "", "", "")
                            DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToShortTimeString, "Nenhum Pedido Encontrado")
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If

                    Else
                        ' Reached when parsing gave nothing or no Orders list, which includes
                        ' non-2xx replies. The grid text matches the branch above, so only the
                        ' logged status and body tell the two cases apart.
                        InsereLogOperacional(Operador, "Integração", "Neemo", "Status", 2, "Status", " ", " ", "Status", "", response.StatusCode.ToString & " - " & response.Content, "", "", "", "", "", "", "", "", "", "")
                        DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToShortTimeString, "Nenhum Pedido Encontrado")
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If


                End If
            End If


        Catch ex As Exception
            ' Any exception ends the whole run, leaving the remaining orders or lines unprocessed.
            ' Examples are a JSON parse error, a missing Order or a grid call failure. The message
            ' goes to the log and to a request-grid row with its three cells painted red.
            InsereLogOperacional(Operador, "Integração", "Neemo", "Status", 2, "Status", " ", " ", "Status", "", ex.Message, "", "", "", "", "", "", "", "", "", "")
            DataGridRequisicao.Rows.Add("Neemo", Now.ToShortDateString & " " & Now.ToShortTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try

    End Function
End Class
