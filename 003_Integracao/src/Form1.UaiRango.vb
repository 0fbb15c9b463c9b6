' Imports UaiRango delivery orders into the local delivery system. It works either from one saved
' order JSON passed in by the caller, or by polling the UaiRango API for the two configured
' stores. In polling mode, the first call checks the service status, logs in with the configured
' token and links the store. The login and link results are kept in form-level fields, so later
' calls go straight to listing orders. Each new order is fetched in full, appended to a file under
' a UaiRango folder, mapped by UaiRango.Funcoes.RetornaEntregaUaiRango, approved by dialog or
' automatically, inserted with InsereEntrega, recorded through the IFood class with app code "R",
' and confirmed back to the service. Orders the service lists as cancelled cancel the matching
' local delivery, and every outcome becomes a row in DataGridView1 or DataGridRequisicao.
Imports System.Data.OleDb
Imports System.Linq
Imports System.IO
Imports RestSharp
Imports MySql.Data.MySqlClient
Imports RestSharp.Serialization.Json
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs one import pass. A non-empty ArqJson selects manual mode, which imports that single
    ''' order text without calling the service. An empty ArqJson, the default, selects polling,
    ''' which needs the UaiRango token and at least one store token. The parameter is reused later
    ''' as a scratch buffer for each fetched order, so its original value matters only in the manual
    ''' branch. Every branch writes to the form's grids and calls Refresh, so calls have to come
    ''' from the UI thread.
    ''' </summary>
    Public Function ProcuraPedidosPendentesUaiRango(Optional ArqJson As String = "")
        Try
            ' One mapper instance serves every order in this call. Manual and polled orders both
            ' go through its RetornaEntregaUaiRango before they are inserted.
            Dim UaiRangoPedidos As New UaiRango.Funcoes
            If ArqJson.Length > 0 Then
                ' Starts as an empty Pedido, so the variable is set before either deserialization
                ' below replaces it.
                Dim XPedido As New UaiRango.Pedido
                ' Manual mode reads text saved under UaiRango\Ped<code>.Json. Only the first line
                ' is used, because later fetches of the same order are appended below it. Reading
                ' that line as a JSON string undoes the string escaping, so \"cod_pedido\" becomes
                ' "cod_pedido", and the outer quotes are put back for the steps below.
                If ArqJson.IndexOf(vbCrLf) > 0 Then
                    ArqJson = """" & JsonConvert.DeserializeObject(Of String)(Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))) & """"
                End If
                ' The two loops find the first and last characters that are not double quotes.
                ' These tell an array from a single object even while the outer quotes are still
                ' present. For "[{...}]" wrapped in quotes, xINI1 is "[" and xFIM1 is "]"; for
                ' "{...}" they are "{" and "}".
                Dim xINI1 As String = "", xFIM1 As String = ""
                For i = 1 To ArqJson.Trim.Length
                    If Mid(ArqJson, i, 1) <> """" Then
                        xINI1 = Mid(ArqJson, i, 1) : Exit For
                    End If
                Next
                For i = ArqJson.Trim.Length To 1 Step -1
                    If Mid(ArqJson, i, 1) <> """" Then
                        xFIM1 = Mid(ArqJson, i, 1) : Exit For
                    End If
                Next
                ' Drops the first and last character, which are expected to be the outer quotes
                ' put back above, so "{...}" in quotes becomes {...}. The text therefore has to
                ' carry those quotes here, or its own first and last JSON characters would be cut
                ' off.
                ArqJson = Mid(ArqJson, 2, (ArqJson.Length) - 2)
                ' An array is read as a list of orders, and only its first order is imported.
                If xINI1 = "[" And xFIM1 = "]" Then
                    Dim xArquivoIntegra As List(Of UaiRango.Pedido) = JsonConvert.DeserializeObject(Of List(Of UaiRango.Pedido))(ArqJson)
                    If xArquivoIntegra.Count > 0 Then XPedido = xArquivoIntegra(0)
                Else
                    ' Replacing "endereco":false with null lets the field deserialize as empty
                    ' where the JSON holds false instead of an address object. The polled detail
                    ' responses below get the same replacement.
                    If ArqJson.IndexOf("""endereco"":false") <> 0 Then ArqJson = ArqJson.Replace("""endereco"":false", """endereco"":null")
                    XPedido = JsonConvert.DeserializeObject(Of Integracao.UaiRango.Pedido)(ArqJson)
                End If
                ' A JSON null ends the call without touching either grid.
                If XPedido Is Nothing Then Exit Function
                Dim CodPedido As String = XPedido.cod_pedido
                Dim XBalcao As New Entrega
                Dim MovEntra As New List(Of MovEntra)
                Dim XCliente As New Clientes
                ' The three new objects are handed to RetornaEntregaUaiRango, and afterwards they
                ' are used as the delivery, its items and the client for the insert.
                UaiRangoPedidos.RetornaEntregaUaiRango(XPedido, XBalcao, MovEntra, XCliente)
                Dim LSeq As Long = 0
                ' Manual import inserts directly: there is no approval dialog, no sound, no
                ' integration record and no confirmation sent to the service. Its fourth argument
                ' is True, where both polled inserts pass False; the remaining flags match theirs.
                ' LSeq starts at 0, and the code reads a value above zero afterwards as a
                ' successful insert.
                Dim XInsereEntrega As Long = XBalcao.InsereEntrega(XBalcao, LSeq, MovEntra, True, False, False, False, False, Nothing, False, False, False, False, True, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                ' A failed manual insert adds no row and logs nothing to the request grid.
                If LSeq > 0 Then
                    ' The row marks the order as manual by putting "Integração Manual -" and its
                    ' code in the thirteenth column. The boolean column is True only when
                    ' RETIRARBALCAO is "S".
                    DataGridView1.Rows.Add(False, "UaiRango",
                             "Integrada", XInsereEntrega,
                             "OK", " ", " ",
                             "OK", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                            XPedido.cod_pedido, " ", "Integração Manual - " & XPedido.cod_pedido, IIf(XBalcao.RETIRARBALCAO = "S", True, False), "E")
                    ' Making the new last row current is what lets ExibeEntrega and any use of
                    ' CurrentRow act on this order rather than on whichever row the operator had
                    ' selected.
                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0)
                    ' Refresh repaints the form so the new row is visible before ExibeEntrega runs
                    ' on it.
                    Refresh() : ExibeEntrega(DataGridView1.CurrentRow.Index)
                End If
            ElseIf VTokenUaiRango.Length > 0 And (VTokenEstabelecimentoUaiRango.Trim.Length > 0 Or VTokenEstabelecimento1UaiRango.Trim.Length > 0) Then
                ' Status, login and linking run only while the first store has no linked id. Once
                ' linked, EstabelecimentoVinculado and XUaiRangoLogin keep their values on the
                ' form, and later calls go straight to fetching orders with the stored token.
                ' A missing EstabelecimentoVinculado also runs status, login and linking again.
                If EstabelecimentoVinculado Is Nothing OrElse mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length = 0 Then
                    ' TLS 1.2 is set on the process-wide ServicePointManager before the first
                    ' HTTPS request to the service is made.
                    Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                    ' The status endpoint is queried without credentials. Login is attempted only
                    ' if it answers with a code from 200 to 205 and a body whose active flag mBool
                    ' reads as true.
                    Dim XClientStatus = New RestClient("https://www.uairango.com/api2/status")
                    Dim XRequestStatus = New RestRequest(Method.GET)
                    Dim xResponse1 As IRestResponse = XClientStatus.Execute(XRequestStatus)
                    ' StatusCode is compared as a number, so 200 through 205 all pass. A 204 with
                    ' an empty body deserializes to Nothing, and the Nothing check below then
                    ' skips login without logging anything.
                    If xResponse1.StatusCode >= 200 And xResponse1.StatusCode <= 205 Then
                        Dim XUaiRangoStatus = JsonConvert.DeserializeObject(Of UaiRango.StatusServico)(xResponse1.Content)
                        If Not XUaiRangoStatus Is Nothing Then
                            ' An inactive service adds no row to either grid. The order fetch
                            ' below is then skipped in this pass, because the store is still
                            ' unlinked.
                            If mBool(XUaiRangoStatus.active) Then
                                Dim XClientLogin = New RestClient("https://www.uairango.com/api2/login")
                                Dim XRequestLogin = New RestRequest(Method.POST)
                                XRequestLogin.AddHeader("Content-Type", "application/json")
                                ' The login body is the serialized TokenLogin, with only its token
                                ' set to the configured UaiRango token, sent as the JSON request
                                ' body.
                                Dim TEnviaLogin As New UaiRango.TokenLogin
                                TEnviaLogin.token = VTokenUaiRango
                                XRequestLogin.AddParameter("undefined", JsonConvert.SerializeObject(TEnviaLogin), ParameterType.RequestBody)
                                Dim xResponseLogin As IRestResponse = XClientLogin.Execute(XRequestLogin)
                                If xResponseLogin.StatusCode >= 200 And xResponseLogin.StatusCode <= 205 Then
                                    ' XUaiRangoLogin is a form field, so its token is the bearer
                                    ' credential for every later request in this and subsequent
                                    ' calls, including all requests made for the second store.
                                    XUaiRangoLogin = JsonConvert.DeserializeObject(Of UaiRango.Login)(xResponseLogin.Content)
                                    If Not XUaiRangoLogin Is Nothing Then
                                        If mBool(XUaiRangoLogin.success) Then
                                            If mCstr(XUaiRangoLogin.token).Trim.Length > 0 Then
                                                If EstabelecimentoVinculado Is Nothing OrElse mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length = 0 Then
                                                    ' Linking puts the first store's token in the path
                                                    ' and sends the login token as bearer.
                                                    Dim XClientVincula = New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" & VTokenEstabelecimentoUaiRango.Trim)
                                                    Dim XRequestVincula = New RestRequest(Method.POST)
                                                    XRequestVincula.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                                                    Dim xResponseVincula As IRestResponse = XClientVincula.Execute(XRequestVincula)
                                                    ' Only 200 and 201 count as a successful link here.
                                                    ' On success, the stored id is the configured
                                                    ' VIdEstabelecimentoUaiRango, not a value from the
                                                    ' response, and a non-empty id is what later calls
                                                    ' treat as already linked. If that configured id is
                                                    ' blank, the store stays unlinked, and the next call
                                                    ' repeats status, login and link.
                                                    If xResponseVincula.StatusCode = Net.HttpStatusCode.OK Or xResponseVincula.StatusCode = Net.HttpStatusCode.Created Then
                                                        EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(xResponseVincula.Content)
                                                        If Not EstabelecimentoVinculado Is Nothing Then
                                                            If mBool(EstabelecimentoVinculado.success) Then
                                                                EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango
                                                            End If
                                                        End If
                                                    ElseIf xResponseVincula.StatusCode = Net.HttpStatusCode.BadRequest Or xResponseVincula.StatusCode = 429 Then
                                                        ' A 400 or 429 response is still treated as linked
                                                        ' when success is false and the message, trimmed and
                                                        ' upper-cased, is exactly one of the two texts
                                                        ' tested below: token already registered, or call
                                                        ' limit reached. Any other message leaves the id
                                                        ' empty, so linking is retried on the next call.
                                                        EstabelecimentoVinculado = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(xResponseVincula.Content)
                                                        If Not EstabelecimentoVinculado Is Nothing Then
                                                            If mBool(EstabelecimentoVinculado.success) = False And (mCstr(EstabelecimentoVinculado.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA." Or mCstr(EstabelecimentoVinculado.message).Trim.ToUpper = "LIMITE DE CHAMADAS ALCANÇADO.") Then
                                                                EstabelecimentoVinculado.id_estabelecimento = VIdEstabelecimentoUaiRango
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A login answer outside 200 to 205 is logged in red with its
                                    ' status code and description. The fetch below is then skipped
                                    ' in this pass, because no link was made.
                                    DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, xResponseLogin.StatusCode.ToString & " - " & xResponseLogin.StatusDescription)
                                    ' The three red cells are reached through CurrentRow, so the
                                    ' new row has to be made current before they are coloured.
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                    Refresh()
                                End If
                            End If
                        End If
                    Else
                        ' A failed status request is logged in red the same way, and login,
                        ' linking and fetching are all skipped in this pass.
                        DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, xResponse1.StatusCode.ToString & " - " & xResponse1.StatusDescription)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Refresh()
                    End If
                End If
                ' Fetching needs both a linked first store and a non-empty login token. When
                ' either is missing, the pass moves straight on to the second store.
                If EstabelecimentoVinculado IsNot Nothing AndAlso mCstr(EstabelecimentoVinculado.id_estabelecimento).Trim.Length > 0 And mCstr(XUaiRangoLogin.token).Trim.Length > 0 Then
                    ' Lists the store's orders with the configured store id in the path. The extra
                    ' "status: 0" header is sent exactly as given.
                    Dim XClientPedido = New RestClient("https://www.uairango.com/api2/auth/pedidos/" & VIdEstabelecimentoUaiRango.Trim)
                    Dim XRequestPedido = New RestRequest(Method.GET)
                    XRequestPedido.AddHeader("Content-Type", "application/json")
                    XRequestPedido.AddHeader("Authorization", "Bearer " & mCstr(XUaiRangoLogin.token).Trim)
                    XRequestPedido.AddHeader("status", "0")
                    ' RestSharp's Execute reports a network failure in the response instead of
                    ' throwing, with a status code of 0, which falls into the failure branch
                    ' below.
                    Dim xResponsePedido As IRestResponse = XClientPedido.Execute(XRequestPedido)
                    If xResponsePedido.StatusCode >= 200 And xResponsePedido.StatusCode <= 205 Then
                        ' Each header object carries only the order code and status. The full
                        ' order comes from the detail request made per order below.
                        Dim XUaiRangoPedidos As List(Of UaiRango.PedidoCabecalho) = JsonConvert.DeserializeObject(Of List(Of UaiRango.PedidoCabecalho))(xResponsePedido.Content)
                        If Not XUaiRangoPedidos Is Nothing AndAlso XUaiRangoPedidos.Count > 0 Then
                            ' The whole list response is logged, so the request grid shows the raw
                            ' reply for every poll that returned orders.
                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "OK - Pedido(s) Retornado(s) - " & xResponsePedido.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0) : Refresh()
                            ' For each listed order, the status picks one of two paths: import it
                            ' when it is new, or cancel an earlier import. Orders with any other
                            ' status are skipped.
                            For Each XPedido In XUaiRangoPedidos
                                ' The first store imports only orders whose status, read through
                                ' mCstr and upper-cased, is PENDENTE.
                                Dim XEntra As Boolean = mCstr(XPedido.status.status).ToUpper = "PENDENTE"
                                ' PedidoJaProcessado with app code "R" is checked before any
                                ' detail request, so an order it reports is neither fetched nor
                                ' imported again.
                                If XEntra And PedidoJaProcessado(mCstr(XPedido.cod_pedido).Trim, "R", "", Nothing) = False Then
                                    ' The detail request uses the same bearer token, with the
                                    ' order code in the path.
                                    Dim XClientDetPedido = New RestClient("https://www.uairango.com/api2/auth/pedido/" & mCstr(XPedido.cod_pedido).Trim)
                                    Dim XRequestDetPedido = New RestRequest(Method.GET)
                                    XRequestDetPedido.AddHeader("Content-Type", "application/json")
                                    XRequestDetPedido.AddHeader("Authorization", "Bearer " & mCstr(XUaiRangoLogin.token).Trim)
                                    Dim xResponseDetPedido As IRestResponse = XClientDetPedido.Execute(XRequestDetPedido)
                                    If xResponseDetPedido.StatusCode >= 200 And xResponseDetPedido.StatusCode <= 205 Then
                                        ' Raw detail responses are kept in a UaiRango folder
                                        ' beside the executable, which is created on first use.
                                        If Not Directory.Exists(Application.StartupPath & "\UaiRango") Then Directory.CreateDirectory(Application.StartupPath & "\UaiRango")
                                        If Directory.Exists(Application.StartupPath & "\UaiRango") Then
                                            ' Append mode keeps every fetch of the same order in
                                            ' one Ped<code>.Json file.
                                            Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\UaiRango\" & "Ped" & mCstr(XPedido.cod_pedido).Trim & ".Json", True)
                                                Dim str3 As String
                                                ' Serializing the response text as a JSON string
                                                ' escapes its quotes and line breaks, so one whole
                                                ' response always fits on a single line of the file.
                                                ' That is what lets the manual branch take the first
                                                ' line as one complete order.
                                                str3 = JsonConvert.SerializeObject(xResponseDetPedido.Content)
                                                writer.WriteLine(str3)
                                                writer.Close()
                                            End Using
                                        End If
                                        ' ArqJson now holds the raw detail body for the endereco
                                        ' replacement and the deserialization that follow.
                                        ArqJson = xResponseDetPedido.Content
                                        If ArqJson.IndexOf("""endereco"":false") <> 0 Then ArqJson = ArqJson.Replace("""endereco"":false", """endereco"":null")
                                        ' A body that deserializes to Nothing skips the order
                                        ' without a grid row, and no integration record is written
                                        ' for it.
                                        Dim XPedidoDetalhado = JsonConvert.DeserializeObject(Of UaiRango.Pedido)(ArqJson)
                                        If Not XPedidoDetalhado Is Nothing Then
                                            ' The service total is moved into valor, and
                                            ' valor_total is rebuilt as valor plus taxa_entrega
                                            ' minus desconto, each passed through
                                            ' RetornaValorFormatado and mCdec. If these read
                                            ' valor_total as 40, taxa_entrega as 6 and desconto as
                                            ' 4, valor becomes 40 and valor_total becomes 42.
                                            XPedidoDetalhado.valor = mCdec(RetornaValorFormatado(XPedidoDetalhado.valor_total, False))
                                            XPedidoDetalhado.valor_total = (mCdec(RetornaValorFormatado(XPedidoDetalhado.valor, False)) + mCdec(RetornaValorFormatado(XPedidoDetalhado.taxa_entrega, False))) - mCdec(RetornaValorFormatado(XPedidoDetalhado.desconto, False))
                                            Dim XBalcao As New Entrega
                                            Dim MovEntra As New List(Of MovEntra)
                                            Dim XCliente As New Clientes
                                            ' Mapping runs after the recalculation, so the mapper
                                            ' receives the adjusted totals.
                                            UaiRangoPedidos.RetornaEntregaUaiRango(XPedidoDetalhado, XBalcao, MovEntra, XCliente)
                                            Dim LSeq As Long = 0 : Dim XInsereEntrega As Long = 0
                                            ' The sino.wav file beside the executable loops in the
                                            ' background while the order waits for a decision. If
                                            ' the file is absent, the step is skipped and nothing
                                            ' else changes.
                                            If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                                My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                            End If
                                            ' Starts at 0, which is not DialogResult.OK, so only
                                            ' an OK from the dialog or automatic approval leads to
                                            ' insertion.
                                            Dim XRetFrm As Integer = 0
                                            If AprovacaoAutomaticaIntegracao = True Then
                                                ' Automatic approval follows the same path as an
                                                ' operator pressing OK.
                                                XRetFrm = DialogResult.OK
                                            Else
                                                ' The dialog receives the mapped delivery, items,
                                                ' client and detailed order. ShowDialog blocks this
                                                ' loop, so the remaining orders in the list wait
                                                ' until the operator closes it.
                                                Dim FrmVenda As New FrmExibePedido
                                                FrmVenda.Text = "Pedido UaiRango" : FrmVenda.XEntrega = XBalcao : FrmVenda.TMoventra = MovEntra : FrmVenda.XCliente = XCliente : FrmVenda.PedidoUaiRango = XPedidoDetalhado
                                                ' For these two store codes, the dialog opens
                                                ' minimized and without an owner. It is still modal
                                                ' and still blocks the loop.
                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                    FrmVenda.WindowState = FormWindowState.Minimized
                                                    XRetFrm = FrmVenda.ShowDialog()
                                                Else
                                                    ' Other stores get the dialog owned by this form,
                                                    ' which keeps it above the main window.
                                                    XRetFrm = FrmVenda.ShowDialog(Me)
                                                End If
                                                ' Dispose is needed because a form shown with
                                                ' ShowDialog is only hidden when it closes.
                                                FrmVenda.Dispose()
                                            End If
                                            ' Stops the bell on every outcome, including automatic
                                            ' approval, where it stops right after starting.
                                            My.Computer.Audio.Stop()
                                            If XRetFrm = DialogResult.OK Then
                                                ' The approved order is reserialized, so the JSON
                                                ' kept in the grid row and in the integration record
                                                ' holds the recalculated totals rather than the raw
                                                ' response.
                                                ArqJson = JsonConvert.SerializeObject(XPedidoDetalhado)
                                                ' Polled inserts pass False as the fourth argument,
                                                ' unlike the manual branch. As there, LSeq above
                                                ' zero counts as success.
                                                XInsereEntrega = XBalcao.InsereEntrega(XBalcao, LSeq, MovEntra, False, False, False, False, False, Nothing, False, False, False, False, True, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                If LSeq > 0 Then
                                                    ' The new id is copied into the delivery and into
                                                    ' every item before the grid display, the
                                                    ' integration record and the optional API insert use
                                                    ' them.
                                                    XBalcao.IDENTREGA = XInsereEntrega
                                                    For Each TMovEntra In MovEntra
                                                        TMovEntra.id_entrega = XInsereEntrega
                                                    Next
                                                    ' The row carries "Token" to mark the first store,
                                                    ' and the reserialized order JSON as its last
                                                    ' column.
                                                    DataGridView1.Rows.Add(False, "UaiRango",
                                         "Integrada", XInsereEntrega,
                                         "OK", "Token", " ",
                                         "OK", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                         XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, IIf(XBalcao.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                    ' As in the manual branch, the new row is made
                                                    ' current and repainted before ExibeEntrega shows
                                                    ' it.
                                                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                    'Grava Dados de Integração
                                                    Dim XiFood As New IFood
                                                    ' This record, with Situacao "T" and AppDelivery
                                                    ' "R", is the local trace of an imported order. The
                                                    ' cancellation path below looks up a record by order
                                                    ' code and app "R" through RetornaIFood.
                                                    XiFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XiFood.Motivo = "" : XiFood.NumEntrega = LSeq : XiFood.PastaLeitura = ""
                                                    XiFood.Situacao = "T" : XiFood.IdEntrega = mCint(XInsereEntrega, 0) : XiFood.AppDelivery = "R" : XiFood.Code = XPedido.cod_pedido.Trim
                                                    XiFood.IdDelivery = XPedido.cod_pedido.Trim : XiFood.NomeToken = "Token" : XiFood.TipoLcto = "E" : XiFood.JSon = ArqJson : XiFood.InsereIFood(XiFood)
                                                    ' Only store code 2204 also sends the delivery
                                                    ' through InsereEntregaAPI, and only after the local
                                                    ' insert and the id updates above.
                                                    If VCodLoja = 2204 Then XBalcao.InsereEntregaAPI(LSeq, XBalcao, MovEntra, False, False, False, True, False, False, False, False)
                                                    ' The service is told the order is confirmed only
                                                    ' after the local insert succeeded. A failed insert
                                                    ' or a rejection never reaches this call.
                                                    Dim XAltStaPedido = New RestClient("https://www.uairango.com/api2/auth/pedido/confirma/" & XPedido.cod_pedido.Trim)
                                                    Dim XRequestAltStaPedido = New RestRequest(Method.POST)
                                                    XRequestAltStaPedido.AddHeader("Content-Type", "application/json")
                                                    XRequestAltStaPedido.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                                                    Dim xResponseAltStaPedido As IRestResponse = XAltStaPedido.Execute(XRequestAltStaPedido)
                                                    ' Only 200 counts as confirmed. Any other answer
                                                    ' adds an uncoloured row to the request grid, while
                                                    ' the local delivery and its record stay in place.
                                                    If xResponseAltStaPedido.StatusCode = Net.HttpStatusCode.OK Then
                                                    Else
                                                        DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "Pedido " & XPedido.cod_pedido.Trim & ": " & xResponseAltStaPedido.StatusCode.ToString & " - " & xResponseAltStaPedido.StatusDescription)
                                                    End If
                                                Else
                                                    ' A failed insert leaves a red "Não Integrada" row,
                                                    ' but writes no integration record and sends no
                                                    ' confirmation.
                                                    DataGridView1.Rows.Add(False, "UaiRango",
                                             "Não Integrada", XInsereEntrega,
                                             "Falha", " ", " ",
                                             "Falha", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                            XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, False, " ")
                                                    ' Colours the whole row red through
                                                    ' DefaultCellStyle, with RowCount - 1 as the index
                                                    ' of the row just added.
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                End If
                                            Else
                                                ' A rejected order gets a grid row and an "R" record
                                                ' with AppDelivery "R". CancelarEntrega then works
                                                ' on the current row, so the new row must be made
                                                ' current before it is called.
                                                DataGridView1.Rows.Add(False, "UaiRango",
                                               "Rejeitada", XInsereEntrega,
                                               "OK", "Token", " ",
                                               "OK", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                               XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                'Grava Dados de Integração
                                                Dim XiFood As New IFood
                                                XiFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XiFood.Motivo = "" : XiFood.NumEntrega = LSeq : XiFood.PastaLeitura = ""
                                                ' The rejection record has Situacao "R" and TipoLcto
                                                ' blank. XInsereEntrega and LSeq are still 0 at this
                                                ' point, so IdEntrega and NumEntrega are stored as
                                                ' 0.
                                                XiFood.Situacao = "R" : XiFood.IdEntrega = mCint(XInsereEntrega, 0) : XiFood.AppDelivery = "R" : XiFood.IdDelivery = XPedido.cod_pedido.Trim : XiFood.TipoLcto = " " : XiFood.InsereIFood(XiFood)
                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "UaiRango", False, False, "")
                                            End If
                                        End If
                                    End If
                                ElseIf XPedido.status.status.ToUpper = "CANCELADO" And PedidoJaCancelado(XPedido.cod_pedido.Trim, "R") = False Then
                                    ' A cancelled order is handled only when PedidoJaCancelado
                                    ' reports no earlier cancellation with app "R". The local
                                    ' delivery is then reached through the integration record
                                    ' found by order code.
                                    Dim XIFood As New IFood : XIFood = XIFood.RetornaIFood("", XPedido.cod_pedido, "R", "", "")
                                    If Not XIFood Is Nothing Then
                                        ' Records with no delivery id, such as rejections stored
                                        ' with 0, and records already marked "C" are left alone.
                                        If mCint(XIFood.IdEntrega, 0) > 0 And XIFood.Situacao <> "C" Then
                                            ' RetornaEntrega loads the delivery by the id stored
                                            ' in the integration record.
                                            Dim XEntrega As New Entrega : XEntrega = XEntrega.RetornaEntrega(XIFood.IdEntrega, 0, Nothing, "")
                                            If Not XEntrega Is Nothing Then
                                                ' The delivery's NUMERO has to be positive before
                                                ' CancelaEntrega is called with it.
                                                If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                    Dim LSeq As Long = 0
                                                    ' Only a True result marks the record "C" with the
                                                    ' platform-cancel reason and adds the red row. A
                                                    ' False result changes neither the record nor the
                                                    ' grid.
                                                    If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, LSeq, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False) = True Then
                                                        XIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XIFood.Motivo = "Cancelado Pela Plataforma" : XIFood.Situacao = "C" : XIFood.AppDelivery = "R" : XIFood.CancelarIFood(XIFood)
                                                        ' The row shows "0" as its id, and the delivery's
                                                        ' NUMERO in the column that holds LSeq on import
                                                        ' rows.
                                                        DataGridView1.Rows.Add(False, "UaiRango",
                                               "Cancelada", "0",
                                               "Cancelada Entrega", " ", " ",
                                               "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                               XPedido.cod_pedido, " ", XPedido.cod_pedido, False, " ")
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                        DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            ' An empty or null list is logged, uncoloured, with the raw body the
                            ' service returned.
                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "OK - Nenhum Pedido Retornado. " & xResponsePedido.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Refresh()
                        End If
                    Else
                        ' A failed list request is logged with code and description, without the
                        ' red colouring used for failed status and login rows.
                        DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, xResponsePedido.StatusCode.ToString & " - " & xResponsePedido.StatusDescription)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                End If
                ' The second store is linked only if its id is configured and it is not linked
                ' yet. It has no login of its own: the bearer is the token in XUaiRangoLogin,
                ' obtained by the first store's login in this or an earlier call.
                If VIdEstabelecimento1UaiRango.Trim.Length > 0 And (EstabelecimentoVinculado1 Is Nothing OrElse mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length = 0) Then
                    Dim XClientVincula = New RestClient("https://www.uairango.com/api2/auth/estabelecimento/vincular/" & VTokenEstabelecimento1UaiRango.Trim)
                    Dim XRequestVincula = New RestRequest(Method.POST)
                    XRequestVincula.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                    Dim xResponseVincula As IRestResponse = XClientVincula.Execute(XRequestVincula)
                    ' Link rules match the first store's: 200 or 201 with success, or 400 or 429
                    ' with one of the two accepted messages. Either case stores
                    ' VIdEstabelecimento1UaiRango as the linked id.
                    If xResponseVincula.StatusCode = Net.HttpStatusCode.OK Or xResponseVincula.StatusCode = Net.HttpStatusCode.Created Then
                        EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(xResponseVincula.Content)
                        If Not EstabelecimentoVinculado1 Is Nothing Then
                            If EstabelecimentoVinculado1.success Then
                                EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango
                            End If
                        End If
                    ElseIf xResponseVincula.StatusCode = Net.HttpStatusCode.BadRequest Or xResponseVincula.StatusCode = 429 Then
                        EstabelecimentoVinculado1 = JsonConvert.DeserializeObject(Of UaiRango.VinculaEstabelecimento)(xResponseVincula.Content)
                        If Not EstabelecimentoVinculado1 Is Nothing Then
                            If EstabelecimentoVinculado1.success = False And (mCstr(EstabelecimentoVinculado1.message).Trim.ToUpper = "TOKEN JÁ CADASTRADA." Or mCstr(EstabelecimentoVinculado1.message).Trim.ToUpper = "LIMITE DE CHAMADAS ALCANÇADO.") Then
                                EstabelecimentoVinculado1.id_estabelecimento = VIdEstabelecimento1UaiRango
                            End If
                        End If
                    End If
                End If
                ' Fetching for the second store depends only on its link being set; the bearer
                ' token again comes from XUaiRangoLogin.
                If EstabelecimentoVinculado1 IsNot Nothing AndAlso mCstr(EstabelecimentoVinculado1.id_estabelecimento).Trim.Length > 0 Then
                    ' The list path uses the second store's configured id, with the same "status:
                    ' 0" header.
                    Dim XClientPedido = New RestClient("https://www.uairango.com/api2/auth/pedidos/" & VIdEstabelecimento1UaiRango.Trim)
                    Dim XRequestPedido = New RestRequest(Method.GET)
                    XRequestPedido.AddHeader("Content-Type", "application/json")
                    XRequestPedido.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                    XRequestPedido.AddHeader("status", "0")
                    Dim xResponsePedido As IRestResponse = XClientPedido.Execute(XRequestPedido)
                    ' This list accepts only 200 or 201, a narrower set than the 200 to 205 range
                    ' used for the first store's list.
                    If xResponsePedido.StatusCode = Net.HttpStatusCode.OK Or xResponsePedido.StatusCode = Net.HttpStatusCode.Created Then
                        Dim XUaiRangoPedidos As List(Of UaiRango.PedidoCabecalho) = JsonConvert.DeserializeObject(Of List(Of UaiRango.PedidoCabecalho))(xResponsePedido.Content)
                        If Not XUaiRangoPedidos Is Nothing AndAlso XUaiRangoPedidos.Count > 0 Then
                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "OK - Pedido(s) Retornado(s) - " & xResponsePedido.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Refresh()
                            For Each XPedido In XUaiRangoPedidos
                                ' The second store also imports orders that are already
                                ' CONFIRMADO, not only PENDENTE. The PedidoJaProcessado check
                                ' applies to both statuses.
                                Dim XEntra As Boolean = mCstr(XPedido.status.status).ToUpper = "PENDENTE" Or mCstr(XPedido.status.status).ToUpper = "CONFIRMADO"
                                If XEntra And PedidoJaProcessado(mCstr(XPedido.cod_pedido).Trim, "R", "", Nothing) = False Then
                                    Dim XClientDetPedido = New RestClient("https://www.uairango.com/api2/auth/pedido/" & XPedido.cod_pedido.Trim)
                                    Dim XRequestDetPedido = New RestRequest(Method.GET)
                                    XRequestDetPedido.AddHeader("Content-Type", "application/json")
                                    XRequestDetPedido.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                                    Dim xResponseDetPedido As IRestResponse = XClientDetPedido.Execute(XRequestDetPedido)
                                    If xResponseDetPedido.StatusCode >= 200 And xResponseDetPedido.StatusCode <= 205 Then
                                        If Not Directory.Exists(Application.StartupPath & "\UaiRango") Then Directory.CreateDirectory(Application.StartupPath & "\UaiRango")
                                        If Directory.Exists(Application.StartupPath & "\UaiRango") Then
                                            ' Detail files for both stores share one folder and
                                            ' are named only by order code.
                                            Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\UaiRango\" & "Ped" & XPedido.cod_pedido.Trim & ".Json", True)
                                                Dim str3 As String
                                                str3 = JsonConvert.SerializeObject(xResponseDetPedido.Content)
                                                writer.WriteLine(str3)
                                                writer.Close()
                                            End Using
                                        End If
                                        ArqJson = xResponseDetPedido.Content
                                        If ArqJson.IndexOf("""endereco"":false") <> 0 Then ArqJson = ArqJson.Replace("""endereco"":false", """endereco"":null")
                                        Dim XPedidoDetalhado = JsonConvert.DeserializeObject(Of UaiRango.Pedido)(ArqJson)
                                        If Not XPedidoDetalhado Is Nothing Then
                                            ' Mapping, bell, automatic approval and dialog follow
                                            ' the same steps as for the first store.
                                            Dim XBalcao As New Entrega
                                            Dim MovEntra As New List(Of MovEntra)
                                            Dim XCliente As New Clientes
                                            UaiRangoPedidos.RetornaEntregaUaiRango(XPedidoDetalhado, XBalcao, MovEntra, XCliente)
                                            Dim LSeq As Long = 0 : Dim XInsereEntrega As Long = 0
                                            If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                                My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                            End If
                                            Dim XRetFrm As Integer = 0
                                            If AprovacaoAutomaticaIntegracao = True Then
                                                XRetFrm = DialogResult.OK
                                            Else
                                                Dim FrmVenda As New FrmExibePedido
                                                FrmVenda.Text = "Pedido UaiRango" : FrmVenda.XEntrega = XBalcao : FrmVenda.TMoventra = MovEntra : FrmVenda.XCliente = XCliente : FrmVenda.PedidoUaiRango = XPedidoDetalhado
                                                ' The same two store codes open the dialog minimized
                                                ' and without an owner here too.
                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                    FrmVenda.WindowState = FormWindowState.Minimized
                                                    XRetFrm = FrmVenda.ShowDialog()
                                                Else
                                                    XRetFrm = FrmVenda.ShowDialog(Me)
                                                End If
                                                FrmVenda.Dispose()
                                            End If
                                            My.Computer.Audio.Stop()
                                            If XRetFrm = DialogResult.OK Then
                                                ' Same insert flags as the first store's polled
                                                ' insert, with LSeq above zero read as success.
                                                XInsereEntrega = XBalcao.InsereEntrega(XBalcao, LSeq, MovEntra, False, False, False, False, False, Nothing, False, False, False, False, True, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                                If LSeq > 0 Then
                                                    XBalcao.IDENTREGA = XInsereEntrega
                                                    For Each TMovEntra In MovEntra
                                                        TMovEntra.id_entrega = XInsereEntrega
                                                    Next
                                                    ' The row is tagged "Token1", has its boolean column
                                                    ' fixed to False, and carries no order JSON column.
                                                    DataGridView1.Rows.Add(False, "UaiRango",
                                                    "Integrada", XInsereEntrega,
                                                     "OK", "Token1", " ",
                                                    "OK", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                    XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, False, "E")
                                                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                    'Grava Dados de Integração
                                                    Dim XiFood As New IFood
                                                    XiFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XiFood.Motivo = "" : XiFood.NumEntrega = LSeq : XiFood.PastaLeitura = ""
                                                    XiFood.Situacao = "T" : XiFood.IdEntrega = mCint(XInsereEntrega, 0) : XiFood.AppDelivery = "R" : XiFood.Code = XPedido.cod_pedido.Trim
                                                    ' The record is tagged "Token1" and, unlike the
                                                    ' first store's, has no JSon set.
                                                    XiFood.IdDelivery = XPedido.cod_pedido.Trim : XiFood.NomeToken = "Token1" : XiFood.TipoLcto = "E"
                                                    XiFood.InsereIFood(XiFood)
                                                    ' Store code 2204 gets the same extra API insert as
                                                    ' for the first store.
                                                    If VCodLoja = 2204 Then XBalcao.InsereEntregaAPI(LSeq, XBalcao, MovEntra, False, False, False, True, False, False, False, False)
                                                    ' As for the first store, confirmation is sent only
                                                    ' after a successful insert, and a non-200 answer is
                                                    ' logged uncoloured.
                                                    Dim XAltStaPedido = New RestClient("https://www.uairango.com/api2/auth/pedido/confirma/" & XPedido.cod_pedido.Trim)
                                                    Dim XRequestAltStaPedido = New RestRequest(Method.POST)
                                                    XRequestAltStaPedido.AddHeader("Content-Type", "application/json")
                                                    XRequestAltStaPedido.AddHeader("Authorization", "Bearer " & XUaiRangoLogin.token.Trim)
                                                    Dim xResponseAltStaPedido As IRestResponse = XAltStaPedido.Execute(XRequestAltStaPedido)
                                                    If xResponseAltStaPedido.StatusCode = Net.HttpStatusCode.OK Then
                                                    Else
                                                        DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "Pedido " & XPedido.cod_pedido.Trim & ": " & xResponseAltStaPedido.StatusCode.ToString & " - " & xResponseAltStaPedido.StatusDescription)
                                                    End If
                                                Else
                                                    DataGridView1.Rows.Add(False, "UaiRango",
                                                        "Não Integrada", XInsereEntrega,
                                                        "Falha", " ", " ",
                                                        "Falha", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                    XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                    DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                End If
                                            Else
                                                ' Rejection for the second store follows the same
                                                ' steps: a red "Rejeitada" row tagged "Token1", an
                                                ' "R" record with zero ids, then CancelarEntrega on
                                                ' the new current row.
                                                DataGridView1.Rows.Add(False, "UaiRango",
                                                        "Rejeitada", XInsereEntrega,
                                                        "OK", "Token1", " ",
                                                        "OK", LSeq, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                                        XPedido.cod_pedido.Trim, " ", XPedido.cod_pedido, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                'Grava Dados de Integração
                                                Dim XiFood As New IFood
                                                XiFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XiFood.Motivo = "" : XiFood.NumEntrega = LSeq : XiFood.PastaLeitura = ""
                                                XiFood.Situacao = "R" : XiFood.IdEntrega = mCint(XInsereEntrega, 0) : XiFood.AppDelivery = "R" : XiFood.IdDelivery = XPedido.cod_pedido.Trim : XiFood.TipoLcto = " " : XiFood.InsereIFood(XiFood)
                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "UaiRango", False, False, "")
                                            End If
                                        End If
                                    End If
                                ElseIf mCstr(XPedido.status.status).ToUpper = "CANCELADO" And PedidoJaCancelado(XPedido.cod_pedido.Trim, "R") = False Then
                                    ' Cancellation handling matches the first store's: lookup by
                                    ' order code with app "R", then CancelaEntrega on a positive
                                    ' NUMERO.
                                    Dim XIFood As New IFood : XIFood = XIFood.RetornaIFood("", XPedido.cod_pedido, "R", "", "")
                                    If Not XIFood Is Nothing Then
                                        If mCint(XIFood.IdEntrega, 0) > 0 And XIFood.Situacao <> "C" Then
                                            Dim XEntrega As New Entrega : XEntrega = XEntrega.RetornaEntrega(XIFood.IdEntrega, 0, Nothing, "")
                                            If Not XEntrega Is Nothing Then
                                                If mCint(XEntrega.NUMERO, 0) > 0 Then
                                                    Dim LSeq As Long = 0
                                                    ' Same cancel flags as in the first store's
                                                    ' cancellation branch, and only a True result
                                                    ' updates the record and the grid.
                                                    If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, LSeq, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False) = True Then
                                                        XIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString : XIFood.Motivo = "Cancelado Pela Plataforma" : XIFood.Situacao = "C" : XIFood.AppDelivery = "R" : XIFood.CancelarIFood(XIFood)
                                                        DataGridView1.Rows.Add(False, "UaiRango",
                                               "Cancelada", "0",
                                               "Cancelada Entrega", " ", " ",
                                               "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString,
                                               XPedido.cod_pedido, " ", XPedido.cod_pedido, False, " ")
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                        DataGridView1.CurrentCell = DataGridView1.Rows.Item(DataGridView1.Rows.Count - 1).Cells(0) : Refresh()
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "OK - Nenhum Pedido Retornado. " & xResponsePedido.Content)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Refresh()
                        End If
                    Else
                        ' A failed list request for the second store is logged like the first
                        ' store's, without colouring.
                        DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, xResponsePedido.StatusCode.ToString & " - " & xResponsePedido.StatusDescription)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                End If
            Else
                ' Reached when the UaiRango token is empty or both store tokens are blank, so no
                ' request is made.
                DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - Tokens Não Cadastrado Nesta Aplicação")
                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
                Refresh()
            End If
        Catch ex As Exception
            ' Any exception, whether from a request, a deserialization, a file write or an insert,
            ' ends the whole pass with one "Falha" row holding only the message. Orders listed
            ' after the failing one are not processed in this call.
            DataGridRequisicao.Rows.Add("UaiRango", Now.ToShortDateString & " " & Now.ToLongTimeString, "Falha - " & ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows.Item(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()
        End Try
    End Function

End Class
