Imports RestSharp
Imports Newtonsoft.Json
Imports System.Net

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Runs one integration cycle in one of two modes. With a non-empty ArqJson it imports that
    ''' single order text as a delivery. With the default empty string it renews the access token
    ''' when needed, checks up to four configured stores, polls order events for them, acts on each
    ''' event by its code and then acknowledges the handled events in batches. The function is never
    ''' assigned a value, so it returns Nothing. Outcomes reach the caller only through the two
    ''' grids, the operational log, files under the startup folder and the records written by the
    ''' called helpers.
    ''' </summary>
    Function ProcuraPedidosPendentesIFoodMerchant(Optional ByVal ArqJson As String = "")
        Try
            ' Helper from IFoodMerchantAPI.Funcoes. In this method it requests the access token
            ' and maps a deserialized order onto the local delivery, item and customer objects, in
            ' both the manual and the polled path.
            Dim e As New IFoodMerchantAPI.Funcoes
            ' Static local, so its value survives between calls on the same form instance and
            ' starts as False. It becomes True after a 401 from a store status call or from the
            ' polling call, or when the token routine reports "Executar - Gerar UserCode". It is
            ' cleared only after RetornaTokenIFoodMerchant succeeds. While it is True, the cached
            ' token is not reused even when its expiry is far off.
            Static Refreshtoken As Boolean = Nothing

            ' Any non-empty text, even whitespace alone, takes the manual path. Only a truly empty
            ' string starts the polling cycle. A Nothing argument fails on Length and ends up in
            ' the outer Catch, which logs it.
            If ArqJson.Length > 0 Then
                ' Only the first line is kept, so text holding several orders one per line imports
                ' just the first. The test is > 0, so a newline at position zero leaves the text
                ' unchanged. Example: "{a}" & vbNewLine & "{b}" has IndexOf 3, and Mid(..., 1, 3)
                ' yields "{a}".
                If ArqJson.IndexOf(vbNewLine) > 0 Then
                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbNewLine))
                End If

                Dim order As New IFoodMerchantAPI.Order
                Dim LOrder As List(Of IFoodMerchantAPI.Order)

                ' The shape is chosen from the first and last characters. "[...]" is read as a
                ' list and its first element is used; anything else is read as a single order.
                ' Because order starts as a new Order, an empty list "[]" leaves that new object
                ' in place rather than Nothing.
                If Mid(ArqJson, 1, 1) = "[" And Microsoft.VisualBasic.Right(ArqJson, 1) = "]" Then
                    LOrder = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Order))(ArqJson)

                    If LOrder.Count > 0 Then
                        order = LOrder(0)
                    End If
                Else
                    ' A body of literally "null" deserializes to Nothing, which leads to the
                    ' inconsistent-file message further down.
                    order = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.Order)(ArqJson)
                End If


                If order IsNot Nothing Then
                    Dim DPedido As Date
                    Dim DIni As Date
                    Dim DAprov As Date
                    DPedido = Nothing
                    DIni = Nothing
                    DAprov = Nothing

                    ' The cutoff check runs only when DataNeemo holds some digits and also parses
                    ' as a date; otherwise it is skipped without notice. It is only a warning:
                    ' whatever it finds, the import below still goes ahead.
                    If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then

                        If IsDate(DataNeemo.Text) Then

                            DIni = CDate(DataNeemo.Text)
                            ' Day, month and year are cut from fixed positions, assuming text of
                            ' the form "yyyy-MM-dd...". Characters 9-10 give dd, 6-7 give MM and
                            ' 1-4 give yyyy, rebuilt as "dd/MM/yyyy" for CDate, which reads it
                            ' under the current culture. The time part is dropped, so the
                            ' comparison is by calendar day only. The same cut is applied to
                            ' preparationStartDateTime.
                            DPedido = CDate(Mid(order.createdAt, 9, 2) & "/" & Mid(order.createdAt, 6, 2) & "/" & Mid(order.createdAt, 1, 4))
                            DAprov = CDate(Mid(order.preparationStartDateTime, 9, 2) & "/" & Mid(order.preparationStartDateTime, 6, 2) & "/" & Mid(order.preparationStartDateTime, 1, 4))
                            ' The message appears only when both the order day and the
                            ' preparation-start day fall before the DataNeemo day; if either is on
                            ' or after it, nothing is shown. Timer2 is switched on just for the
                            ' message box and is left disabled afterwards, whatever its state was
                            ' before.
                            If DPedido < DIni And DAprov < DIni Then
                                Timer2.Enabled = True
                                MsgBox("Na Plataforma Este Pedido Não Seria Integrado", vbInformation)
                                Timer2.Enabled = False
                            End If
                        End If
                    End If

                    ' Fresh objects for the mapping. A new item list per order keeps the items of
                    ' one order apart from any other.
                    Dim xentrega As New Entrega
                    Dim TMovEntra As New List(Of MovEntra)
                    Dim xCliente As New Clientes

                    ' The mapping reads the order and writes into the three objects created just
                    ' above. The code below reads the delivery, its item list and the customer
                    ' back from them. The last argument is Nothing here and in the polled path
                    ' alike.
                    e.RetornaEntregaIFoodMerchant(order, xentrega, TMovEntra, xCliente, Nothing)

                    ' If the customer code comes back as zero or less, the delivery is neither
                    ' inserted nor shown in the grid, and no message is given.
                    If xentrega.CLIENTE > 0 Then
                        Dim Numero, Identrega As Long
                        Numero = 0
                        Identrega = 0
                        ' Numero starts at zero and is passed in so the insert can hand back the
                        ' delivery number through it; the return value is the delivery's id. The
                        ' Boolean arguments match the polled import except the first one, which is
                        ' True here and False there.
                        Identrega = xentrega.InsereEntrega(xentrega, Numero, TMovEntra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False)

                        ' A positive number is taken as the sign that the insert worked; the id
                        ' alone is not checked. Column 12 of the new row holds "Importação Manual
                        ' - " plus the order id. Later polled events match rows by the bare order
                        ' id in that column, so they never find this row.
                        If Numero > 0 Then
                            xentrega.NUMERO = Numero
                            xentrega.IDENTREGA = Identrega
                            ' Column layout shared by every row this method adds to DataGridView1,
                            ' several of which the event handlers read back: 1 platform name, 2
                            ' status text, 3 delivery id, 8 delivery or table number, 10 order id,
                            ' 11 remark, 12 key matched against event order ids, 13 counter-pickup
                            ' flag from RETIRARBALCAO = "S", 14 entry type such as "E" or "T".
                            DataGridView1.Rows.Add(False, "IFoodMerchant", "Importada", Identrega, "OK", " ", " ", "OK", Numero, Now.ToShortDateString & " " & Now.ToShortTimeString, order.id, " ", "Importação Manual - " & order.id, IIf(xentrega.RETIRARBALCAO = "S", True, False), "E")
                            ' The new row is made current because ExibeEntrega and the automatic
                            ' transfer both receive DataGridView1.CurrentRow.Index. Refresh
                            ' repaints the form before those steps run.
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                            ' The automatic move to a table/card runs only when the setting is "S"
                            ' and both ends of the configured number range are above zero; a zero
                            ' in either bound turns it off.
                            If VTransferenciaAutomaticaEntregaParaMesaCartao = "S" And VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega > 0 And VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega > 0 Then

                                TransferenciaAutomaticaParaMesaCartao(DataGridView1.CurrentRow.Index)

                            End If
                        Else
                            ' Failure row. The id returned by the insert is still shown in column
                            ' 3 even though no number came back, the remark column is blank and
                            ' the whole row is painted red.
                            DataGridView1.Rows.Add(False, "IFoodMerchant", "Nao Importada", Identrega, "FALHA", " ", " ", "FALHA", Numero, Now.ToShortDateString & " " & Now.ToShortTimeString, order.id, " ", order.id, False, " ")

                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        End If
                    End If

                Else
                    ' Reached when deserialization gives Nothing. Timer2 is handled the same way
                    ' as for the cutoff warning above.
                    Timer2.Enabled = True
                    MsgBox("Pedido Inconsistente. Arquivo .Json Incorreto", vbCritical)
                    Timer2.Enabled = False
                End If
            Else

                ' Polling starts only when the client id, the client secret and the first store id
                ' are all non-blank; if any is missing, the method returns without logging
                ' anything. Stores 2 to 4 are optional, and each is handled only when its id is
                ' non-blank.
                If VClientIdIFoodMerchant.Trim.Length > 0 And VClientSecretIFoodMerchant.Trim.Length > 0 And VIdLoja1IFoodMerchant.Trim.Length > 0 Then
                    Dim LRetorno As String = ""
                    Dim RetornaToken As Boolean = False
                    ' The cached token is reused only when both tokens are non-blank, its expiry
                    ' is more than ten minutes away and no renewal is pending. Example: with
                    ' expiry at 12:00, a call at 11:45 compares 12:00 > 11:55 and reuses the
                    ' token. A call at 11:52 compares 12:00 > 12:02, which fails, so the token is
                    ' renewed.
                    If mCstr(XTokenIFoodMerchant.accessToken).Trim.Length > 0 AndAlso mCstr(XTokenIFoodMerchant.refreshToken).Trim.Length > 0 Then
                        If mCdateTime(XTokenIFoodMerchant.DataExpiracao) > Now.AddMinutes(10) AndAlso Not Refreshtoken Then
                            GoTo VerificaStatus
                        End If
                    End If
                    ' After a 401 the cached token counts as expired, so it is renewed with the
                    ' refresh token.
                    If Refreshtoken Then XTokenIFoodMerchant.DataExpiracao = Now
                    ' Requests or refreshes the token into XTokenIFoodMerchant and writes any
                    ' message to LRetorno. Only on success is RetornaToken set and the
                    ' pending-renewal flag cleared, so a failed renewal keeps forcing renewal on
                    ' the next call.
                    If e.RetornaTokenIFoodMerchant(XTokenIFoodMerchant, False, LRetorno) Then
                        RetornaToken = True
                        Refreshtoken = False
                    End If
                    ' Jumps over the label below so that a failed request keeps RetornaToken
                    ' False. The reuse path enters at VerificaStatus and sets it True without
                    ' calling the token routine, which also leaves LRetorno empty.
                    GoTo ProcessaStatus

VerificaStatus:
                    RetornaToken = True

ProcessaStatus:
                    If RetornaToken Then
                        ' Comma list of the configured store ids, used only as a label in log
                        ' entries. Example: store 1 "A", store 2 blank and store 3 "C" give "A,C".
                        ' Unlike the polling header built later, this list skips blank slots.
                        Dim MerchantsId As String = VIdLoja1IFoodMerchant & IIf(VIdLoja2IFoodMerchant.Trim.Length > 0, "," & VIdLoja2IFoodMerchant, "") & IIf(VIdLoja3IFoodMerchant.Trim.Length > 0, "," & VIdLoja3IFoodMerchant, "") & IIf(VIdLoja4IFoodMerchant.Trim.Length > 0, "," & VIdLoja4IFoodMerchant, "")
                        ' In this branch ArqJson is always empty, so only a non-empty access token
                        ' lets the cycle go on. An empty token is reported as "Não Retornou
                        ' Token".
                        If XTokenIFoodMerchant.accessToken.Length > 0 Or ArqJson.Trim.Length > 0 Then
                            ' One holder per store slot. Each is replaced by the last entry of
                            ' that store's status response. A slot that is blank, fails or returns
                            ' an empty list keeps this new object, and its operation value decides
                            ' how many stores are polled below.
                            Dim xStatusMerchant1 As New IFoodMerchantAPI.StatusMerchant
                            Dim xStatusMerchant2 As New IFoodMerchantAPI.StatusMerchant
                            Dim xStatusMerchant3 As New IFoodMerchantAPI.StatusMerchant
                            Dim xStatusMerchant4 As New IFoodMerchantAPI.StatusMerchant

                            ' Status request for store 1. The TLS 1.2 setting lives process-wide
                            ' in ServicePointManager and is reassigned before every call in this
                            ' method. Status codes 200 to 205 count as success; any other code is
                            ' logged and shown as an endpoint error.
                            If VIdLoja1IFoodMerchant.Trim.Length > 0 Then
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                Dim clientLj1 As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja1IFoodMerchant & "/status")
                                Dim requestLj1 As New RestRequest(Method.GET)
                                requestLj1.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                requestLj1.AddHeader("accept", "application/json")
                                Dim responseLj1 As IRestResponse = clientLj1.Execute(requestLj1)
                                If responseLj1.StatusCode >= 200 And responseLj1.StatusCode <= 205 Then
                                    Dim xT As List(Of IFoodMerchantAPI.StatusMerchant) = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.StatusMerchant))(responseLj1.Content)
                                    If xT IsNot Nothing Then
                                        ' Every status entry is logged and shown, but the holder
                                        ' keeps only the last one. With several entries, the final
                                        ' entry alone decides whether this store counts as
                                        ' operating.
                                        For Each x In xT
                                            xStatusMerchant1 = x
                                            ' The log entry and the grid line carry the store id,
                                            ' "Sim" or "Nao" for availability, and the message's
                                            ' description, title and subtitle, each passed through
                                            ' mCstr.
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status", 2, "Status", "", "StatusMerchant - Merchant=" & VIdLoja1IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle), "Status", "", responseLj1.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "StatusMerchant - Merchant=" & VIdLoja1IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle))
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        Next
                                    End If
                                Else
                                    ' A 401 only marks the token for renewal on the next call.
                                    ' This cycle carries on with the same token for the other
                                    ' stores and for polling.
                                    If responseLj1.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                        Refreshtoken = True
                                    End If
                                    ' The log keeps the full endpoint address in one field and the
                                    ' status code with the response body in another.
                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status-Loja", 2, "Status-Loja", "", "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja1IFoodMerchant & "/status", "Status", "", responseLj1.StatusCode.ToString & " - " & responseLj1.Content, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja1IFoodMerchant & "/status" & " - " & responseLj1.StatusCode.ToString & " - " & responseLj1.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If

                            End If

                            ' Same status check for store 2. Its result matters for polling only
                            ' if store 1 reported an operation.
                            If VIdLoja2IFoodMerchant.Trim.Length > 0 Then
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                Dim clientLj2 As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja2IFoodMerchant & "/status")
                                Dim requestLj2 As New RestRequest(Method.GET)
                                requestLj2.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                requestLj2.AddHeader("accept", "application/json")
                                Dim responseLj2 As IRestResponse = clientLj2.Execute(requestLj2)
                                If responseLj2.StatusCode >= 200 And responseLj2.StatusCode <= 205 Then
                                    Dim xT As List(Of IFoodMerchantAPI.StatusMerchant) = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.StatusMerchant))(responseLj2.Content)
                                    If xT IsNot Nothing Then
                                        For Each x In xT
                                            xStatusMerchant2 = x
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status", 2, "Status", "", "StatusMerchant - Merchant=" & VIdLoja2IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle), "Status", "", responseLj2.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "StatusMerchant - Merchant=" & VIdLoja2IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle))
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        Next
                                    End If
                                Else
                                    If responseLj2.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                        Refreshtoken = True
                                    End If
                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status-Loja", 2, "Status-Loja", "", "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja2IFoodMerchant & "/status", "Status", "", responseLj2.StatusCode.ToString & " - " & responseLj2.Content, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja2IFoodMerchant & "/status" & " - " & responseLj2.StatusCode.ToString & " - " & responseLj2.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If
                            End If

                            ' Same status check for store 3. It can be polled only if stores 1 and
                            ' 2 both reported an operation.
                            If VIdLoja3IFoodMerchant.Trim.Length > 0 Then
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                Dim clientLj3 As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja3IFoodMerchant & "/status")
                                Dim requestLj3 As New RestRequest(Method.GET)
                                requestLj3.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                requestLj3.AddHeader("accept", "application/json")
                                Dim responseLj3 As IRestResponse = clientLj3.Execute(requestLj3)
                                If responseLj3.StatusCode >= 200 And responseLj3.StatusCode <= 205 Then
                                    Dim xT As List(Of IFoodMerchantAPI.StatusMerchant) = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.StatusMerchant))(responseLj3.Content)
                                    If xT IsNot Nothing Then
                                        For Each x In xT
                                            xStatusMerchant3 = x
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status", 2, "Status", "", "StatusMerchant - Merchant=" & VIdLoja3IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle), "Status", "", responseLj3.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "StatusMerchant - Merchant=" & VIdLoja3IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle))
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        Next
                                    End If
                                Else
                                    If responseLj3.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                        Refreshtoken = True
                                    End If
                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status-Loja", 2, "Status-Loja", "", "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja3IFoodMerchant & "/status", "Status", "", responseLj3.StatusCode.ToString & " - " & responseLj3.Content, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja3IFoodMerchant & "/status" & " - " & responseLj3.StatusCode.ToString & " - " & responseLj3.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If
                            End If

                            ' Same status check for store 4. It can be polled only if stores 1 to
                            ' 3 all reported an operation.
                            If VIdLoja4IFoodMerchant.Trim.Length > 0 Then
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                Dim clientLj4 As New RestClient("https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja4IFoodMerchant & "/status")
                                Dim requestLj4 As New RestRequest(Method.GET)
                                requestLj4.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                requestLj4.AddHeader("accept", "application/json")
                                Dim responseLj4 As IRestResponse = clientLj4.Execute(requestLj4)
                                If responseLj4.StatusCode >= 200 And responseLj4.StatusCode <= 205 Then
                                    Dim xT As List(Of IFoodMerchantAPI.StatusMerchant) = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.StatusMerchant))(responseLj4.Content)
                                    If xT IsNot Nothing Then
                                        For Each x In xT
                                            xStatusMerchant4 = x
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status", 2, "Status", "", "StatusMerchant - Merchant=" & VIdLoja4IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle), "Status", "", responseLj4.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "StatusMerchant - Merchant=" & VIdLoja4IFoodMerchant & " - Disponivel=" & IIf(x.available, "Sim", "Nao") & " - " & mCstr(x.message.description) & " - " & mCstr(x.message.title) & " - " & mCstr(x.message.subtitle))
                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        Next
                                    End If
                                Else
                                    If responseLj4.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                        Refreshtoken = True
                                    End If
                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Status-Loja", 2, "Status-Loja", "", "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja4IFoodMerchant & "/status", "Status", "", responseLj4.StatusCode.ToString & " - " & responseLj4.Content, "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Erro No EndPoint >> " & "https://merchant-api.ifood.com.br/merchant/v1.0/merchants/" & VIdLoja4IFoodMerchant & "/status" & " - " & responseLj4.StatusCode.ToString & " - " & responseLj4.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If
                            End If


                            If xStatusMerchant1 Is Nothing Then
                                xStatusMerchant1.available = False
                                xStatusMerchant1.operation = ""
                            End If
                            If xStatusMerchant2 Is Nothing Then
                                xStatusMerchant2.available = False
                                xStatusMerchant2.operation = ""
                            End If
                            If xStatusMerchant3 Is Nothing Then
                                xStatusMerchant3.available = False
                                xStatusMerchant3.operation = ""
                            End If
                            If xStatusMerchant4 Is Nothing Then
                                xStatusMerchant4.available = False
                                xStatusMerchant4.operation = ""
                            End If

                            ' QT counts how many stores, from store 1 onward with no gap, reported
                            ' a non-blank operation. Example: stores 1 and 3 report one but store
                            ' 2 does not, so QT stops at 1 and store 3 is left out of polling. If
                            ' store 1 reports none, QT is 0 and no events are polled at all.
                            Dim QT As Integer = 0
                            If mCstr(xStatusMerchant1.operation).Trim.Length > 0 Then
                                QT = 1
                            End If
                            If mCstr(xStatusMerchant2.operation).Trim.Length > 0 And QT = 1 Then
                                QT = 2
                            End If
                            If mCstr(xStatusMerchant3.operation).Trim.Length > 0 And QT = 2 Then
                                QT = 3
                            End If
                            If mCstr(xStatusMerchant4.operation).Trim.Length > 0 And QT = 3 Then
                                QT = 4
                            End If
                            ' Stores included in this poll. Events are acted on below only when
                            ' their merchantId matches one of these ids; events of other stores
                            ' fall to the final branch, which only acknowledges them.
                            Dim merchants As New List(Of IFoodMerchantAPI.Merchant)
                            If QT > 0 Then
                                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                ' One polling request covers all included stores through the
                                ' x-polling-merchants header: a comma list of the first QT store
                                ' ids in slot order. Example: QT = 2 sends store 1 and store 2
                                ' separated by a comma.
                                Dim client As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/events:polling")
                                Dim request As New RestRequest(Method.[GET])
                                request.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                ' For QT = 1 only store 1 goes into the header and the filter
                                ' list; store 1's id was already required to be non-blank to get
                                ' this far.
                                If QT = 1 Then
                                    request.AddHeader("x-polling-merchants", VIdLoja1IFoodMerchant)
                                    If VIdLoja1IFoodMerchant.Trim.Length > 0 Then
                                        merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja1IFoodMerchant})
                                    ElseIf VIdLoja2IFoodMerchant.Trim.Length > 0 Then
                                        merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja2IFoodMerchant})
                                    End If
                                ElseIf QT = 2 Then
                                    request.AddHeader("x-polling-merchants", VIdLoja1IFoodMerchant & "," & VIdLoja2IFoodMerchant)
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja1IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja2IFoodMerchant})
                                ElseIf QT = 3 Then
                                    request.AddHeader("x-polling-merchants", VIdLoja1IFoodMerchant & "," & VIdLoja2IFoodMerchant & "," & VIdLoja3IFoodMerchant)
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja1IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja2IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja3IFoodMerchant})
                                ElseIf QT = 4 Then
                                    request.AddHeader("x-polling-merchants", VIdLoja1IFoodMerchant & "," & VIdLoja2IFoodMerchant & "," & VIdLoja3IFoodMerchant & "," & VIdLoja4IFoodMerchant)
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja1IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja2IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja3IFoodMerchant})
                                    merchants.Add(New IFoodMerchantAPI.Merchant With {.id = VIdLoja4IFoodMerchant})
                                End If
                                Dim response As IRestResponse = client.Execute(request)
                                ' On success the body is read as a list of events. A body of
                                ' "null" leaves xT as Nothing, which the checks below treat like
                                ' an empty list.
                                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                                    Dim xT As List(Of IFoodMerchantAPI.Events) = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Events))(response.Content)
                                    If xT IsNot Nothing AndAlso xT.Count > 0 Then
                                        ' The raw response is saved only when at least one event
                                        ' came back. The file name is the short date with "/"
                                        ' removed and the long time with ":" removed, both in the
                                        ' current culture, so polls within the same second share
                                        ' one file.
                                        If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Evento") Then
                                            System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant\Evento")
                                        End If
                                        If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Evento") Then
                                            ' The True argument opens the file in append mode and
                                            ' creates it when absent.
                                            Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\Evento" & "\Event_" & Now.ToShortDateString.Trim().Replace("/", "") & Now.ToLongTimeString.Trim().Replace(":", "") & ".Json", True)
                                                sw.WriteLine(response.Content)
                                                sw.Close()
                                            End Using
                                        End If
                                    End If
                                    ' Builds one summary line, "OK - code - id  |  ...", listing
                                    ' only events of the polled stores. Example: PLC/e1 for an
                                    ' included store and CON/e2 for another store give "OK - PLC -
                                    ' e1  |  ". With no events the text ends in "Nenhum Evento
                                    ' Retornado", but the loop below then runs zero times, so that
                                    ' text is never logged or shown.
                                    Dim LinhaEventos As String = ""
                                    LinhaEventos = "OK - "
                                    If xT IsNot Nothing AndAlso xT.Count > 0 Then
                                        For Each x In xT

                                            If merchants.Where(Function(Q) Q.id = x.merchantId).ToList.Count > 0 Then
                                                LinhaEventos = LinhaEventos & mCstr(x.code) & " - " & mCstr(x.id) & "  |  "
                                            End If
                                        Next
                                    Else
                                        LinhaEventos = LinhaEventos & "Nenhum Evento Retornado"
                                    End If
                                    ' Collects the events sent to the acknowledgment endpoint
                                    ' after the loop. Most branches add the event. Four cases are
                                    ' left out: an order fetch that returns 401, a table order
                                    ' with no matching card, a CLT whose order fetch fails, and a
                                    ' PLC whose order passes the import filter on the recheck.
                                    Dim ListaIds As New List(Of IFoodMerchantAPI.Events)
                                    ' If(xT, ...) turns a Nothing list into an empty one. Each
                                    ' event is logged with its own fields, and the same summary
                                    ' line is added to the request grid once per event.
                                    For Each r In If(xT, New List(Of IFoodMerchantAPI.Events))
                                        If r.metadata IsNot Nothing Then
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Polling v1.0-  " & QT.ToString.Trim & " Loja(s)", 2, "Eventos", "", LinhaEventos, "Status", "", "Evento: " & mCstr(r.code) & "-" & mCstr(r.fullCode) & " - CreatedAt: " & mCstr(r.createdAt) & " - IdEvento: " & mCstr(r.id) & " - IdMerchant: " & mCstr(r.merchantId) & " - OrderId: " & mCstr(r.orderId) & " - MetaData: - ClientId: " & mCstr(r.metadata.CLIENT_ID) & " - Details: " & mCstr(r.metadata.details) & " - Origem: " & mCstr(r.metadata.ORIGIN) & " - Cancel_Code: " & mCstr(r.metadata.CANCEL_CODE) & " - Reason_Code: " & mCstr(r.metadata.reason_code) & " - CANCEL_Reason: " & mCstr(r.metadata.CANCEL_reason), "", "", "", "", "", "", "", "", "", mCstr(r.orderId))
                                        Else
                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Polling v1.0-  " & QT.ToString.Trim & " Loja(s)", 2, "Eventos", "", LinhaEventos, "Status", "", "Evento: " & mCstr(r.code) & "-" & mCstr(r.fullCode) & " - CreatedAt: " & mCstr(r.createdAt) & " - IdEvento: " & mCstr(r.id) & " - IdMerchant: " & mCstr(r.merchantId) & " - OrderId: " & mCstr(r.orderId), "", "", "", "", "", "", "", "", "", mCstr(r.orderId))
                                        End If
                                        DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, LinhaEventos)
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Me.Refresh()
                                        ' PLC handling, only for an included store: the full order
                                        ' is fetched by the event's orderId and then imported.
                                        If r.code = "PLC" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            Dim responseS As IRestResponse
                                            Dim clientS As New RestClient
                                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                            clientS = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & mCstr(r.orderId).Trim)
                                            Dim requestS As New RestRequest(Method.GET)
                                            requestS.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                            responseS = clientS.Execute(requestS)
                                            ' On success the fetched body replaces ArqJson. From
                                            ' here on in this cycle, that variable holds the
                                            ' latest fetched order text, which later rows and
                                            ' records store.
                                            If responseS.StatusCode >= 200 And responseS.StatusCode <= 205 Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Orders", "", mCstr(r.orderId).Trim, "Status", "", responseS.StatusCode.ToString, "", "", "", "", "", "", "", "", "", mCstr(r.orderId).Trim)
                                                ArqJson = responseS.Content

                                                ' Derives a file name from the start of the body,
                                                ' assuming it begins exactly with {"id":" or, for a
                                                ' list, [{"id":". The object form's characters 1 to
                                                ' 7 are {"id":", so the scan starts at 8 (9 with the
                                                ' leading bracket) and stops at the next double
                                                ' quote. It keeps only characters for which
                                                ' RetornaSomenteNumeroLetra returns text. Example:
                                                ' {"id":"ab12",... yields "ab12".
                                                Dim nomeAr As String = ""
                                                Dim it As Integer = 0
                                                If Mid(ArqJson, 1, 1) <> "[" Then
                                                    it = 8
                                                Else
                                                    it = 9
                                                End If
                                                While True
                                                    If Mid(ArqJson, it, 1) = Chr(34) Then
                                                        Exit While
                                                    Else
                                                        If RetornaSomenteNumeroLetra(Mid(ArqJson, it, 1)).Length > 0 Then
                                                            nomeAr = nomeAr & Mid(ArqJson, it, 1)
                                                        End If
                                                    End If
                                                    it = it + 1
                                                End While


                                                ' The order body is appended to
                                                ' IFoodMerchant\<name>.Json, so fetching the same
                                                ' order again adds another line to the same file.
                                                If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant")
                                                End If
                                                If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                    Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\" & nomeAr.Trim & ".Json", True)
                                                        sw.WriteLine(ArqJson)
                                                        sw.Close()
                                                    End Using
                                                End If


                                                ' Same parsing as the manual path, but in a
                                                ' different order. When a newline is present, the
                                                ' first line is always read as a single object, even
                                                ' if it starts with "["; the list form is tried only
                                                ' for text without a newline.
                                                Dim order As New IFoodMerchantAPI.Order
                                                Dim LOrder As List(Of IFoodMerchantAPI.Order)
                                                If ArqJson.IndexOf(vbNewLine) > 0 Then
                                                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbNewLine))
                                                    order = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.Order)(ArqJson)
                                                ElseIf Mid(ArqJson, 1, 1) = "[" Then
                                                    LOrder = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Order))(ArqJson)
                                                    If LOrder.Count > 0 Then
                                                        order = LOrder(0)
                                                    End If
                                                Else
                                                    order = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.Order)(ArqJson)
                                                End If

                                                ' An order that deserializes to Nothing is
                                                ' acknowledged without any import.
                                                If order IsNot Nothing Then
                                                    ' Failures inside the import are caught here. One
                                                    ' bad order becomes a red "Nao Integrada" row and is
                                                    ' acknowledged, while the remaining events of this
                                                    ' poll still run.
                                                    Try

                                                        ' Only these four sales channels are imported,
                                                        ' compared after trimming and upper-casing. Any
                                                        ' other value, blank included, is filtered out
                                                        ' below.
                                                        Dim Processa As Boolean = mCstr(order.salesChannel).Trim.ToUpper = "IFOOD" Or mCstr(order.salesChannel).Trim.ToUpper = "DIGITAL_CATALOG" Or mCstr(order.salesChannel).Trim.ToUpper = "INDOOR" Or mCstr(order.salesChannel).Trim.ToUpper = "WHATSAPP"

                                                        Dim proc As IFood = Nothing
                                                        ' The three tests are joined with And, not AndAlso,
                                                        ' so PedidoJaProcessado and CDate(order.createdAt)
                                                        ' both run even when the channel is refused; an
                                                        ' unparsable createdAt goes to the Catch above.
                                                        ' Unlike the manual path, CDate here reads the whole
                                                        ' timestamp, time included, and compares it with
                                                        ' DataInicialImportacaoDePedidos.
                                                        If Processa And Not PedidoJaProcessado(order.id.Trim, "H", order.id.Trim, proc) And CDate(order.createdAt) >= DataInicialImportacaoDePedidos Then

                                                            ' Processar starts True and is cleared only by the
                                                            ' blocked-customer test. DPedido and DAprov are
                                                            ' never assigned in this path and keep the default
                                                            ' Date value when the rejection log below prints
                                                            ' them.
                                                            Dim Processar As Boolean = True

                                                            Dim DPedido As Date
                                                            Dim DAprov As Date
                                                            DPedido = Nothing
                                                            DAprov = Nothing

                                                            ' TextoCliente and CodCliente stay empty unless the
                                                            ' customer is blocked. They then carry the rejection
                                                            ' text and the reason code into the log, the grid,
                                                            ' the record and the cancellation below.
                                                            Dim TextoCliente As String = ""
                                                            Dim CodCliente As String = ""

                                                            ' Logged before the mapping, so the attempt is on
                                                            ' record even if the mapping throws into the Catch.
                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Orders", "", mCstr(order.id).Trim, "Pedido a Processar", "", mCstr(order.id).Trim, "", "", "", "", "", "", "", "", "", "")

                                                            Dim xentrega As New Entrega
                                                            Dim TMovEntra As New List(Of MovEntra)
                                                            Dim xCliente As New Clientes

                                                            ' Maps the fetched order onto the three local
                                                            ' objects, exactly as in the manual path.
                                                            e.RetornaEntregaIFoodMerchant(order, xentrega, TMovEntra, xCliente, Nothing)

                                                            If Processar Then
                                                                ' A mapped customer with SITUACAO "I" turns the
                                                                ' order into a rejection with code "507". The text
                                                                ' names the customer's code and name.
                                                                If xCliente IsNot Nothing AndAlso xCliente.SITUACAO = "I" Then
                                                                    Processar = False
                                                                    TextoCliente = "Pedido Rejeitado Devido à Cliente - " & xCliente.CODIGO.ToString.Trim & " - " & xCliente.NOME & " Bloqueado Pela Loja"
                                                                    CodCliente = "507"
                                                                End If
                                                            End If
                                                            If Processar = True Then
                                                                ' The sound loops in the background while the
                                                                ' decision is pending. It is stopped right after the
                                                                ' decision, whether that came from the dialog or
                                                                ' from automatic approval; without the file the
                                                                ' dialog simply opens silently.
                                                                If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                                                    My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                                End If

                                                                Dim rcode As Integer = 0
                                                                ' With AprovacaoAutomaticaIntegracao the dialog is
                                                                ' skipped and the order counts as accepted.
                                                                If AprovacaoAutomaticaIntegracao = True Then
                                                                    rcode = DialogResult.OK
                                                                Else
                                                                    ' The operator sees the mapped delivery, items and
                                                                    ' customer. Any result other than OK, including
                                                                    ' closing the window, is handled as a rejection
                                                                    ' below.
                                                                    Dim FormExibirPedido As New FrmExibePedido
                                                                    FormExibirPedido.Text = "Pedido IFood Merchant"
                                                                    FormExibirPedido.XEntrega = xentrega
                                                                    FormExibirPedido.TMoventra = TMovEntra
                                                                    FormExibirPedido.XCliente = xCliente

                                                                    ' For these two store codes the dialog opens
                                                                    ' minimized and with no owner window. All other
                                                                    ' stores get a modal dialog owned by this form.
                                                                    If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                        FormExibirPedido.WindowState = FormWindowState.Minimized
                                                                        rcode = FormExibirPedido.ShowDialog()
                                                                    Else

                                                                        rcode = FormExibirPedido.ShowDialog(Me)
                                                                    End If
                                                                    FormExibirPedido.Dispose()

                                                                End If
                                                                My.Computer.Audio.Stop()

                                                                If rcode = DialogResult.OK Then

                                                                    ' Acceptance is logged before any local write, so an
                                                                    ' accepted order whose insert later fails still
                                                                    ' shows this line.
                                                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v3.0-" & MerchantsId, 3, "Orders", "", mCstr(order.id).Trim, "Pedido Aceito", "", mCstr(order.id).Trim, "", "", "", "", "", "", "", "", "", "")

                                                                    ' Indoor table orders go to a table/card instead of
                                                                    ' a delivery. This needs an indoor block whose mode
                                                                    ' is "TABLE" after trim and upper-case, and a table
                                                                    ' number in xentrega.Mesa that contains digits; CLng
                                                                    ' converts that number for the card lookup.
                                                                    If order.indoor IsNot Nothing AndAlso order.indoor.mode.trim.toupper = "TABLE" AndAlso RetornaSomenteNumero(xentrega.Mesa).Length > 0 Then
                                                                        Dim cartao As New Cartao
                                                                        cartao = cartao.RetornaCartao(CLng(xentrega.Mesa))
                                                                        ' When no card is found for the table, nothing is
                                                                        ' written, shown, confirmed or acknowledged for this
                                                                        ' event.
                                                                        If cartao.CARTAO.Length > 0 Then
                                                                            Dim LProd As String = ""
                                                                            ' Each mapped item becomes one card entry. The card
                                                                            ' key is cartao.CARTAO followed by the sequence
                                                                            ' passed through ColocaEspaco with 4. Commission is
                                                                            ' "S" only when both the card and the item allow it.
                                                                            ' HORA keeps the first five characters of
                                                                            ' TimeString, that is "HH:mm". The order id goes
                                                                            ' into IdLanctoAppIntegracao.
                                                                            For Each pro In TMovEntra
                                                                                Dim lancamentos As New Termin1

                                                                                lancamentos.aplicacao = "I"
                                                                                lancamentos.CANCELA = ""
                                                                                lancamentos.CARTAO = cartao.CARTAO & ColocaEspaco(cartao.SEQUENCIA.ToString.Trim, 4)
                                                                                lancamentos.CODLOJA = cartao.CODLOJA
                                                                                If cartao.COMISSAO = "S" And pro.Comissao = "S" Then
                                                                                    lancamentos.COMISSAO = "S"
                                                                                Else
                                                                                    lancamentos.COMISSAO = "N"
                                                                                End If
                                                                                lancamentos.COZA = pro.COZA
                                                                                lancamentos.COZB = pro.COZB
                                                                                lancamentos.COZC = pro.COZC
                                                                                lancamentos.DEPART = pro.DEPART
                                                                                lancamentos.FINALIDADE = "VENDA"
                                                                                lancamentos.FISCAL = pro.FISCAL
                                                                                lancamentos.FUNCIONAR = Operador
                                                                                lancamentos.HORA = Mid(TimeString, 1, 5)
                                                                                lancamentos.IMPRA = pro.IMPRA
                                                                                lancamentos.IMPRB = pro.IMPRB
                                                                                lancamentos.IMPRC = pro.IMPRC
                                                                                lancamentos.IMPRESSO = pro.IMPRESSO
                                                                                lancamentos.IMPRESSE = pro.IMPRESSE
                                                                                lancamentos.IMPRESSI = pro.IMPRESSI
                                                                                lancamentos.MAIOR = pro.MAIOR
                                                                                lancamentos.MESA = cartao.CARTAO
                                                                                lancamentos.NOMEPROD = pro.NOMEPROD
                                                                                lancamentos.NOMEVENDED = NomeOperador
                                                                                lancamentos.NroImpressao = "0"
                                                                                lancamentos.OBS = pro.OBS
                                                                                lancamentos.PROD = pro.PRODUTO
                                                                                lancamentos.QUANT = pro.QUANT
                                                                                lancamentos.TIPO = "C"
                                                                                lancamentos.USOIMP1 = "P"
                                                                                lancamentos.USOIMP2 = "P"
                                                                                lancamentos.VALOBS = pro.VALOBS
                                                                                lancamentos.VALOR = pro.VALOR
                                                                                lancamentos.VALORREAL = pro.VALOR
                                                                                lancamentos.DESCONTO = ""
                                                                                lancamentos.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                lancamentos.IdLanctoAppIntegracao = order.id

                                                                                ' Ids of the inserted entries are collected as a
                                                                                ' comma list; an entry whose insert returns zero or
                                                                                ' less is skipped without notice. Example: returns
                                                                                ' of 15, 0 and 17 give "15,17".
                                                                                Dim id As Long = lancamentos.InsereTermin1(lancamentos, Nothing, False)
                                                                                If id > 0 Then
                                                                                    If LProd.Trim.Length > 0 Then
                                                                                        LProd = LProd & "," & id.ToString.Trim
                                                                                    Else
                                                                                        LProd = id.ToString.Trim
                                                                                    End If
                                                                                End If
                                                                            Next


                                                                            ' The kitchen print is sent only when at least one
                                                                            ' entry was inserted, and only for those entries.
                                                                            If LProd.Trim.Length > 0 Then
                                                                                Dim PrtCozinha As New Termin1
                                                                                PrtCozinha.ImprimeProdutosCozinha(LProd)
                                                                            End If

                                                                            ' Acknowledged once the card entries are written.
                                                                            ' The row has delivery id 0, the table number in the
                                                                            ' number column, type "T" and the order body in
                                                                            ' column 15. Column 12 holds the event's orderId, so
                                                                            ' later status events can find the row.
                                                                            ListaIds.Add(r)
                                                                            DataGridView1.Rows.Add(False, "IFoodMerchant", "Integrada", 0, "OK", " ", " ", "OK", xentrega.Mesa, Now.ToShortDateString & " " & Now.ToLongTimeString, order.id, " ", r.orderId, False, "T", ArqJson)
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                                            ' Records the integration with situation "T" and
                                                                            ' entry type "T". The event id goes in Arquivo, the
                                                                            ' event's orderId in Code, and the order id in
                                                                            ' IdDelivery and IdPedidoIFood. The table number
                                                                            ' goes in NumEntrega and IdEntrega stays 0.
                                                                            Dim xIFoodMerchant As New IFood
                                                                            xIFoodMerchant.Arquivo = mCstr(r.id).Trim
                                                                            xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                                            xIFoodMerchant.Motivo = ""
                                                                            xIFoodMerchant.NumEntrega = xentrega.Mesa
                                                                            xIFoodMerchant.PastaLeitura = ""
                                                                            xIFoodMerchant.Situacao = "T"
                                                                            xIFoodMerchant.IdEntrega = 0
                                                                            xIFoodMerchant.AppDelivery = "H"
                                                                            xIFoodMerchant.Code = r.orderId.Trim
                                                                            xIFoodMerchant.IdDelivery = order.id.Trim
                                                                            xIFoodMerchant.IdPedidoIFood = order.id.Trim
                                                                            xIFoodMerchant.TipoLcto = "T"
                                                                            xIFoodMerchant.JSon = ArqJson
                                                                            xIFoodMerchant.InsereIFood(xIFoodMerchant)


                                                                            ' Confirms the order on the merchant API only after
                                                                            ' the local writes. The response is only logged as
                                                                            ' OK or ERRO; a failed confirmation undoes neither
                                                                            ' the card entries nor the record, and the event is
                                                                            ' still acknowledged.
                                                                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                                                            Dim ClientIf As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & mCstr(r.orderId.Trim) & "/confirm")
                                                                            Dim requestConfirma As New RestRequest(Method.POST)
                                                                            requestConfirma.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                                                                            Dim responseConfirma As IRestResponse = ClientIf.Execute(requestConfirma)
                                                                            If responseConfirma.StatusCode >= 200 And responseConfirma.StatusCode <= 205 Then
                                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 4, "Orders", "", mCstr(order.id.Trim), "statuses", "integration", "OK", "status", "", responseConfirma.StatusCode.ToString, "", "", "", "", "", "", "")
                                                                            Else
                                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 4, "Orders", "", mCstr(order.id.Trim), "statuses", "integration", "ERRO", "status", "", responseConfirma.StatusCode.ToString, "", "", "", "", "", "", "")
                                                                            End If

                                                                        End If
                                                                    Else
                                                                        ' Delivery insert with the same arguments as the
                                                                        ' manual import except the first Boolean, which is
                                                                        ' False here. Ln receives the delivery number and
                                                                        ' Iln the id.
                                                                        Dim Ln As Long = 0
                                                                        Dim Iln As Long = 0
                                                                        Iln = xentrega.InsereEntrega(xentrega, Ln, TMovEntra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False)

                                                                        ' As in the manual path, only a positive number
                                                                        ' counts as success.
                                                                        If Ln > 0 Then

                                                                            ListaIds.Add(r)
                                                                            ' Logs the new delivery number under "Nº Entrega"
                                                                            ' against the order id.
                                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v3.0-" & MerchantsId, 3, "Orders", "", mCstr(order.id).Trim, "Pedido Gravado", "", mCstr(order.id).Trim, "Nº Entrega", "", Ln.ToString, "", "", "", "", "", "", "")

                                                                            ' The new id is copied to the delivery and to every
                                                                            ' item, so the API insert below receives objects
                                                                            ' that already carry it.
                                                                            xentrega.IDENTREGA = Iln

                                                                            For Each PRT In TMovEntra
                                                                                PRT.id_entrega = Iln
                                                                            Next

                                                                            ' Type "E" row with the new delivery's id and
                                                                            ' number. Column 12 holds the event's orderId, so
                                                                            ' later status events can match it.
                                                                            DataGridView1.Rows.Add(False, "IFoodMerchant", "Integrada", Iln, "OK", " ", " ", "OK", Ln, Now.ToShortDateString & " " & Now.ToLongTimeString, order.id, " ", r.orderId, IIf(xentrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)

                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                            ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                                            ' Only for this store code is the delivery also sent
                                                                            ' through InsereEntregaAPI, after the grid row
                                                                            ' exists.
                                                                            If VCodLoja = 2204 Then
                                                                                xentrega.InsereEntregaAPI(Ln, xentrega, TMovEntra, True, False, False, False, False, False, False, False)
                                                                            End If


                                                                            ' Same record as for table orders, but with the
                                                                            ' delivery number, the id converted by mCint with 0
                                                                            ' as fallback, and entry type "E".
                                                                            Dim xIFoodMerchant As New IFood
                                                                            xIFoodMerchant.Arquivo = mCstr(r.id).Trim
                                                                            xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                                            xIFoodMerchant.Motivo = ""
                                                                            xIFoodMerchant.NumEntrega = Ln
                                                                            xIFoodMerchant.PastaLeitura = ""
                                                                            xIFoodMerchant.Situacao = "T"
                                                                            xIFoodMerchant.IdEntrega = mCint(Iln, 0)
                                                                            xIFoodMerchant.AppDelivery = "H"
                                                                            xIFoodMerchant.Code = r.orderId.Trim
                                                                            xIFoodMerchant.IdDelivery = order.id.Trim
                                                                            xIFoodMerchant.IdPedidoIFood = order.id.Trim
                                                                            xIFoodMerchant.TipoLcto = "E"
                                                                            xIFoodMerchant.JSon = ArqJson
                                                                            xIFoodMerchant.InsereIFood(xIFoodMerchant)

                                                                            ' Confirmation as for table orders. It is only
                                                                            ' logged, and its result changes nothing locally.
                                                                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                                                            Dim ClientIf As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & mCstr(r.orderId.Trim) & "/confirm")
                                                                            Dim requestConfirma As New RestRequest(Method.POST)
                                                                            requestConfirma.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)

                                                                            Dim responseConfirma As IRestResponse = ClientIf.Execute(requestConfirma)
                                                                            If responseConfirma.StatusCode >= 200 And responseConfirma.StatusCode <= 205 Then
                                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 4, "Orders", "", mCstr(order.id.Trim), "statuses", "integration", "OK", "status", "", responseConfirma.StatusCode.ToString, "", "", "", "", "", "", "")
                                                                            Else
                                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 4, "Orders", "", mCstr(order.id.Trim), "statuses", "integration", "ERRO", "status", "", responseConfirma.StatusCode.ToString, "", "", "", "", "", "", "")
                                                                            End If
                                                                        Else
                                                                            ' A failed insert is still put in the acknowledgment
                                                                            ' although nothing was stored. No confirmation is
                                                                            ' sent and no record is written; only a red row is
                                                                            ' added.
                                                                            ListaIds.Add(r)
                                                                            DataGridView1.Rows.Add(False, "IFoodMerchant", "Nao Integrada", Iln, "FALHA", " ", " ", "FALHA", Ln, Now.ToShortDateString & " " & Now.ToLongTimeString, order.id, " ", r.orderId, False, " ")
                                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Operator rejection. The event is acknowledged,
                                                                    ' logged, shown in pale red and recorded with
                                                                    ' situation "R" and a fixed motive. It is then
                                                                    ' cancelled through CancelarEntrega on the row just
                                                                    ' added, which is current, with reason code "509".
                                                                    ListaIds.Add(r)
                                                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Orders", "", mCstr(order.id).Trim, "Pedido Rejeitado", "", mCstr(order.id).Trim, "", "", "", "", "", "", "", "", "", "")
                                                                    DataGridView1.Rows.Add(False, "IFoodMerchant", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString & " " & Now.ToLongTimeString, order.id.Trim, " ", r.orderId, False, " ")
                                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed

                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                    Me.Refresh()

                                                                    Dim xIFoodMerchant As New IFood
                                                                    xIFoodMerchant.Arquivo = mCstr(r.id).Trim
                                                                    xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    xIFoodMerchant.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                                                    xIFoodMerchant.NumEntrega = 0
                                                                    xIFoodMerchant.PastaLeitura = ""
                                                                    xIFoodMerchant.Situacao = "R"
                                                                    xIFoodMerchant.IdEntrega = 0
                                                                    xIFoodMerchant.AppDelivery = "H"
                                                                    xIFoodMerchant.Code = r.orderId.Trim
                                                                    xIFoodMerchant.IdDelivery = mCstr(order.id.Trim)
                                                                    xIFoodMerchant.IdPedidoIFood = mCstr(order.id.Trim)
                                                                    xIFoodMerchant.InsereIFood(xIFoodMerchant)
                                                                    CancelarEntrega(DataGridView1.CurrentRow.Index, "Pedido Rejeitado Com Senha Pelo Operador", "IFoodMerchant", False, False, "509")
                                                                End If
                                                            Else
                                                                ' Blocked-customer rejection, handled like the
                                                                ' operator rejection but with TextoCliente as motive
                                                                ' and remark and CodCliente as the reason code. For
                                                                ' "507" the log's extra field prints DPedido and
                                                                ' DAprov. Unlike the operator-rejection record, this
                                                                ' record sets no Code.
                                                                ListaIds.Add(r)
                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Orders", "", mCstr(order.id).Trim, "Pedido Rejeitado", "", mCstr(order.id).Trim, TextoCliente, IIf(CodCliente = "507", "DataHoraPedido=" & DPedido.ToString & " < DataHoraProcura=" & DAprov.ToString, IIf(CodCliente = "508", CStr(xCliente.CODIGO) & " - " & xCliente.NOME & " - Cliente Inativo", "")), "", "", "", "", "", "", "", "")
                                                                DataGridView1.Rows.Add(False, "IFoodMerchant", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString & " " & Now.ToLongTimeString, order.id.Trim, TextoCliente, r.orderId, False, " ")
                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                Me.Refresh()

                                                                Dim xIFoodMerchant As New IFood
                                                                xIFoodMerchant.Arquivo = mCstr(r.id).Trim
                                                                xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                                xIFoodMerchant.Motivo = TextoCliente
                                                                xIFoodMerchant.NumEntrega = 0
                                                                xIFoodMerchant.PastaLeitura = ""
                                                                xIFoodMerchant.Situacao = "R"
                                                                xIFoodMerchant.IdEntrega = 0
                                                                xIFoodMerchant.AppDelivery = "H"
                                                                xIFoodMerchant.IdDelivery = mCstr(order.id.Trim)
                                                                xIFoodMerchant.IdPedidoIFood = mCstr(order.id.Trim)
                                                                xIFoodMerchant.InsereIFood(xIFoodMerchant)

                                                                CancelarEntrega(DataGridView1.CurrentRow.Index, TextoCliente, "IFoodMerchant", False, False, CodCliente)


                                                            End If
                                                        Else

                                                            ' Reached when the first filter refused the order.
                                                            ' The same tests are repeated with AndAlso and
                                                            ' without proc. If they fail again, the event is
                                                            ' acknowledged; an order that passes this time is
                                                            ' left out of the acknowledgment, and nothing else
                                                            ' is done with it.
                                                            If (mCstr(order.salesChannel).Trim.ToUpper = "IFOOD" Or mCstr(order.salesChannel).Trim.ToUpper = "DIGITAL_CATALOG" Or mCstr(order.salesChannel).Trim.ToUpper = "INDOOR" Or mCstr(order.salesChannel).Trim.ToUpper = "WHATSAPP") AndAlso Not PedidoJaProcessado(order.id.Trim, "H", order.id.Trim, Nothing) AndAlso CDate(order.createdAt) >= DataInicialImportacaoDePedidos Then
                                                            Else
                                                                ListaIds.Add(r)
                                                            End If

                                                        End If

                                                    Catch ex As Exception
                                                        ' Any exception during this one order is shown with
                                                        ' its message in the remark column, and the event is
                                                        ' acknowledged.
                                                        ListaIds.Add(r)
                                                        DataGridView1.Rows.Add(False, "IFoodMerchant", "Nao Integrada", "", "Falha", " ", " ", "Falha", "", Now.ToShortDateString & " " & Now.ToLongTimeString, order.id, ex.Message, r.orderId, False, " ")
                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Me.Refresh()


                                                    End Try

                                                Else
                                                    ListaIds.Add(r)
                                                End If
                                            Else
                                                ' A 401 on the order fetch leaves the event out of
                                                ' the acknowledgment and, unlike the status and
                                                ' polling calls, does not mark the token for
                                                ' renewal. Any other error is logged and
                                                ' acknowledged.
                                                If responseS.StatusCode <> Net.HttpStatusCode.Unauthorized Then
                                                    ListaIds.Add(r)
                                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Orders", "", mCstr(r.orderId).Trim, "Status", "", responseS.StatusCode.ToString, "", "", "", "", "", "", "", "", "", "")
                                                End If
                                            End If

                                        ElseIf r.code = "HSD" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 And PedidoJaProcessado(r.orderId.Trim, "H", "", Nothing) Then
                                            ListaIds.Add(r)
                                            Dim DetEntrega As New Entrega
                                            ' Looks up the local delivery by the order id passed
                                            ' as the fourth argument. If no number is found,
                                            ' nothing more is done.
                                            DetEntrega = DetEntrega.RetornaEntrega(0, 0, Nothing, r.orderId.Trim)
                                            If DetEntrega.NUMERO > 0 Then
                                                ' Serializing the generic event and reading it back
                                                ' as HandShakeDispute gives typed access to the
                                                ' dispute fields of the same JSON.
                                                Dim Neg As IFoodMerchantAPI.HandShakeDispute = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.HandShakeDispute)(JsonConvert.SerializeObject(r))

                                                ' A dispute already recorded is skipped: its id is
                                                ' checked with PedidoJaProcessado and is stored as
                                                ' IdDelivery below. The terms are joined with And,
                                                ' so the check runs even for a blank dispute id.
                                                If Neg.metadata.disputeId.Trim.Length > 0 And Not PedidoJaProcessado(Neg.metadata.disputeId.Trim, "H", Neg.metadata.disputeId.Trim, Nothing) Then
                                                    ' Type "N" row. The dispute id fills both the order
                                                    ' column and match column 12, so order status
                                                    ' events, which compare against order ids, do not
                                                    ' touch it.
                                                    DataGridView1.Rows.Add(False, "IFoodMerchant", "Negociação", DetEntrega.IDENTREGA, "OK", " ", " ", "OK", DetEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToLongTimeString, Neg.metadata.disputeId.Trim, " ", Neg.metadata.disputeId.Trim, False, "N", ArqJson)
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()

                                                    ' Records the dispute with situation "N". The event
                                                    ' id goes in Arquivo, the order id in Code and the
                                                    ' dispute id in IdDelivery and IdPedidoIFood, and
                                                    ' the event itself is stored as JSON. The record is
                                                    ' written before the operator answers.
                                                    Dim xIFoodMerchant As New IFood
                                                    xIFoodMerchant.Arquivo = mCstr(r.id).Trim
                                                    xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                    xIFoodMerchant.Motivo = ""
                                                    xIFoodMerchant.NumEntrega = DetEntrega.NUMERO
                                                    xIFoodMerchant.PastaLeitura = ""
                                                    xIFoodMerchant.Situacao = "N"
                                                    xIFoodMerchant.IdEntrega = DetEntrega.IDENTREGA
                                                    xIFoodMerchant.AppDelivery = "H"
                                                    xIFoodMerchant.Code = r.orderId.Trim
                                                    xIFoodMerchant.IdDelivery = Neg.metadata.disputeId.Trim
                                                    xIFoodMerchant.IdPedidoIFood = Neg.metadata.disputeId.Trim
                                                    xIFoodMerchant.TipoLcto = "T"
                                                    xIFoodMerchant.JSon = JsonConvert.SerializeObject(r)
                                                    xIFoodMerchant.InsereIFood(xIFoodMerchant)


                                                    ' The dialog result picks the answer: OK accepts, No
                                                    ' rejects and Yes sends an alternative. Any other
                                                    ' result sends nothing.
                                                    Dim respNegociacao As DialogResult = New FrmNegociacao With {.ObjNegociacao = Neg}.ShowDialog(Me)
                                                    If respNegociacao = DialogResult.OK Then
                                                        Dim client1 As New RestClient
                                                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                                        client1 = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/disputes/" & mCstr(Neg.metadata.disputeId).Trim & "/accept")
                                                        Dim requestNeg As New RestRequest(Method.POST)
                                                        Dim UsrResp As New IFoodMerchantAPI.RespostaAceitarProposta
                                                        requestNeg.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                                        ' The accept body always carries reason
                                                        ' "HIGH_STORE_DEMAND". Only detailReason varies:
                                                        ' MensagemRespostaNegociacao when it is non-blank,
                                                        ' otherwise a fixed thanks text.
                                                        UsrResp.reason = "HIGH_STORE_DEMAND"
                                                        If MensagemRespostaNegociacao.Trim.Length > 0 Then
                                                            UsrResp.detailReason = MensagemRespostaNegociacao.Trim
                                                        Else
                                                            UsrResp.detailReason = "Agradecemos A Preferencia"
                                                        End If
                                                        ' With ParameterType.RequestBody and
                                                        ' "application/json" as the name, RestSharp sends
                                                        ' the serialized object as the JSON body. The
                                                        ' reject, alternative and acknowledgment requests
                                                        ' use the same pattern.
                                                        requestNeg.AddParameter("application/json", JsonConvert.SerializeObject(UsrResp), ParameterType.RequestBody)

                                                        Dim response2 As IRestResponse = client1.Execute(requestNeg)
                                                        ' VB gives And higher precedence than Or, so this
                                                        ' reads (200 to 205) Or 422. A 422 is treated like
                                                        ' success, so the exchange is saved and logged as
                                                        ' done.
                                                        If response2.StatusCode >= 200 And response2.StatusCode <= 205 Or response2.StatusCode = CType(422, Net.HttpStatusCode) Then
                                                            If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant\Negociacao")
                                                            End If
                                                            If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                ' Saves the event JSON immediately followed by the
                                                                ' response body on one line. The file is named by
                                                                ' the current date and time, as in the event log.
                                                                Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\Negociacao" & "\HSD_" & Now.ToShortDateString.Trim().Replace("/", "") & Now.ToLongTimeString.Trim().Replace(":", "") & ".Json", True)
                                                                    sw.WriteLine(JsonConvert.SerializeObject(r) & response2.Content)
                                                                    sw.Close()
                                                                End Using
                                                            End If

                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSD", 1, "Negociação Aceita- ", "id: " & mCstr(r.id).Trim & " - " & UsrResp.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSD - Negociação Aceita- id: " & mCstr(r.id).Trim & " - " & UsrResp.reason)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        Else
                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSD", 1, "Negociação Aceita- ", "id: " & mCstr(r.id).Trim & " - " & UsrResp.reason, "Erro - ", response2.StatusCode & " - " & response2.StatusDescription, "", "", "", "", "", "", "", "", "", "", "", "")
                                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSD - Negociação Aceita- id: " & mCstr(r.id).Trim & " - " & UsrResp.reason & " - Erro - " & response2.StatusCode & " - " & response2.StatusDescription)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If
                                                    ElseIf respNegociacao = DialogResult.No Then
                                                        Dim client1 As New RestClient
                                                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                                        ' Reject request with a fixed reason text. Its
                                                        ' result is handled the same way as the accept's.
                                                        client1 = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/disputes/" & mCstr(Neg.metadata.disputeId).Trim & "/reject")
                                                        Dim requestNeg As New RestRequest(Method.POST)
                                                        Dim UsrResp As New IFoodMerchantAPI.RespostaRejeitarProposta
                                                        UsrResp.reason = "Infelizmente Não Podemos Aceitar. Agradecemos a Preferencia"
                                                        requestNeg.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                                        requestNeg.AddParameter("application/json", JsonConvert.SerializeObject(UsrResp), ParameterType.RequestBody)
                                                        Dim response2 As IRestResponse = client1.Execute(requestNeg)
                                                        If response2.StatusCode >= 200 And response2.StatusCode <= 205 Or response2.StatusCode = CType(422, Net.HttpStatusCode) Then
                                                            If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant\Negociacao")
                                                            End If
                                                            If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\Negociacao" & "\HSD_" & Now.ToShortDateString.Trim().Replace("/", "") & Now.ToLongTimeString.Trim().Replace(":", "") & ".Json", True)
                                                                    sw.WriteLine(JsonConvert.SerializeObject(r) & response2.Content)
                                                                    sw.Close()
                                                                End Using
                                                            End If

                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSD", 1, "Negociação Recusada- ", "id: " & mCstr(r.id).Trim & " - " & UsrResp.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSD - Negociação Recusada- id: " & mCstr(r.id).Trim & " - " & UsrResp.reason)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        Else
                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSD", 1, "Negociação Recusada- ", "id: " & mCstr(r.id).Trim & " - " & UsrResp.reason, "Erro - ", response2.StatusCode & " - " & response2.StatusDescription, "", "", "", "", "", "", "", "", "", "", "", "")
                                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSD - Negociação Recusada- id: " & mCstr(r.id).Trim & " - " & UsrResp.reason & " - Erro - " & response2.StatusCode & " - " & response2.StatusDescription)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If

                                                    ElseIf respNegociacao = DialogResult.Yes Then
                                                        Dim client1 As New RestClient
                                                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                                        ' Alternative proposal. The path uses
                                                        ' XRespostaDaNegociacao.IdDaNegociacao, and the body
                                                        ' is XRespostaDaNegociacao serialized whole; both
                                                        ' come from shared state this method does not set.
                                                        client1 = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/disputes/" & mCstr(Neg.metadata.disputeId).Trim & "/alternatives/" & XRespostaDaNegociacao.IdDaNegociacao)
                                                        Dim requestNeg As New RestRequest(Method.POST)
                                                        Dim UsrResp As New IFoodMerchantAPI.RetornoProposta
                                                        UsrResp.type = XRespostaDaNegociacao.type
                                                        UsrResp.metadata = XRespostaDaNegociacao.metadata
                                                        requestNeg.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                                        requestNeg.AddParameter("application/json", JsonConvert.SerializeObject(XRespostaDaNegociacao), ParameterType.RequestBody)
                                                        Dim response2 As IRestResponse = client1.Execute(requestNeg)
                                                        ' Unlike the accept and the reject, a failed
                                                        ' proposal is neither logged nor shown.
                                                        If response2.StatusCode >= 200 And response2.StatusCode <= 205 Or response2.StatusCode = CType(422, Net.HttpStatusCode) Then
                                                            If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant\Negociacao")
                                                            End If
                                                            If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant\Negociacao") Then
                                                                Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\Negociacao" & "\HSD_" & Now.ToShortDateString.Trim().Replace("/", "") & Now.ToLongTimeString.Trim().Replace(":", "") & ".Json", True)
                                                                    sw.WriteLine(JsonConvert.SerializeObject(r) & response2.Content)
                                                                    sw.Close()
                                                                End Using
                                                            End If
                                                            ' Summary text for the log. Amounts are text in
                                                            ' cents, split before the last two digits: "1590"
                                                            ' becomes "15" & "," & "90", giving "R$ 15,90", and
                                                            ' "90" becomes ",90". ADDITIONAL_TIME uses the
                                                            ' minutes field; any other type is written as 30
                                                            ' extra minutes.
                                                            Dim LinhaNeg As String = ""
                                                            If XRespostaDaNegociacao.type = "REFUND" Then
                                                                If XRespostaDaNegociacao.metadata IsNot Nothing AndAlso XRespostaDaNegociacao.metadata.amount IsNot Nothing Then
                                                                    LinhaNeg = "Reembolso: R$ " & Mid(XRespostaDaNegociacao.metadata.amount.value.Trim, 1, XRespostaDaNegociacao.metadata.amount.value.Trim.Length - 2) & "," & Microsoft.VisualBasic.Right(XRespostaDaNegociacao.metadata.amount.value.Trim, 2)
                                                                End If
                                                            ElseIf XRespostaDaNegociacao.type = "BENEFIT" Then

                                                                If XRespostaDaNegociacao.metadata IsNot Nothing AndAlso XRespostaDaNegociacao.metadata.amount IsNot Nothing Then
                                                                    LinhaNeg = "Beneficio: R$ " & Mid(XRespostaDaNegociacao.metadata.amount.value.Trim, 1, XRespostaDaNegociacao.metadata.amount.value.Trim.Length - 2) & "," & Microsoft.VisualBasic.Right(XRespostaDaNegociacao.metadata.amount.value.Trim, 2)
                                                                End If
                                                            ElseIf XRespostaDaNegociacao.type = "ADDITIONAL_TIME" Then
                                                                LinhaNeg = "Tempo Adicional " & XRespostaDaNegociacao.metadata.additionalTimeInMinutes & " Minutos"
                                                            Else
                                                                LinhaNeg = "Tempo Adicional 30 Minutos"
                                                            End If

                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSD", 1, "Proposta Negociação- ", "id: " & mCstr(r.id).Trim & " - " & LinhaNeg, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSD - Negociação Recusada- id: " & mCstr(r.id).Trim & " - " & LinhaNeg)
                                                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                            Me.Refresh()
                                                        End If

                                                    End If
                                                End If
                                            End If

                                        ElseIf r.code = "HSS" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 And PedidoJaProcessado(r.orderId.Trim, "H", "", Nothing) Then
                                            ListaIds.Add(r)
                                            Dim Neg As New IFoodMerchantAPI.HandshakeSettlement
                                            Neg.id = mCstr(r.id)
                                            Neg.code = mCstr(r.code)
                                            Neg.createdAt = mCstr(r.createdAt)
                                            Neg.fullcode = mCstr(r.fullCode)
                                            Neg.merchantId = mCstr(r.merchantId)
                                            Neg.OrderId = mCstr(r.orderId)
                                            Neg.receivedAt = mCstr(r.receivedAt)
                                            Neg.reason = mCstr(r.reason)
                                            Dim meta As New IFoodMerchantAPI.metadata
                                            meta.disputeId = r.metadata.disputeId
                                            meta.Status = r.metadata.Status
                                            Neg.metadata = meta


                                            ' The settlement status, trimmed and upper-cased,
                                            ' picks the log text. ACCEPTED, REJECTED, EXPIRED and
                                            ' ALTERNATIVE_REPLIED are recognised; any other status
                                            ' is acknowledged without a log line.
                                            If Neg.metadata.Status.Trim.ToUpper = "ACCEPTED" Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSS", 1, "Proposta Negociação Aceita- ", "id: " & mCstr(r.id).Trim & " - " & Neg.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSS - Negociação Aceita- id: " & mCstr(r.id).Trim & " - " & Neg.reason)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Me.Refresh()

                                            ElseIf Neg.metadata.Status.Trim.ToUpper = "REJECTED" Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSS", 1, "Proposta Negociação Recusada- ", "id: " & mCstr(r.id).Trim & " - " & Neg.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSS - Negociação Recusada- id: " & mCstr(r.id).Trim & " - " & Neg.reason)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                            ElseIf Neg.metadata.Status.Trim.ToUpper = "EXPIRED" Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSS", 1, "Proposta Negociação Expirada- ", "id: " & mCstr(r.id).Trim & " - " & Neg.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSS - Negociação Expirada- id: " & mCstr(r.id).Trim & " - " & Neg.reason)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                            ElseIf Neg.metadata.Status.Trim.ToUpper = "ALTERNATIVE_REPLIED" Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "HSS", 1, "Proposta Negociação Alternativa- ", "id: " & mCstr(r.id).Trim & " - " & Neg.reason, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                                DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "HSS - Proposta Negociação Alternativa- id: " & mCstr(r.id).Trim & " - " & Neg.reason)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                            End If

                                        ElseIf r.code = "CLT" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            Dim responseS As IRestResponse
                                            Dim clientS As New RestClient
                                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                            clientS = New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" & mCstr(r.orderId).Trim)
                                            Dim requestS As New RestRequest(Method.GET)
                                            requestS.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                            responseS = clientS.Execute(requestS)
                                            If responseS.StatusCode >= 200 And responseS.StatusCode <= 205 Then
                                                ListaIds.Add(r)
                                                ArqJson = responseS.Content

                                                Dim nomeAr As String = ""
                                                Dim it As Integer = 0
                                                If Mid(ArqJson, 1, 1) <> "[" Then
                                                    it = 8
                                                Else
                                                    it = 9
                                                End If
                                                While True
                                                    If Mid(ArqJson, it, 1) = Chr(34) Then
                                                        Exit While
                                                    Else
                                                        If RetornaSomenteNumeroLetra(Mid(ArqJson, it, 1)).Length > 0 Then
                                                            nomeAr = nomeAr & Mid(ArqJson, it, 1)
                                                        End If
                                                    End If
                                                    it = it + 1
                                                End While


                                                ' Same parsing as in the PLC branch.
                                                Dim order As New IFoodMerchantAPI.Order
                                                Dim LOrder As List(Of IFoodMerchantAPI.Order)
                                                If ArqJson.IndexOf(vbNewLine) > 0 Then
                                                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbNewLine))
                                                    order = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.Order)(ArqJson)
                                                ElseIf Mid(ArqJson, 1, 1) = "[" Then
                                                    LOrder = JsonConvert.DeserializeObject(Of List(Of IFoodMerchantAPI.Order))(ArqJson)
                                                    If LOrder.Count > 0 Then
                                                        order = LOrder(0)
                                                    End If
                                                Else
                                                    order = JsonConvert.DeserializeObject(Of IFoodMerchantAPI.Order)(ArqJson)
                                                End If
                                                ' Only a non-blank pickup code in the delivery block
                                                ' is logged and then stored with AlterarCodigoColeta
                                                ' against the event's order id.
                                                If order IsNot Nothing AndAlso order.delivery IsNot Nothing AndAlso mCstr(order.delivery.pickupcode).Trim.Length > 0 Then


                                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0- COLLECTED - Codigo Coleta: " & order.delivery.pickupcode.Trim, 3, "Orders", "", mCstr(r.orderId).Trim, "Status", "", responseS.StatusCode.ToString, "", "", "", "", "", "", "", "", "", mCstr(r.orderId).Trim)

                                                    Dim xent As New Entrega
                                                    xent.AlterarCodigoColeta(order.delivery.pickupcode.Trim, mCstr(r.orderId).Trim)


                                                End If

                                            End If

                                        ElseIf r.code = "CON" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ListaIds.Add(r)

                                            For Each row2 As DataGridViewRow In DataGridView1.Rows
                                                If Not row2.Cells(1).Value Is Nothing AndAlso row2.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row2.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row2.Cells(2).Value.ToString.Trim.ToUpper <> "FINALIZADA" Then
                                                    Dim xIFood As New IFood
                                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                    xIFood.Situacao = "F"
                                                    xIFood.AppDelivery = "H"
                                                    xIFood.IdEntrega = mCint(row2.Cells(3).Value, 0)
                                                    xIFood.Code = mCstr(r.id.Trim)
                                                    If xIFood.AtualizarIFood(xIFood) Then
                                                        InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Concluida", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                        row2.Cells(2).Value = "Finalizada"
                                                    End If
                                                End If
                                            Next
                                        ElseIf r.code = "CFM" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CFM: same matching, with situation "D". Unlike CON,
                                            ' the row becomes "Confirmada" whether or not the
                                            ' update succeeds. Each matching row is then offered
                                            ' to the automatic table/card transfer, under the same
                                            ' setting as in the manual import.
                                            ListaIds.Add(r)
                                            For Each row2 As DataGridViewRow In DataGridView1.Rows
                                                If Not row2.Cells(1).Value Is Nothing AndAlso row2.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row2.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row2.Cells(2).Value.ToString.Trim.ToUpper <> "CONFIRMADA" Then
                                                    Dim xIFood As New IFood
                                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                    xIFood.Situacao = "D"
                                                    xIFood.AppDelivery = "H"
                                                    xIFood.IdEntrega = mCint(row2.Cells(3).Value, 0)
                                                    xIFood.Code = mCstr(r.id.Trim)
                                                    If xIFood.AtualizarIFood(xIFood) Then
                                                        InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Confirmada", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                    End If
                                                    row2.Cells(2).Value = "Confirmada"
                                                    If VTransferenciaAutomaticaEntregaParaMesaCartao = "S" And VNumeroInicialMesaCartaoTransferenciaAutomaticaEntrega > 0 And VNumeroFinalMesaCartaoTransferenciaAutomaticaEntrega > 0 Then

                                                        TransferenciaAutomaticaParaMesaCartao(row2.Index)

                                                    End If
                                                End If
                                            Next
                                        ElseIf r.code = "DSP" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' DSP: same matching, with situation "E". The update
                                            ' result is ignored; the row becomes "Expedida" and
                                            ' cells 0 to 12 turn lime.
                                            ListaIds.Add(r)
                                            For Each row2 As DataGridViewRow In DataGridView1.Rows
                                                If Not row2.Cells(1).Value Is Nothing AndAlso row2.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row2.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row2.Cells(2).Value.ToString.Trim.ToUpper <> "EXPEDIDA" Then
                                                    Dim xIFood As New IFood
                                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                    xIFood.Situacao = "E"
                                                    xIFood.AppDelivery = "H"
                                                    xIFood.IdEntrega = mCint(row2.Cells(3).Value, 0)
                                                    xIFood.Code = mCstr(r.id.Trim)
                                                    xIFood.AtualizarIFood(xIFood)
                                                    row2.Cells(2).Value = "Expedida"
                                                    row2.Cells(0).Style.BackColor = Color.Lime
                                                    row2.Cells(1).Style.BackColor = Color.Lime
                                                    row2.Cells(2).Style.BackColor = Color.Lime
                                                    row2.Cells(3).Style.BackColor = Color.Lime
                                                    row2.Cells(4).Style.BackColor = Color.Lime
                                                    row2.Cells(5).Style.BackColor = Color.Lime
                                                    row2.Cells(6).Style.BackColor = Color.Lime
                                                    row2.Cells(7).Style.BackColor = Color.Lime
                                                    row2.Cells(8).Style.BackColor = Color.Lime
                                                    row2.Cells(9).Style.BackColor = Color.Lime
                                                    row2.Cells(10).Style.BackColor = Color.Lime
                                                    row2.Cells(11).Style.BackColor = Color.Lime
                                                    row2.Cells(12).Style.BackColor = Color.Lime
                                                End If
                                            Next


                                        ElseIf r.code = "CAN" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CAN: situation "C", but the update is keyed by the
                                            ' order id in IdDelivery instead of by delivery id.
                                            ' The log line depends on the update; the status text
                                            ' and the red cells 0 to 12 are set regardless.
                                            ListaIds.Add(r)
                                            For Each row2 As DataGridViewRow In DataGridView1.Rows
                                                If Not row2.Cells(1).Value Is Nothing AndAlso row2.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row2.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row2.Cells(2).Value.ToString.Trim.ToUpper <> "CANCELADA" Then
                                                    Dim xIFood As New IFood
                                                    xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                    xIFood.Situacao = "C"
                                                    xIFood.AppDelivery = "H"
                                                    xIFood.IdDelivery = mCstr(r.orderId.Trim)
                                                    If xIFood.AtualizarIFood(xIFood) Then
                                                        InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Cancelada", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                    End If
                                                    row2.Cells(2).Value = "Cancelada"
                                                    row2.Cells(0).Style.BackColor = Color.Red
                                                    row2.Cells(1).Style.BackColor = Color.Red
                                                    row2.Cells(2).Style.BackColor = Color.Red
                                                    row2.Cells(3).Style.BackColor = Color.Red
                                                    row2.Cells(4).Style.BackColor = Color.Red
                                                    row2.Cells(5).Style.BackColor = Color.Red
                                                    row2.Cells(6).Style.BackColor = Color.Red
                                                    row2.Cells(7).Style.BackColor = Color.Red
                                                    row2.Cells(8).Style.BackColor = Color.Red
                                                    row2.Cells(9).Style.BackColor = Color.Red
                                                    row2.Cells(10).Style.BackColor = Color.Red
                                                    row2.Cells(11).Style.BackColor = Color.Red
                                                    row2.Cells(12).Style.BackColor = Color.Red
                                                End If
                                            Next
                                        ElseIf r.code = "RTP" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' RTP, like CARF and CCD further on, is only
                                            ' acknowledged.
                                            ListaIds.Add(r)

                                        ElseIf r.code = "CAR" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CAR: the whole poll response, not just this event,
                                            ' is appended to CAR_<event id>.Json.
                                            If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant")
                                            End If
                                            If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\" & "CAR_" & r.id.Trim & ".Json", True)
                                                    sw.WriteLine(response.Content)
                                                    sw.Close()
                                                End Using
                                            End If
                                            ListaIds.Add(r)
                                            ' The cancellation is skipped when the same poll also
                                            ' carries an HSD event for this order. Example: a
                                            ' batch holding CAR and HSD for one order acknowledges
                                            ' the CAR but leaves that order's rows unchanged.
                                            Dim SemDisputa As Boolean = True
                                            For Each x In xT
                                                If x.code.Trim.ToUpper = "HSD" And x.orderId.Trim = r.orderId Then
                                                    SemDisputa = False
                                                End If
                                            Next
                                            If SemDisputa Then
                                                For Each row3 As DataGridViewRow In DataGridView1.Rows
                                                    If Not row3.Cells(1).Value Is Nothing AndAlso row3.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row3.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row3.Cells(2).Value.ToString.Trim.ToUpper <> "CANCELADA" Then
                                                        ' The defaults "509" and "Cancelado Pelo IFood"
                                                        ' apply only when the event has no metadata. With
                                                        ' metadata, both are replaced, even by blank values.
                                                        Dim ent As String = "509"
                                                        Dim motivo As String = "Cancelado Pelo IFood"
                                                        If r.metadata IsNot Nothing Then
                                                            motivo = mCstr(r.metadata.details)
                                                            ent = mCstr(r.metadata.reason_code)
                                                        End If
                                                        ' CancelarEntrega runs with both Boolean flags True.
                                                        ' The record, the red row and the log follow only
                                                        ' when it returns True. The record update is keyed
                                                        ' by the event id in IdDelivery, whereas CAN and CCR
                                                        ' use the order id.
                                                        If CancelarEntrega(row3.Index, motivo, "IFoodMerchant", True, True, ent) Then

                                                            Dim xIFoodMerchant As New IFood
                                                            xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                            xIFoodMerchant.Situacao = "C"
                                                            xIFoodMerchant.AppDelivery = "H"
                                                            xIFoodMerchant.IdDelivery = mCstr(r.id.Trim)
                                                            If xIFoodMerchant.AtualizarIFood(xIFoodMerchant) Then
                                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Cancelada IFood", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                            End If
                                                            row3.Cells(2).Value = "Cancelada"
                                                            row3.Cells(0).Style.BackColor = Color.Red
                                                            row3.Cells(1).Style.BackColor = Color.Red
                                                            row3.Cells(2).Style.BackColor = Color.Red
                                                            row3.Cells(3).Style.BackColor = Color.Red
                                                            row3.Cells(4).Style.BackColor = Color.Red
                                                            row3.Cells(5).Style.BackColor = Color.Red
                                                            row3.Cells(6).Style.BackColor = Color.Red
                                                            row3.Cells(7).Style.BackColor = Color.Red
                                                            row3.Cells(8).Style.BackColor = Color.Red
                                                            row3.Cells(9).Style.BackColor = Color.Red
                                                            row3.Cells(10).Style.BackColor = Color.Red
                                                            row3.Cells(11).Style.BackColor = Color.Red
                                                            row3.Cells(12).Style.BackColor = Color.Red
                                                        End If
                                                    End If
                                                Next


                                            End If
                                        ElseIf r.code = "CARF" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CARF is only acknowledged.
                                            ListaIds.Add(r)
                                        ElseIf r.code = "CCR" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CCR: same file save, with prefix CCR_, and the same
                                            ' HSD check as for CAR.
                                            If Not System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                System.IO.Directory.CreateDirectory(Application.StartupPath & "\IFoodMerchant")
                                            End If
                                            If System.IO.Directory.Exists(Application.StartupPath & "\IFoodMerchant") Then
                                                Using sw As IO.StreamWriter = New IO.StreamWriter(Application.StartupPath & "\IFoodMerchant\" & "CCR_" & r.id.Trim & ".Json", True)
                                                    sw.WriteLine(response.Content)
                                                    sw.Close()
                                                End Using
                                            End If
                                            ListaIds.Add(r)
                                            Dim SemDisputa As Boolean = True
                                            For Each x In xT
                                                If x.code.Trim.ToUpper = "HSD" And x.orderId.Trim = r.orderId Then
                                                    SemDisputa = False
                                                End If
                                            Next
                                            If SemDisputa Then
                                                For Each row3 As DataGridViewRow In DataGridView1.Rows
                                                    If Not row3.Cells(1).Value Is Nothing AndAlso row3.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row3.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row3.Cells(2).Value.ToString.Trim.ToUpper <> "CANCELADA" Then
                                                        Dim xentrega As New Entrega
                                                        Dim TMovEntra As New List(Of MovEntra)
                                                        Dim xCliente As New Clientes

                                                        ' Reloads the delivery from the id in column 3 and
                                                        ' the number in column 8. Both cells must hold
                                                        ' numeric text for CLng; otherwise the exception
                                                        ' reaches the outer Catch.
                                                        xentrega = xentrega.RetornaEntrega(CLng(row3.Cells(3).Value.ToString.Trim), CLng(row3.Cells(8).Value.ToString.Trim), Nothing, "")

                                                        If xentrega.IDENTREGA > 0 Then


                                                            ' Same sound as for new orders; it is stopped after
                                                            ' the decision.
                                                            If IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                                                My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                                            End If

                                                            Dim rcod As Integer = 0
                                                            ' When RejeicaoAutomaticaIntegracao is True, the
                                                            ' consumer's request is accepted without a dialog.
                                                            ' The dialog receives the reloaded delivery but a
                                                            ' new, empty item list and customer.
                                                            If RejeicaoAutomaticaIntegracao = True Then
                                                                rcod = DialogResult.OK
                                                            Else
                                                                Dim FormExibirPedido As New FrmExibePedido
                                                                FormExibirPedido.Text = "Pedido de Cancelamento do Consumidor"
                                                                FormExibirPedido.XEntrega = xentrega
                                                                FormExibirPedido.TMoventra = TMovEntra
                                                                FormExibirPedido.XCliente = xCliente

                                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                    FormExibirPedido.WindowState = FormWindowState.Minimized
                                                                    rcod = FormExibirPedido.ShowDialog()
                                                                Else

                                                                    rcod = FormExibirPedido.ShowDialog(Me)
                                                                End If
                                                                FormExibirPedido.Dispose()
                                                            End If

                                                            ' OK accepts the consumer's cancellation. Any other
                                                            ' dialog result denies it through
                                                            ' NegarCancelarEntrega.
                                                            If rcod = DialogResult.OK Then

                                                                ' Everything below runs only when
                                                                ' AceitarCancelarEntrega returns True. The motive is
                                                                ' CANCEL_reason, or details when that is blank. The
                                                                ' record is set to "C" by order id and the row turns
                                                                ' red. A delivery that has a number is also
                                                                ' cancelled locally with "Cancelado Consumidor > "
                                                                ' plus the motive.
                                                                If AceitarCancelarEntrega(row3.Index, "Cancelamento do Cliente Aceito", "IFoodMerchant", True, True, "") Then
                                                                    Dim CMotivo As String = ""



                                                                    If r.metadata IsNot Nothing Then
                                                                        CMotivo = mCstr(r.metadata.CANCEL_reason).Trim
                                                                        If CMotivo.Trim.Length = 0 Then
                                                                            CMotivo = mCstr(r.metadata.details).Trim
                                                                        End If
                                                                    End If

                                                                    Dim xIFoodMerchant As New IFood
                                                                    xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                                    xIFoodMerchant.Situacao = "C"
                                                                    xIFoodMerchant.AppDelivery = "H"
                                                                    xIFoodMerchant.IdDelivery = mCstr(r.orderId.Trim)
                                                                    If xIFoodMerchant.AtualizarIFood(xIFoodMerchant) Then
                                                                        InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Cancelada Consumidor", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                                    End If
                                                                    row3.Cells(2).Value = "Cancelada"
                                                                    row3.Cells(0).Style.BackColor = Color.Red
                                                                    row3.Cells(1).Style.BackColor = Color.Red
                                                                    row3.Cells(2).Style.BackColor = Color.Red
                                                                    row3.Cells(3).Style.BackColor = Color.Red
                                                                    row3.Cells(4).Style.BackColor = Color.Red
                                                                    row3.Cells(5).Style.BackColor = Color.Red
                                                                    row3.Cells(6).Style.BackColor = Color.Red
                                                                    row3.Cells(7).Style.BackColor = Color.Red
                                                                    row3.Cells(8).Style.BackColor = Color.Red
                                                                    row3.Cells(9).Style.BackColor = Color.Red
                                                                    row3.Cells(10).Style.BackColor = Color.Red
                                                                    row3.Cells(11).Style.BackColor = Color.Red
                                                                    row3.Cells(12).Style.BackColor = Color.Red

                                                                    If xentrega.NUMERO > 0 Then
                                                                        Dim ic As Long = 0
                                                                        xentrega.CancelaEntrega("Cancelado Consumidor > " & CMotivo, "", xentrega.NUMERO, ic, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                                                    End If

                                                                End If
                                                            Else


                                                                ' The denial is logged only when
                                                                ' NegarCancelarEntrega returns True. The row keeps
                                                                ' its status and colour.
                                                                If NegarCancelarEntrega(row3.Index, "Cancelamento do Cliente Negado", "IFoodMerchant", True, True, "") = True Then
                                                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Cancelada Consumidor Negada Pela Loja", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                                End If

                                                            End If

                                                            My.Computer.Audio.Stop()
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        ElseIf r.code = "CCA" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ' CCA is acknowledged. Each matching row not already
                                            ' cancelled is reloaded as in CCR. If the delivery is
                                            ' found, its record is set to "C" keyed by the event
                                            ' id in IdDelivery, and cells 0 to 12 turn red.
                                            ListaIds.Add(r)
                                            For Each row3 As DataGridViewRow In DataGridView1.Rows
                                                If Not row3.Cells(1).Value Is Nothing AndAlso row3.Cells(1).Value.ToString.ToUpper = "IFOODMERCHANT" AndAlso row3.Cells(12).Value.ToString.Trim = r.orderId.Trim AndAlso row3.Cells(2).Value.ToString.Trim.ToUpper <> "CANCELADA" Then
                                                    Dim xentrega As New Entrega
                                                    xentrega = xentrega.RetornaEntrega(CLng(row3.Cells(3).Value.ToString.Trim), CLng(row3.Cells(8).Value.ToString.Trim), Nothing, "")

                                                    If xentrega.IDENTREGA > 0 Then


                                                        Dim xIFoodMerchant As New IFood
                                                        xIFoodMerchant.DataEfetivacao = Now.ToShortDateString & " " & Now.ToLongTimeString
                                                        xIFoodMerchant.Situacao = "C"
                                                        xIFoodMerchant.AppDelivery = "H"
                                                        xIFoodMerchant.IdDelivery = mCstr(r.id.Trim)
                                                        If xIFoodMerchant.AtualizarIFood(xIFoodMerchant) Then
                                                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 3, "Cancelada Consumidor", "", mCstr(r.orderId).Trim, "Status", "", "OK", "", "", "", "", "", "", "", "", "", "")
                                                        End If
                                                        row3.Cells(2).Value = "Cancelada"
                                                        row3.Cells(0).Style.BackColor = Color.Red
                                                        row3.Cells(1).Style.BackColor = Color.Red
                                                        row3.Cells(2).Style.BackColor = Color.Red
                                                        row3.Cells(3).Style.BackColor = Color.Red
                                                        row3.Cells(4).Style.BackColor = Color.Red
                                                        row3.Cells(5).Style.BackColor = Color.Red
                                                        row3.Cells(6).Style.BackColor = Color.Red
                                                        row3.Cells(7).Style.BackColor = Color.Red
                                                        row3.Cells(8).Style.BackColor = Color.Red
                                                        row3.Cells(9).Style.BackColor = Color.Red
                                                        row3.Cells(10).Style.BackColor = Color.Red
                                                        row3.Cells(11).Style.BackColor = Color.Red
                                                        row3.Cells(12).Style.BackColor = Color.Red

                                                        ' The local delivery is cancelled with the event's
                                                        ' reason only when it has a number and BAIXA is
                                                        ' neither "C" nor "P"; otherwise only the record and
                                                        ' the row change.
                                                        If xentrega.NUMERO > 0 And xentrega.BAIXA <> "C" And xentrega.BAIXA <> "P" Then
                                                            Dim ic As Long = 0
                                                            xentrega.CancelaEntrega("Cancelado Consumidor > " & mCstr(r.reason), "", xentrega.NUMERO, ic, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False)
                                                        End If

                                                    End If

                                                End If
                                            Next
                                        ElseIf r.code = "CCD" And merchants.Where(Function(W) W.id = r.merchantId).ToList.Count > 0 Then
                                            ListaIds.Add(r)
                                        Else
                                            ' Every other code, and any event of a store not
                                            ' included in this poll, is only acknowledged.
                                            ListaIds.Add(r)
                                        End If
                                    Next

                                    ' Sends the acknowledgments in batches. Each pass copies from
                                    ' iFiles onward and stops once the batch holds 1901 events,
                                    ' because the size test runs after adding. Example: 4000
                                    ' events go as 1901, 1901 and 198; a fourth pass finds nothing
                                    ' and ends the loop.
                                    If ListaIds.Count > 0 Then
                                        Dim iFiles As Integer = 0
                                        While True

                                            ' A fresh list per pass, so each request carries only
                                            ' its own batch.
                                            Dim ListaIdsFinalizados As New List(Of IFoodMerchantAPI.Events)
                                            Dim QtLista As Integer = 0

                                            For r1 As Integer = iFiles To ListaIds.Count - 1
                                                ListaIdsFinalizados.Add(ListaIds(r1))
                                                QtLista = QtLista + 1
                                                iFiles = iFiles + 1
                                                If QtLista > 1900 Then
                                                    Exit For
                                                End If
                                            Next

                                            If ListaIdsFinalizados.Count <= 0 Then
                                                Exit While
                                            End If

                                            Dim clientAck As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/events/acknowledgment")
                                            Dim requestAck As New RestRequest(Method.POST)
                                            ' Uses the token held at this point. A 401 here is
                                            ' only logged and does not mark the token for renewal.
                                            requestAck.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                                            requestAck.AddHeader("Content-Type", "application/json")
                                            ' The body is the full event objects serialized as a
                                            ' JSON array, not only their ids.
                                            requestAck.AddParameter("application/json", JsonConvert.SerializeObject(ListaIdsFinalizados), ParameterType.RequestBody)
                                            Dim responseAck As IRestResponse = clientAck.Execute(requestAck)
                                            ' A failed batch is only logged. The loop moves on to
                                            ' the next batch, and nothing is retried in this call.
                                            If responseAck.StatusCode >= 200 And responseAck.StatusCode <= 205 Then
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 5, "events", "", "acknowledgment", "acknowledgment", "", "OK", "status", "", responseAck.StatusCode.ToString, "", "", "", "", "", "", "")
                                            Else
                                                InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Orders v1.0-" & MerchantsId, 5, "events", "", "acknowledgment", "acknowledgment", "", "ERRO", "status", "", responseAck.StatusCode.ToString, "", "", "", "", "", "", "")
                                            End If
                                        End While
                                    End If

                                Else
                                    ' Polling failure: a 401 marks the token for renewal on the
                                    ' next call. The status and description are logged and shown
                                    ' in red, and no events are handled or acknowledged in this
                                    ' cycle.
                                    If response.StatusCode = Net.HttpStatusCode.Unauthorized Then
                                        Refreshtoken = True
                                    End If

                                    InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Polling v1.0", 1, MerchantsId, response.StatusCode.ToString & " - " & response.StatusDescription, "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                    DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, response.StatusCode.ToString & " - " & response.StatusDescription)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                    Me.Refresh()
                                End If
                            End If

                        Else
                            ' Reached when the token routine reported success but left the access
                            ' token empty. No store is checked.
                            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "Token", 1, MerchantsId, "Erro - Token Não Gerado", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Não Retornou Token")
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                            Me.Refresh()
                        End If
                    Else
                        ' The token request failed. The token routine's message is shown in red,
                        ' and no store is checked.
                        DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, LRetorno)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Me.Refresh()
                    End If
                    ' This exact message marks the token for renewal on the next call, whether or
                    ' not the request reported success. On the reuse path LRetorno stays empty, so
                    ' the test never matches there.
                    If LRetorno = "Executar - Gerar UserCode" Then
                        Refreshtoken = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception outside the per-order Try ends the whole cycle here. Because
            ' acknowledgment happens only after the event loop, events already handled in this
            ' cycle are then not acknowledged. The full exception text is logged and shown in red.
            Dim ex2 As String
            ex2 = ex.ToString
            InsereLogOperacional(Operador, "Integração", "IFoodMerchant", "ProcuraPedidosPendentesIFoodMerchant", 1, "Exception", " ", "Exception - Catch:" & ex.Message & " - " & ex2, "", "", "", "", "", "", "", "", "", "", "", "", "")
            DataGridRequisicao.Rows.Add("IFoodMerchant", Now.ToShortDateString & " " & Now.ToLongTimeString, "Catch: " & ex.Message & " - " & ex2)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try
    End Function

End Class
