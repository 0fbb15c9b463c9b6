' Polls a delivery-order API for one of two accounts, ByFood or PedeAgora, chosen by the Boolean
' flags, or imports a single order from JSON text instead. On the server path it gets a bearer
' token and caches it in the form's VTokenByFood or VTokenPedeAgora field. It then downloads
' pending orders, logs a summary row in DataGridRequisicao and saves the raw response to a file.
' Each order that PedidoJaProcessado reports as new is turned into an Entrega with MovEntra items
' by RetornaEntregaByFood, shown to the operator or auto-approved, confirmed to the server, and
' stored either as a delivery or as Termin1 lines on a table card, with an IFood record. Because
' ExibeEntrega and CancelarEntrega receive DataGridView1.CurrentRow.Index, each new row is made
' current before they run.
Imports RestSharp
Imports System.Net
Imports Newtonsoft.Json
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When both flags are True, every branch below tests ByFood first, so the ByFood token,
    ''' headers, labels and insert flags are used. The function returns no value; its results are
    ''' the grid rows, database records, saved files and the cached token fields.
    ''' </summary>
    Public Function ProcuraPedidosPendentesByFood(ByVal ByFood As Boolean, ByVal PedeAgora As Boolean, Optional ByVal ArqJson As String = "")

        ' Any exception lands in the Catch at the end, which logs ex.Message and abandons the
        ' remaining orders of this poll. This covers the HTTP calls, JSON parsing, conversions and
        ' inserts.
        Try

            'Se estiver Rodando por uma Pasta de Arquivos, não faz a consulta ao Servidor da ByFood
            Dim cFuncao As New ByFood.Funcoes
            ' A non-empty ArqJson means a manual import. The order is converted and inserted
            ' without touching the server, with no PedidoJaProcessado check, confirmation or IFood
            ' record, and the function exits at the end of this block.
            If ArqJson.Length > 0 Then
                Dim PedidoByFood As New ByFood.Pedido
                ' Only the first character is checked. Text that starts with whitespace before "["
                ' goes to the single-object branch, where Json.NET cannot deserialize an array
                ' into one Pedido and throws.
                Dim SomenteUmPedido As String = Mid(ArqJson, 1, 1)
                If SomenteUmPedido = "[" Then
                    Dim tPedidosByFood = New List(Of ByFood.Pedido)
                    tPedidosByFood = JsonConvert.DeserializeObject(Of List(Of ByFood.Pedido))(ArqJson)
                    ' For an empty array, PedidoByFood keeps the blank Pedido created above, which
                    ' is not Nothing, so it still goes on to RetornaEntregaByFood. Of a longer
                    ' array only element 0 is imported.
                    If tPedidosByFood.Count > 0 Then
                        PedidoByFood = tPedidosByFood(0)
                    End If
                Else
                    ' The literal JSON null deserializes to Nothing, which the next test skips
                    ' without any message.
                    PedidoByFood = JsonConvert.DeserializeObject(Of ByFood.Pedido)(ArqJson)
                End If

                If PedidoByFood IsNot Nothing Then
                    Dim IdPedidoByFood As String = PedidoByFood.id
                    Dim XEntrega As New Entrega
                    Dim TMoventra As New List(Of MovEntra)
                    Dim XCliente As New Clientes
                    ' RetornaEntregaByFood fills the three objects passed in, so they must be
                    ' created first; XCliente is not read again in this block.
                    cFuncao.RetornaEntregaByFood(PedidoByFood, XEntrega, TMoventra, XCliente)
                    Dim IdGeradoEntrega As Long = 0
                    Dim NumGeradoEntrega As Long = 0
                    ' Here the return value goes to NumGeradoEntrega, and IdGeradoEntrega, passed
                    ' second, is the value tested next. The flag list matches the ByFood server
                    ' insert below except that the first Boolean is True.
                    NumGeradoEntrega = XEntrega.InsereEntrega(XEntrega, IdGeradoEntrega, TMoventra, True, False, False, False, False, Nothing, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                    If IdGeradoEntrega > 0 Then
                        ' The manual row has 15 cells and no JSON, while the server rows below add
                        ' ArqJson as a 16th cell. The IIf turns RETIRARBALCAO "S" into a checked
                        ' pickup cell.
                        DataGridView1.Rows.Add(False, "ByFood", "Integrada", NumGeradoEntrega, "OK", " ", " ", "OK", IdGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoByFood.id, " ", "Integração Manual", IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                        ' Selecting a cell in the last row makes it CurrentRow, whose index
                        ' ExibeEntrega receives. Refresh repaints the form because this code runs
                        ' on the UI thread without yielding.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Refresh()
                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                    End If
                End If
                Exit Function
            End If

            ' And binds tighter than Or, so this reads as (ByFood with both credentials) Or
            ' (PedeAgora with both credentials). The PedeAgora fields are trimmed before the
            ' length test and the ByFood ones are not, so blank-space ByFood credentials pass
            ' here.
            If (ByFood = True) And VByFoodUserName.Length > 0 And VByFoodPassword.Length > 0 Or (PedeAgora = True) And VPedeAgoraUserName.Trim.Length > 0 And VPedeAgoraPassWord.Trim.Length > 0 Then
                Dim tToken As New ByFood.TokenRetorno
                Dim FlTokenOk As Boolean = False
                ' A token is requested only when the cached one is empty. Otherwise the Else sets
                ' FlTokenOk and the cached token is reused until a failed order fetch clears it.
                If ByFood = True And VTokenByFood.Length = 0 Then
                    ' This sets the process-wide protocol to TLS 1.2 for every later HTTPS
                    ' connection. The orders and confirmation requests do not set it themselves
                    ' and rely on this having run earlier in the process.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim Client As New RestSharp.RestClient("https://byfood.com.br/api/oauth/token.json")
                    Dim Request As New RestSharp.RestRequest(Method.POST)
                    Dim Parametros As New ByFood.TokenEnvio
                    Parametros.username = VByFoodUserName.Trim
                    Parametros.password = VByFoodPassword.Trim
                    Parametros.grant_type = "password"
                    Dim vJson As String = JsonConvert.SerializeObject(Parametros)
                    Request.AddParameter("application/json", vJson, ParameterType.RequestBody)
                    Dim Response As IRestResponse = Client.Execute(Request)
                    ' StatusCode is an enum compared with numbers, so any code from 200 to 205
                    ' counts as success. A connection failure gives status 0 in RestSharp and
                    ' leaves FlTokenOk False, which is later reported as wrong credentials.
                    If Response.StatusCode >= 200 And Response.StatusCode <= 205 Then
                        tToken = JsonConvert.DeserializeObject(Of ByFood.TokenRetorno)(Response.Content)
                        ' An empty response body makes DeserializeObject return Nothing; reading
                        ' success then throws, and the Catch reports it.
                        If tToken.success = True Then
                            VTokenByFood = tToken.token
                            FlTokenOk = True
                        End If
                    End If
                ElseIf PedeAgora = True And VTokenPedeAgora.Length = 0 Then
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim Client As New RestSharp.RestClient("https://byfood.com.br/api/oauth/token.json")
                    Dim Request As New RestSharp.RestRequest(Method.POST)
                    Dim Parametros As New ByFood.TokenEnvio
                    Parametros.username = VPedeAgoraUserName.Trim
                    Parametros.password = VPedeAgoraPassWord.Trim
                    Parametros.grant_type = "password"
                    Dim vJson As String = JsonConvert.SerializeObject(Parametros)
                    Request.AddParameter("application/json", vJson, ParameterType.RequestBody)
                    Dim Response As IRestResponse = Client.Execute(Request)
                    If Response.StatusCode >= 200 And Response.StatusCode <= 205 Then
                        tToken = JsonConvert.DeserializeObject(Of ByFood.TokenRetorno)(Response.Content)
                        If tToken.success = True Then
                            VTokenPedeAgora = tToken.token
                            FlTokenOk = True
                        End If
                    End If
                Else
                    FlTokenOk = True
                End If


                ' FlTokenOk is False only when a token request was made and did not return
                ' success; that case leads to the credentials message near the end.
                If FlTokenOk = True Then
                    Dim Client As New RestSharp.RestClient("https://byfood.com.br/api/orders.json")
                    Dim Request As New RestSharp.RestRequest(Method.GET)
                    If ByFood = True Then
                        Request.AddHeader("Authorization", "Bearer " & VTokenByFood)
                    ElseIf PedeAgora = True Then
                        Request.AddHeader("Authorization", "Bearer " & VTokenPedeAgora)
                    End If
                    ' The orders request has no body. The Authorization header chosen above is the
                    ' only thing that tells the two accounts apart.
                    Dim Response As IRestResponse = Client.Execute(Request)
                    If Response.StatusCode >= 200 And Response.StatusCode <= 205 Then
                        ' A body of null or an empty body gives Nothing here. The Else below
                        ' replaces it with an empty list, so the processing loop runs zero times.
                        Dim TPedidosByFood As List(Of ByFood.Pedido) = JsonConvert.DeserializeObject(Of List(Of ByFood.Pedido))(Response.Content)
                        ' The summary lists each order as id and customer name. For example,
                        ' orders 10 for customer X and 11 for customer Y give "OK - 10 - X   -
                        ' 11 - Y   -   ". An order without a customer object throws here.
                        Dim NumPedidos As String = "OK - "
                        If TPedidosByFood IsNot Nothing Then
                            For Each pByFood As ByFood.Pedido In TPedidosByFood
                                NumPedidos = NumPedidos & pByFood.id & " - " & pByFood.customer.name & "   -   "
                            Next
                        Else
                            NumPedidos = NumPedidos & "Nenhum Pedido Retornado"
                            TPedidosByFood = New List(Of ByFood.Pedido)
                        End If

                        ' A non-null but empty list leaves the bare prefix. Appending the same
                        ' text as the Nothing case makes both produce exactly the string tested
                        ' next, so no file is written when there are no orders.
                        If NumPedidos = "OK - " Then
                            NumPedidos = NumPedidos & "Nenhum Pedido Retornado"
                        End If

                        'Guarda um Json de Pedido Sem Busca por Arquivo
                        If NumPedidos <> "OK - Nenhum Pedido Retornado" Then
                            ' The raw body is appended, not overwritten, to a file in a subfolder
                            ' of the program directory named after the account. The name comes
                            ' from the short date and time strings passed through
                            ' RetornaSomenteNumero. The short time has no seconds, so polls within
                            ' the same minute append to the same file.
                            If ByFood = True Then
                                If Not Directory.Exists(Application.StartupPath & "\ByFood") Then
                                    IO.Directory.CreateDirectory(Application.StartupPath & "\ByFood")
                                End If

                                If Directory.Exists(Application.StartupPath & "\ByFood") Then
                                    Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\ByFood\Ped" & RetornaSomenteNumero(Now.ToShortDateString) & "_" & RetornaSomenteNumero(Now.ToShortTimeString) & ".Json", True)
                                        sw.WriteLine(Response.Content)
                                        sw.Close()
                                    End Using
                                End If
                            ElseIf PedeAgora = True Then
                                If Not Directory.Exists(Application.StartupPath & "\PedeAgora") Then
                                    IO.Directory.CreateDirectory(Application.StartupPath & "\PedeAgora")
                                End If

                                If Directory.Exists(Application.StartupPath & "\PedeAgora") Then
                                    Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\PedeAgora\Ped" & RetornaSomenteNumero(Now.ToShortDateString) & "_" & RetornaSomenteNumero(Now.ToShortTimeString) & ".Json", True)
                                        sw.WriteLine(Response.Content)
                                        sw.Close()
                                    End Using
                                End If
                            End If
                        End If

                        ' Each poll adds one row, labelled with the account, the time and the
                        ' summary above. The row is made current and repainted so it shows before
                        ' any dialog opens.
                        If ByFood = True Then
                            DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToShortTimeString, NumPedidos)
                        ElseIf PedeAgora = True Then
                            DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToShortTimeString, NumPedidos)
                        End If
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()

                        'Verifica se o Num Pedido já foi Processado
                        For Each pByFood As ByFood.Pedido In TPedidosByFood
                            ' Trim on a missing reference throws, and the Catch then skips this
                            ' and every later order of the poll. Aplicativo uses the same
                            ' one-letter codes, B and G, that are stored in IFood.AppDelivery
                            ' further down.
                            Dim IdAppDelivery As String = pByFood.reference.Trim
                            Dim Aplicativo As String = IIf(ByFood = True, "B", "G")
                            Dim CodIFood As String = ""
                            Dim IFoodExistente As IFood = Nothing
                            If PedidoJaProcessado(IdAppDelivery, Aplicativo, CodIFood, IFoodExistente) = False Then
                                ' ArqJson is always empty when this point is reached, so the
                                ' parameter is reused for this order's serialized JSON. That JSON
                                ' later goes into the grid row and IFood.JSon.
                                ArqJson = JsonConvert.SerializeObject(pByFood)
                                Dim XEntrega As New Entrega
                                Dim TMoventra As New List(Of MovEntra)
                                Dim XCliente As New Clientes
                                cFuncao.RetornaEntregaByFood(pByFood, XEntrega, TMoventra, XCliente)
                                Dim NumGeradoEntrega As Long = 0
                                Dim IdGeradoEntrega As Long = 0
                                ' BackgroundLoop repeats the sound until My.Computer.Audio.Stop
                                ' runs after the decision, so with automatic approval it plays
                                ' only briefly. Without the file no sound is played.
                                If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                    My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                End If
                                Dim vResp As Integer = 0

                                ' With automatic approval the dialog is skipped and the order is
                                ' treated exactly as if the operator had clicked OK.
                                If AprovacaoAutomaticaIntegracao = True Then
                                    vResp = DialogResult.OK
                                Else
                                    ' The dialog receives the converted objects and the raw order,
                                    ' and its DialogResult decides between accepting and
                                    ' rejecting. Any result other than OK counts as rejection,
                                    ' including closing the window.
                                    Dim fExibePedido = New FrmExibePedido
                                    fExibePedido.Text = "Pedido ByFood"
                                    fExibePedido.XEntrega = XEntrega
                                    fExibePedido.TMoventra = TMoventra
                                    fExibePedido.XCliente = XCliente
                                    fExibePedido.PedidoByFood = pByFood
                                    ' For these two store codes the dialog opens minimized and
                                    ' without an owner form; for every other store it is owned by
                                    ' this form.
                                    If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                        fExibePedido.WindowState = FormWindowState.Minimized
                                        vResp = fExibePedido.ShowDialog()
                                    Else
                                        vResp = fExibePedido.ShowDialog(Me)
                                    End If
                                    ' Dispose is called explicitly because a form shown with
                                    ' ShowDialog is not disposed when it closes.
                                    fExibePedido.Dispose()
                                End If

                                My.Computer.Audio.Stop()
                                If vResp = DialogResult.OK Then
                                    ' The confirmation URL uses the order's reference, not its id.
                                    ' Nothing is stored for the order unless this POST returns 200
                                    ' to 205, so a failed confirmation leaves no grid row and no
                                    ' IFood record.
                                    Dim ClientConfirm As New RestSharp.RestClient("https://byfood.com.br/api/orders/" & pByFood.reference.Trim & "/statuses/confirmation.json")
                                    Dim RequestConfirm As New RestSharp.RestRequest(Method.POST)
                                    If ByFood = True Then
                                        RequestConfirm.AddHeader("Authorization", "Bearer " & VTokenByFood)
                                    ElseIf PedeAgora = True Then
                                        RequestConfirm.AddHeader("Authorization", "Bearer " & VTokenPedeAgora)
                                    End If

                                    Dim ResponseConfirm As IRestResponse = ClientConfirm.Execute(RequestConfirm)
                                    If ResponseConfirm.StatusCode >= 200 And ResponseConfirm.StatusCode <= 205 Then
                                        ' DELIVERY and TOGO orders become an Entrega, and INDOOR
                                        ' orders become table-card lines. Any other type is
                                        ' confirmed but not stored. The comparison ignores case
                                        ' and surrounding spaces.
                                        If (mCstr(pByFood.type).Trim.ToUpper = "DELIVERY") Or (mCstr(pByFood.type).Trim.ToUpper = "TOGO") Then
                                            If ByFood = True Then
                                                ' The two inserts differ only in which Boolean is
                                                ' True: the 16th argument for ByFood and the 24th
                                                ' for PedeAgora. Here the return value goes to
                                                ' IdGeradoEntrega, and NumGeradoEntrega, passed
                                                ' second, is the value checked below.
                                                IdGeradoEntrega = XEntrega.InsereEntrega(XEntrega, NumGeradoEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                            ElseIf PedeAgora = True Then
                                                IdGeradoEntrega = XEntrega.InsereEntrega(XEntrega, NumGeradoEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False)
                                            End If
                                            If NumGeradoEntrega > 0 Then
                                                ' The new id is written onto XEntrega and every
                                                ' MovEntra before they are handed to
                                                ' InsereEntregaAPI below.
                                                XEntrega.IDENTREGA = IdGeradoEntrega
                                                For Each xMovEntra As MovEntra In TMoventra
                                                    xMovEntra.id_entrega = IdGeradoEntrega
                                                Next
                                                If ByFood = True Then
                                                    ' The 16 cells hold a selection flag, the account,
                                                    ' the status, IdGeradoEntrega, NumGeradoEntrega, the
                                                    ' time, the reference, the order id, the pickup
                                                    ' flag, the type code E and the order JSON.
                                                    DataGridView1.Rows.Add(False, "ByFood", "Integrada", IdGeradoEntrega, "OK", " ", " ", "OK", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.reference.Trim, " ", pByFood.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                ElseIf PedeAgora = True Then
                                                    DataGridView1.Rows.Add(False, "PedeAgora", "Integrada", IdGeradoEntrega, "OK", " ", " ", "OK", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.reference.Trim, " ", pByFood.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                End If

                                                ' Making the new row current gives ExibeEntrega its
                                                ' index; Refresh repaints before the next order is
                                                ' handled.
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()
                                                ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                'Grava a Tabela IFood
                                                Dim xIFood As New IFood
                                                ' Situacao is T on the accepted paths and R in the
                                                ' rejection branch. AppDelivery is B or G by
                                                ' account, IdDelivery is the reference, Code is the
                                                ' order id, and TipoLcto is E.
                                                xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                xIFood.Motivo = ""
                                                xIFood.NumEntrega = NumGeradoEntrega
                                                xIFood.PastaLeitura = ""
                                                xIFood.Situacao = "T"
                                                xIFood.IdEntrega = mCint(IdGeradoEntrega, 0)
                                                If ByFood = True Then
                                                    xIFood.AppDelivery = "B"
                                                ElseIf PedeAgora = True Then
                                                    xIFood.AppDelivery = "G"
                                                End If
                                                xIFood.IdDelivery = pByFood.reference.Trim
                                                xIFood.Code = pByFood.id
                                                xIFood.TipoLcto = "E"
                                                xIFood.JSon = ArqJson
                                                xIFood.InsereIFood(xIFood)

                                                ' Only store code 2204 also passes the new delivery
                                                ' to InsereEntregaAPI, after the local insert and
                                                ' the IFood record.
                                                If VCodLoja = 2204 Then
                                                    XEntrega.InsereEntregaAPI(NumGeradoEntrega, XEntrega, TMoventra, False, False, False, True, False, False, False, False)
                                                End If
                                            Else
                                                ' A zero NumGeradoEntrega means the insert produced
                                                ' no delivery. The order is already confirmed on the
                                                ' server, and the only trace is this red Falha row,
                                                ' with no IFood record.
                                                If ByFood = True Then
                                                    DataGridView1.Rows.Add(False, "ByFood", "Não Integrada", IdGeradoEntrega, "Falha", " ", " ", "Falha", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, " ")
                                                ElseIf PedeAgora = True Then
                                                    DataGridView1.Rows.Add(False, "PedeAgora", "Não Integrada", IdGeradoEntrega, "Falha", " ", " ", "Falha", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, " ")
                                                End If
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()
                                            End If

                                        ElseIf mCstr(pByFood.type).Trim.ToUpper = "INDOOR" Then
                                            'Decola Direto No Livro Caixa como uma Passagem Normal de Teclado
                                            Dim NumCartao As String = ""
                                            ' The table number is used first, and the commander
                                            ' number only when the table is blank. With neither,
                                            ' nothing is stored even though the order was
                                            ' confirmed.
                                            If pByFood.indoor IsNot Nothing Then
                                                If mCstr(pByFood.indoor.table).Trim.Length > 0 Then
                                                    NumCartao = RetornaSomenteNumero(mCstr(pByFood.indoor.table))
                                                ElseIf mCstr(pByFood.indoor.commander).Trim.Length > 0 Then
                                                    NumCartao = RetornaSomenteNumero(mCstr(pByFood.indoor.commander))
                                                End If
                                            End If
                                            If NumCartao.Trim.Length > 0 Then
                                                Dim xCartao As New Cartao
                                                ' CLng throws on text that is not a number; the
                                                ' Catch reports it and the poll ends.
                                                xCartao = xCartao.RetornaCartao(CLng(NumCartao))
                                                ' Lines are posted only to an existing card with a
                                                ' non-blank number whose SITUAC is not D. Otherwise
                                                ' nothing is stored for this confirmed order.
                                                If xCartao IsNot Nothing AndAlso mCstr(xCartao.CARTAO).Trim.Length > 0 AndAlso (xCartao.SITUAC <> "D") Then
                                                    ' Each MovEntra item becomes one Termin1 line, and
                                                    ' IdLanctoAppIntegracao carries the order id onto
                                                    ' every line.
                                                    For Each xMovEntra As MovEntra In TMoventra
                                                        Dim xTermin As New Termin1
                                                        xTermin.aplicacao = "I"
                                                        xTermin.CANCELA = ""
                                                        ' The stored card key is the card number followed by
                                                        ' its SEQUENCIA passed through ColocaEspaco with 4.
                                                        xTermin.CARTAO = xCartao.CARTAO & ColocaEspaco(xCartao.SEQUENCIA.ToString.Trim, 4)
                                                        xTermin.CODLOJA = xCartao.CODLOJA
                                                        ' Commission applies only when both the card and the
                                                        ' item are marked S.
                                                        If (xCartao.COMISSAO = "S") And (xMovEntra.Comissao = "S") Then
                                                            xTermin.COMISSAO = "S"
                                                        Else
                                                            xTermin.COMISSAO = "N"
                                                        End If
                                                        xTermin.COZA = xMovEntra.COZA
                                                        xTermin.COZB = xMovEntra.COZB
                                                        xTermin.COZC = xMovEntra.COZC
                                                        xTermin.DEPART = xMovEntra.DEPART
                                                        xTermin.FISCAL = xMovEntra.FISCAL
                                                        xTermin.FUNCIONAR = Operador 'OPERADOR
                                                        xTermin.HORA = Mid(TimeString, 1, 5) 'HORA DA OPERAÇÃO DAVENDA OU SEJA DOLANÇAMENTO DO ITEM
                                                        xTermin.IMPRA = xMovEntra.IMPRESSO
                                                        xTermin.IMPRB = xMovEntra.IMPRESSE
                                                        xTermin.IMPRC = xMovEntra.IMPRESSI
                                                        ' Each kitchen printer marker becomes X when the
                                                        ' matching COZ flag is S, and N otherwise. IMPRA to
                                                        ' IMPRC carry the item's own printed values.
                                                        xTermin.IMPRESSO = IIf(xMovEntra.COZA = "S", "X", "N") ' ACRESCENTADO DPOIS era campo a  agora virou campo o numero mapa 
                                                        xTermin.IMPRESSE = IIf(xMovEntra.COZB = "S", "X", "N") ' ACRESCENTADO DPOIS era campo a  agora virou campo o numero mapa 
                                                        xTermin.IMPRESSI = IIf(xMovEntra.COZC = "S", "X", "N") ' ACRESCENTADO DPOIS era campo a  agora virou campo o numero mapa 
                                                        xTermin.MAIOR = xMovEntra.MAIOR
                                                        ' CInt throws if the card number is not numeric or
                                                        ' exceeds the Integer range, which ends the poll
                                                        ' through the Catch.
                                                        xTermin.MESA = CInt(xCartao.CARTAO)
                                                        xTermin.NOMEPROD = mCstr(xMovEntra.NOMEPROD)
                                                        xTermin.NOMEVENDED = NomeOperador
                                                        xTermin.NroImpressao = "0"
                                                        xTermin.OBS = xMovEntra.OBS
                                                        xTermin.PROD = xMovEntra.PRODUTO
                                                        ' The quantity is turned into text by
                                                        ' RetornaValorFormatado and read back by mCdec
                                                        ' rather than copied directly.
                                                        xTermin.QUANT = mCdec(RetornaValorFormatado(CStr(xMovEntra.QUANT), False))
                                                        xTermin.TIPO = "C"
                                                        xTermin.USOIMP1 = "P"
                                                        xTermin.USOIMP2 = "P"
                                                        xTermin.VALOBS = xMovEntra.VALOBS
                                                        ' The line value includes the observation extra, so
                                                        ' an item of 20 with VALOBS 3 is posted at 23, and
                                                        ' VALORREAL starts equal to it.
                                                        xTermin.VALOR = xMovEntra.VALOR + xMovEntra.VALOBS
                                                        xTermin.VALORREAL = xTermin.VALOR
                                                        xTermin.DESCONTO = ""
                                                        xTermin.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                        xTermin.IdLanctoAppIntegracao = pByFood.id
                                                        xTermin.INDICEAGRU = xMovEntra.INDICEAGRU
                                                        xTermin.InsereTermin1(xTermin, Nothing, False)
                                                    Next
                                                    ' No Entrega is inserted on this path, so
                                                    ' IdGeradoEntrega and NumGeradoEntrega are still 0
                                                    ' here. The items, the grid row and the IFood record
                                                    ' all get 0, and the grid shows the card number
                                                    ' where deliveries show their number.
                                                    XEntrega.IDENTREGA = IdGeradoEntrega
                                                    For Each xMovEntra As MovEntra In TMoventra
                                                        xMovEntra.id_entrega = IdGeradoEntrega
                                                    Next
                                                    If ByFood = True Then
                                                        DataGridView1.Rows.Add(False, "ByFood", "Integrada", 0, "OK", " ", " ", "OK", xCartao.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, "E", ArqJson)
                                                    ElseIf PedeAgora = True Then
                                                        DataGridView1.Rows.Add(False, "PedeAgora", "Integrada", 0, "OK", " ", " ", "OK", xCartao.CARTAO, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, "E", ArqJson)
                                                    End If
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Refresh()
                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                    'Grava a Tabela IFood
                                                    Dim xIFood As New IFood
                                                    ' Same IFood record as the delivery path, marked T,
                                                    ' with both delivery numbers 0.
                                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                    xIFood.Motivo = ""
                                                    xIFood.NumEntrega = NumGeradoEntrega
                                                    xIFood.PastaLeitura = ""
                                                    xIFood.Situacao = "T"
                                                    xIFood.IdEntrega = mCint(IdGeradoEntrega, 0)
                                                    If ByFood = True Then
                                                        xIFood.AppDelivery = "B"
                                                    ElseIf PedeAgora = True Then
                                                        xIFood.AppDelivery = "G"
                                                    End If
                                                    xIFood.IdDelivery = pByFood.reference.Trim
                                                    xIFood.Code = pByFood.id
                                                    xIFood.TipoLcto = "E"
                                                    xIFood.JSon = ArqJson
                                                    xIFood.InsereIFood(xIFood)

                                                End If
                                            End If

                                        End If

                                    End If
                                Else
                                    ' A rejected order gets a red Rejeitada row and is not stored
                                    ' as a delivery; both ids are still 0 at this point.
                                    If ByFood = True Then
                                        DataGridView1.Rows.Add(False, "ByFood", "Rejeitada", IdGeradoEntrega, "OK", " ", " ", "OK", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, " ")
                                    ElseIf PedeAgora = True Then
                                        DataGridView1.Rows.Add(False, "PedeAgora", "Rejeitada", IdGeradoEntrega, "OK", " ", " ", "OK", NumGeradoEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, pByFood.id.Trim, " ", pByFood.reference, False, " ")
                                    End If
                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()

                                    'Grava a Tabela IFood
                                    Dim xIFood As New IFood
                                    ' Unlike the accepted paths, IdDelivery here gets the order id
                                    ' and Code gets the reference. TipoLcto and JSon are not set.
                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                    xIFood.Motivo = ""
                                    xIFood.NumEntrega = NumGeradoEntrega
                                    xIFood.PastaLeitura = ""
                                    xIFood.Situacao = "R" 'Rejeitada
                                    xIFood.IdEntrega = mCint(IdGeradoEntrega, 0)
                                    If ByFood = True Then
                                        xIFood.AppDelivery = "B"
                                    ElseIf PedeAgora = True Then
                                        xIFood.AppDelivery = "G"
                                    End If
                                    xIFood.IdDelivery = pByFood.id.Trim
                                    xIFood.Code = pByFood.reference
                                    xIFood.InsereIFood(xIFood)

                                    'Cancela o Pedido na ByFood
                                    If ByFood = True Then
                                        ' CancelarEntrega receives the index of the Rejeitada row
                                        ' just made current, so that row must be added and
                                        ' selected before this call.
                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "ByFood", False, False, "")
                                    ElseIf PedeAgora = True Then
                                        CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "PedeAgora", False, False, "")
                                    End If
                                End If
                            Else
                                'Confirma o Pedido Para evitar que o Pedido Fique Sempre Sendo Enviado nas Próximas requisições
                                Dim ClientConfirm As New RestSharp.RestClient("https://byfood.com.br/api/orders/" & pByFood.reference.Trim & "/statuses/confirmation.json")
                                ' The result of this confirmation is not checked, so a failure
                                ' here adds no row and no message.
                                Dim RequestConfirm As New RestSharp.RestRequest(Method.POST)
                                If ByFood = True Then
                                    RequestConfirm.AddHeader("Authorization", "Bearer " & VTokenByFood)
                                ElseIf PedeAgora = True Then
                                    RequestConfirm.AddHeader("Authorization", "Bearer " & VTokenPedeAgora)
                                End If
                                Dim ResponseConfirm As IRestResponse = ClientConfirm.Execute(RequestConfirm)
                                If ResponseConfirm.StatusCode >= 200 And ResponseConfirm.StatusCode <= 205 Then
                                End If
                            End If
                        Next
                    Else

                        ' A failed order fetch clears the cached token, so the next call requests
                        ' a new token before fetching. The row shows the numeric status and its
                        ' description in red.
                        If ByFood = True Then
                            VTokenByFood = ""
                            DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToShortTimeString, Response.StatusCode.ToString & " - " & Response.StatusDescription)
                        ElseIf PedeAgora = True Then
                            VTokenPedeAgora = ""
                            DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToShortTimeString, Response.StatusCode.ToString & " - " & Response.StatusDescription)
                        End If
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Refresh()
                    End If
                Else
                    ' Reached whenever the token request failed for any reason, including a
                    ' network error or a non-2xx status, even though the message always names
                    ' wrong credentials.
                    If ByFood = True Then
                        VTokenByFood = ""
                        DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "UserName e PassWord Incorretos Para a Geração do Token")
                    ElseIf PedeAgora = True Then
                        VTokenPedeAgora = ""
                        DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToShortTimeString, "UserName e PassWord Incorretos Para a Geração do Token")
                    End If
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Refresh()
                End If
            Else
                ' Neither account had both credentials configured. If both flags are False, no row
                ' is added here, and the last existing row is the one made current and coloured
                ' red.
                If ByFood = True Then
                    DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToShortTimeString, "UserName e PassWord de Configuração Não Existentes")
                ElseIf PedeAgora = True Then
                    DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToShortTimeString, "UserName e PassWord de Configuração Não Existentes")
                End If
                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                Refresh()
            End If

        Catch ex As Exception
            ' Logs the exception text like the other failures; the cached tokens are left
            ' unchanged.
            If ByFood = True Then
                DataGridRequisicao.Rows.Add("ByFood", Now.ToShortDateString & " " & Now.ToShortTimeString, ex.Message)
            ElseIf PedeAgora = True Then
                DataGridRequisicao.Rows.Add("PedeAgora", Now.ToShortDateString & " " & Now.ToShortTimeString, ex.Message)
            End If
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Refresh()
        End Try
    End Function

End Class 'Fim da Classe Form1
