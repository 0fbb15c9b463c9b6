' Sends pending deliveries to the Foody Delivery REST API and fetches an access token for the Meu
' Cardapio API. ProcuraPedidosPendentesFoodyDelivery loads deliveries and maps each one into a
' FoodyDelivery.Pedido. It sends a new order with POST, or updates one already sent (marked "A")
' with PUT. It then records the outcome through AtualizaEntregaFoodDelivery and adds rows to
' DataGridView1 and DataGridRequisicao. Both methods read form-level settings such as
' VTokenFoodyDelivery and the Meu Cardapio client credentials. RetornaTokenMeuCardapio stores its
' result in the form-level XTokenMeuCardapio for other code to use.
Imports System.Data.OleDb
Imports System.IO
Imports System.Security.Cryptography

Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports Integracao.Utils
Imports Integracao.MeuCardapio
Imports System.Net

Imports System.Runtime.InteropServices.ComTypes
Imports Newtonsoft
Imports RestSharp
Imports Newtonsoft.Json
Imports Integracao.FoodyDelivery
Imports Integracao.iFood


Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' XIdEntrega is passed straight to RetornaListaEntrega, with 0 as the default, so which
    ''' deliveries come back depends on that method. The whole loop sits inside one Try, so an
    ''' exception on any delivery ends the run and the remaining deliveries are not sent on this
    ''' call. The Function declares no return type and never assigns a result, so callers receive
    ''' Nothing.
    ''' </summary>
    Public Function ProcuraPedidosPendentesFoodyDelivery(Optional XIdEntrega As Integer = 0)
        Try
            Dim XEntregaConsulta As New Entrega
            Dim XListaEntregasFoodDelivery As List(Of Entrega) = XEntregaConsulta.RetornaListaEntrega(XIdEntrega, 0, Nothing, True)

            For Each XEntrega As Entrega In XListaEntregasFoodDelivery
                ' Counter pickups (RETIRARBALCAO = "S") are never sent. When
                ' VFoodDeliveryEnviarEntregaAposExpedicao is True, only deliveries with Expedido =
                ' "S" pass; otherwise the second condition is always True.
                If XEntrega.RETIRARBALCAO <> "S" And IIf(VFoodDeliveryEnviarEntregaAposExpedicao, XEntrega.Expedido = "S", True) Then

                    Dim XPedido As New FoodyDelivery.Pedido
                    XPedido.IdEntrega = XEntrega.IDENTREGA
                    XPedido.id = XEntrega.NUMERO
                    ' Builds an ISO-like timestamp by slicing the short date, which assumes a
                    ' dd/MM/yyyy layout. Characters 7–10 give the year, 4–5 the month and 1–2 the
                    ' day. The time part is the short time string, e.g. "14:30", giving
                    ' "yyyy-MM-ddT14:30".
                    XPedido.Date = Mid(XEntrega.DATAC.ToShortDateString, 7, 4) & "-" & Mid(XEntrega.DATAC.ToShortDateString, 4, 2) & "-" & Mid(XEntrega.DATAC.ToShortDateString, 1, 2) & "T" & Mid(XEntrega.DATAC.ToShortTimeString, 1, 8)
                    XPedido.status = "open"

                    XPedido.deliveryFee = XEntrega.TARIFA

                    ' The payment method comes from the first two characters of FORMA. A paid
                    ' delivery (SITUACAOPGTO = "S") is always "online". Otherwise "03" and "05"
                    ' map to "card", "10" maps to "pix", and "01" or any other code maps to
                    ' "money".
                    Select Case Mid(XEntrega.FORMA, 1, 2)
                        Case "01"
                            If XEntrega.SITUACAOPGTO = "S" Then
                                XPedido.paymentMethod = "online"
                            Else
                                XPedido.paymentMethod = "money"
                            End If
                        Case "03"
                            If XEntrega.SITUACAOPGTO = "S" Then
                                XPedido.paymentMethod = "online"
                            Else
                                XPedido.paymentMethod = "card"
                            End If
                        Case "05"
                            If XEntrega.SITUACAOPGTO = "S" Then
                                XPedido.paymentMethod = "online"
                            Else
                                XPedido.paymentMethod = "card"
                            End If
                        Case "10"
                            If XEntrega.SITUACAOPGTO = "S" Then
                                XPedido.paymentMethod = "online"
                            Else
                                XPedido.paymentMethod = "pix"
                            End If
                        Case Else
                            If XEntrega.SITUACAOPGTO = "S" Then
                                XPedido.paymentMethod = "online"
                            Else
                                XPedido.paymentMethod = "money"
                            End If
                    End Select

                    ' The notes start with the trimmed OBS. The additional order note is appended
                    ' after "- " and the customer note after " - ", each only when it is non-blank
                    ' after trimming. The appended texts themselves are not trimmed.
                    XPedido.notes = XEntrega.OBS.Trim() & IIf(XEntrega.ObsAdicionalPedido.Trim().Length > 0, "- " & XEntrega.ObsAdicionalPedido, "") & IIf(XEntrega.OBSCLI.Trim().Length > 0, " - " & XEntrega.OBSCLI, "")
                    XPedido.orderTotal = XEntrega.TOTAL

                    XPedido.orderDetails = ""
                    ' Writes one text line per item as "quantity x product | value", separated by
                    ' CRLF. With no items, orderDetails stays an empty string.
                    For Each Mov As MovEntra In XEntrega.ListaMoventra
                        XPedido.orderDetails = XPedido.orderDetails & Mov.QUANT.ToString.Trim() & " x " & Mov.NOMEPROD & " | " & Mov.VALOR.ToString.Trim() & vbCrLf
                    Next

                    Dim deliveryPoint As New FoodyDelivery.deliveryPoint()
                    deliveryPoint.address = XEntrega.Endereco.Trim()
                    ' Splits the free-text address. With a comma, the first part becomes the
                    ' street. The second part is split at its first "-" into house number and
                    ' complement; without a dash, the whole second part is the house number. Any
                    ' further comma parts are ignored. Example: "Rua A, 123 - Apto 4" gives street
                    ' "Rua A" and house number "123". An empty address leaves street and house
                    ' number unset.
                    If XEntrega.Endereco.Trim.Length > 0 Then
                        If XEntrega.Endereco.IndexOf(",") >= 0 Then
                            Dim XContador As Integer = 1
                            For Each linha As String In Split(XEntrega.Endereco.Trim(), ",")
                                If XContador = 1 Then
                                    deliveryPoint.street = linha.Trim()
                                End If
                                If XContador = 2 Then
                                    If linha.IndexOf("-") >= 0 Then
                                        deliveryPoint.houseNumber = Mid(linha, 1, linha.IndexOf("-")).Trim
                                        deliveryPoint.complement = Mid(linha, linha.IndexOf("-") + 2).Trim
                                    Else
                                        deliveryPoint.houseNumber = linha.Trim
                                    End If
                                End If
                                XContador = XContador + 1
                            Next
                        Else
                            ' With no comma, the street is taken up to and including the first
                            ' "-", and the complement is the text after it. Without a dash, the
                            ' whole untrimmed address is the street.
                            If XEntrega.Endereco.IndexOf("-") >= 0 Then
                                deliveryPoint.street = Mid(XEntrega.Endereco, 1, XEntrega.Endereco.IndexOf("-") + 1)
                                deliveryPoint.complement = Mid(XEntrega.Endereco, XEntrega.Endereco.IndexOf("-") + 2)
                            Else
                                deliveryPoint.street = XEntrega.Endereco
                            End If
                        End If
                    End If
                    deliveryPoint.city = XEntrega.Cidade.Trim()
                    ' Sets the complement from the delivery's Complement and Reference fields,
                    ' replacing any complement parsed from the address above. The reference is
                    ' appended with a " - Ponto Referencia:" label only when it is non-blank.
                    deliveryPoint.complement = XEntrega.Complement.Trim() & IIf(XEntrega.Reference.Trim().Length > 0, " - Ponto Referencia:" & XEntrega.Reference.Trim(), "")
                    Dim ffCoordinates As New FoodyDelivery.coordinates
                    ' Coordinates are sent as strings produced by mCstr from the stored latitude
                    ' and longitude.
                    ffCoordinates.lat = mCstr(XEntrega.Latitude)
                    ffCoordinates.lng = mCstr(XEntrega.Longitude)
                    deliveryPoint.coordinates = ffCoordinates
                    deliveryPoint.country = "BR"
                    deliveryPoint.region = XEntrega.UF
                    XPedido.deliveryPoint = deliveryPoint

                    Dim XFFCliente As New FoodyDelivery.customer
                    XFFCliente.customerEmail = XEntrega.EMAIL.Trim()
                    XFFCliente.customerName = XEntrega.NOMCLIENTE.Trim()
                    XFFCliente.customerPhone = XEntrega.FONE.Trim()
                    XPedido.customer = XFFCliente

                    Dim XFFCourier As New FoodyDelivery.courier
                    XFFCourier.courierName = XEntrega.NomeEntregador

                    ' Normalizes the courier phone to a Brazilian international form by prefixing
                    ' "+55" unless it already starts with it. A blank phone leaves courierPhone
                    ' unset.
                    If XEntrega.FoneEntregador.Trim.Length > 0 Then
                        If Mid(XEntrega.FoneEntregador.Trim, 1, 3) = "+55" Then
                            XFFCourier.courierPhone = XEntrega.FoneEntregador.Trim()
                        Else
                            XFFCourier.courierPhone = "+55" & XEntrega.FoneEntregador.Trim()
                        End If
                    End If
                    XFFCourier.courierType = "internal"

                    XPedido.courier = XFFCourier

                    ' Without a configured token, nothing is sent and nothing is logged for this
                    ' delivery, and the loop moves on.
                    If VTokenFoodyDelivery.Trim.Length > 0 Then
                        Dim client As New RestClient
                        Dim request As New RestRequest


                        ' "A" in EnviadaFoodyDelivery marks a delivery already created on the
                        ' platform. It is updated with PUT at orders/{UIdFoodDelivery}. Any other
                        ' value creates a new order with POST, and the platform returns its uid.
                        ' Both branches send the same headers and the serialized Pedido as the
                        ' JSON body.
                        If XEntrega.EnviadaFoodyDelivery = "A" Then
                            client = New RestClient("https://app.foodydelivery.com/rest/1.2/orders/" & XEntrega.UIdFoodDelivery.Trim())
                            request = New RestRequest(Method.PUT)
                            request.AddHeader("Authorization", VTokenFoodyDelivery)
                            request.AddHeader("Content-Type", "application/json;charset=UTF-8")
                            request.AddParameter("application/json", JsonConvert.SerializeObject(XPedido), ParameterType.RequestBody)
                        Else
                            client = New RestClient("https://app.foodydelivery.com/rest/1.2/orders")
                            request = New RestRequest(Method.POST)
                            request.AddHeader("Authorization", VTokenFoodyDelivery)
                            request.AddHeader("Content-Type", "application/json;charset=UTF-8")
                            request.AddParameter("application/json", JsonConvert.SerializeObject(XPedido), ParameterType.RequestBody)
                        End If

                        Dim response As IRestResponse = client.Execute(request)

                        ' Status codes 200 through 205 inclusive count as success, and anything
                        ' else goes to the error branch. This relies on HttpStatusCode comparing
                        ' as its integer value.
                        If (response.StatusCode >= 200 And response.StatusCode <= 205) Then
                            If Not Directory.Exists(Application.StartupPath & "\FoodDelivery") Then
                                Directory.CreateDirectory(Application.StartupPath & "\FoodDelivery")
                            End If

                            If Directory.Exists(Application.StartupPath & "\FoodDelivery") Then
                                ' Appends the sent JSON as one line to
                                ' StartupPath\FoodDelivery\<IdEntrega>.Json. Repeated sends of the
                                ' same delivery therefore accumulate lines in one file.
                                Using stream As StreamWriter = New StreamWriter(Application.StartupPath & "\FoodDelivery\" & XPedido.IdEntrega.Trim & ".Json", True)
                                    stream.WriteLine(JsonConvert.SerializeObject(XPedido))
                                    stream.Close()
                                End Using
                            End If

                            ' The response body is read as PedidoResposta. If deserialization
                            ' yields Nothing, the delivery is neither marked nor logged, even
                            ' though the HTTP call succeeded.
                            Dim XRetornoPedido As FoodyDelivery.PedidoResposta = JsonConvert.DeserializeObject(Of FoodyDelivery.PedidoResposta)(response.Content)
                            If XRetornoPedido IsNot Nothing Then
                                ' For a first send, the returned uid is stored in UIdFoodDelivery
                                ' and persisted. Later runs use that uid to take the PUT branch.
                                If XEntrega.EnviadaFoodyDelivery <> "A" Then
                                    XEntrega.UIdFoodDelivery = XRetornoPedido.uid
                                    If XEntrega.AtualizaEntregaFoodDelivery(XEntrega.IDENTREGA, XRetornoPedido.uid, True, False, False, Nothing, "") Then
                                        ' Logs the success row and selects it, so that
                                        ' ExibeEntrega shows the row just added via CurrentRow.
                                        DataGridView1.Rows.Add(False, "Foody Delivery", "Logistica", XEntrega.IDENTREGA, "OK", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XPedido.id.Trim, " ", XPedido.id, False, " ")
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Dim xTexto2 As String = Newtonsoft.Json.JsonConvert.SerializeObject(XPedido)
                                        DataGridRequisicao.Rows.Add("Foody Delivery", Now.ToShortDateString & " " & Now.ToShortTimeString, "Entrega " & XEntrega.NUMERO & " JSon Enviado >> " & xTexto2)
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Refresh()
                                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                                        ' Records the sent order as an IFood row. The platform uid
                                        ' goes into Arquivo, with Situacao "L" and AppDelivery
                                        ' "Y". This is only done for new orders, not for PUT
                                        ' updates.
                                        Dim xIFood As New IFood
                                        xIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                        xIFood.Arquivo = XRetornoPedido.uid
                                        xIFood.Motivo = ""
                                        xIFood.NumEntrega = XEntrega.NUMERO
                                        xIFood.PastaLeitura = ""
                                        xIFood.Situacao = "L"
                                        xIFood.IdEntrega = mCint(XEntrega.IDENTREGA, 0)
                                        xIFood.AppDelivery = "Y"
                                        xIFood.IdDelivery = XPedido.id
                                        xIFood.Code = XPedido.id
                                        xIFood.TipoLcto = " "
                                        xIFood.InsereIFood(xIFood)
                                    End If
                                Else
                                    ' For an update, the existing uid is kept and
                                    ' AtualizaEntregaFoodDelivery is called with an empty uid and
                                    ' the same flags as a first send. The grid rows are added, but
                                    ' no IFood row is inserted.
                                    If XEntrega.AtualizaEntregaFoodDelivery(XEntrega.IDENTREGA, "", True, False, False, Nothing, "") Then
                                        DataGridView1.Rows.Add(False, "Foody Delivery", "Logistica", XEntrega.IDENTREGA, "OK", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, XPedido.id.Trim, " ", XPedido.id, False, " ")
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Dim xTexto2 As String = Newtonsoft.Json.JsonConvert.SerializeObject(XPedido)
                                        DataGridRequisicao.Rows.Add("Foody Delivery", Now.ToShortDateString & " " & Now.ToShortTimeString, "Entrega " & XEntrega.NUMERO & " JSon Enviado >> " & xTexto2)
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Refresh()
                                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                                    End If
                                End If
                            End If
                        Else
                            Dim XMsgErro As String = ""
                            Dim XRetornoErroFoodDelivery As New FoodyDelivery.Erro
                            ' A body starting with "<" is treated as HTML, not JSON. It is not
                            ' parsed, and the empty Erro instance is kept, so only the generic
                            ' message can match below.
                            If Mid(response.Content, 1, 1) <> "<" Then
                                XRetornoErroFoodDelivery = JsonConvert.DeserializeObject(Of FoodyDelivery.Erro)(response.Content)
                            End If
                            ' Each known combination of HTTP status and platform error code maps
                            ' to a Portuguese message naming the delivery number. Any other
                            ' combination falls to the generic message, which includes the raw
                            ' response body.
                            If response.StatusCode = HttpStatusCode.BadRequest AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E12" Then 'Invalid address format
                                XMsgErro = "Erro:400-E12-Invalido Formato Endereço-Entrega: " & XEntrega.NUMERO & ". Corrija o Endereço da Entrega"
                            ElseIf response.StatusCode = HttpStatusCode.BadRequest AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E17" Then 'Missing required field
                                XMsgErro = "Erro:400-E17-Campo Obrigatorio Ausente-Entrega: " & XEntrega.NUMERO & ". Corrija o Campo Ausente da Entrega"
                            ElseIf response.StatusCode = HttpStatusCode.BadRequest AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E21" Then 'Property value does not correspond to spec
                                XMsgErro = "Erro:400-E21-Valor de Propriedade Incorreto-Entrega: " & XEntrega.NUMERO & ". Corrija o Campo Incorreto da Entrega"
                            ElseIf response.StatusCode = HttpStatusCode.BadRequest AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E22" Then 'Only orders with status open/ready can be updated
                                XMsgErro = "Erro:400-E22-Somente Pedidos com Status OPEN/READY podem ser atualizados na API- Entrega: " & XEntrega.NUMERO
                            ElseIf response.StatusCode = HttpStatusCode.Forbidden AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E04" Then 'Limit of orders exceeded on platform
                                XMsgErro = "Erro:403-E04-Limite Pedidos Excedido Na Plataforma-Entrega: " & XEntrega.NUMERO
                            ElseIf response.StatusCode = HttpStatusCode.Forbidden AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E11" Then 'API usage not provided in free plan
                                XMsgErro = "Erro:403-E11-Uso da API Não Proporcionada no Plano Livre-Entrega: " & XEntrega.NUMERO
                            ElseIf response.StatusCode = HttpStatusCode.Forbidden AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E25" Then 'Necessita razao de cancelamento do pedido ou entregador
                                XMsgErro = "Erro:403-E25-Necessita Razão de Cancelamento Pedido/Entregador-Entrega: " & XEntrega.NUMERO
                            ElseIf response.StatusCode = HttpStatusCode.InternalServerError AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E18" Then 'Unknown error
                                XMsgErro = "Erro:500-E18-Erro Desconhecido-Entrega: " & XEntrega.NUMERO & ". Corrija a Entrega"
                            ElseIf response.StatusCode = HttpStatusCode.Unauthorized AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E19" Then 'Access to the API is not authorized
                                XMsgErro = "Erro:401-E19-Acesso a API Não Autorizado-Entrega: " & XEntrega.NUMERO
                            ElseIf response.StatusCode = HttpStatusCode.Unauthorized AndAlso XRetornoErroFoodDelivery IsNot Nothing AndAlso mCstr(XRetornoErroFoodDelivery.errorCode) = "E20" Then 'You set non-existent order with given id
                                XMsgErro = "Erro:401-E20-Entrega " & XEntrega.NUMERO & " Não Existente na Plataforma"
                            Else
                                XMsgErro = "Erro no Envio-Entrega: " & XEntrega.NUMERO & " Para a Plataforma." & response.Content
                            End If
                            ' Persists the failure with the third flag False, the fifth True and
                            ' the message. The error is logged to DataGridRequisicao only when
                            ' that update reports success.
                            If XEntrega.AtualizaEntregaFoodDelivery(XEntrega.IDENTREGA, "", False, False, True, Nothing, XMsgErro) Then
                                DataGridRequisicao.Rows.Add("Foody Delivery", Now.ToShortDateString & " " & Now.ToShortTimeString, XMsgErro)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Refresh()
                            End If
                        End If

                    End If
                End If

            Next
        Catch ex As Exception
            ' Adds a red "Falha" row carrying the exception message. No delivery number is shown
            ' because the failing delivery is not known here.
            DataGridView1.Rows.Add(False, "Foody Delivery", "", "", "Falha", " ", " ", "Falha", "", Now.ToShortDateString & " " & Now.ToShortTimeString, "", ex.Message, " ", False, " ")
            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
            Refresh()
        End Try
    End Function


    ''' <summary>
    ''' Requests an access token with the OAuth client_credentials grant. On success it stores the
    ''' result in XTokenMeuCardapio. On failure it logs the response body and leaves
    ''' XTokenMeuCardapio unchanged. No value is returned.
    ''' </summary>
    Function RetornaTokenMeuCardapio()
        ' Sets TLS 1.2 for the whole process through ServicePointManager before the HTTPS call.
        ' This also affects every later request in the application.
        System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Dim client As New RestClient(VUrlMeuCardapio.Trim & "/api/token/")
        Dim request As New RestRequest(Method.POST)

        Dim XEnviar As New EnvioReqToken
        request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
        ' The form-encoded body is built by plain concatenation, so the client id and secret are
        ' sent without URL encoding. The parameter name "undefined" is only a label for the raw
        ' body.
        request.AddParameter("undefined", "client_id=" & Vclient_idMeuCardapio.Trim & "&client_secret=" & Vclient_secretMeuCardapio.Trim & "&grant_type=client_credentials&undefined=", ParameterType.RequestBody)
        Dim response As IRestResponse = client.Execute(request)
        ' As above, 200 through 205 inclusive count as success. Only then is the body deserialized
        ' into Token.
        If (response.StatusCode >= 200 And response.StatusCode <= 205) Then
            DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK")
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()
            XTokenMeuCardapio = JsonConvert.DeserializeObject(Of Token)(response.Content)
        Else
            DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - Comunicação Não Estabelecida Com a Meu Cardapio - " & response.Content)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()

        End If
    End Function


End Class
