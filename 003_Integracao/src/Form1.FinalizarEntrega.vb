' Finishes a delivery order on the online ordering platform it came from and mirrors the result
' locally. FinalizarEntrega takes a grid row index and a platform name. It reads the platform's
' order id from cell 10 and the local delivery id from cell 3 of DataGridView1, then sends that
' platform's finish call through RestSharp. When the response is accepted, it paints the row
' yellow, writes "Finalizada" into cell 2, repaints the form and passes an IFood object with
' Situacao "F" and a per-platform AppDelivery code to AtualizarIFood. Credentials come from
' form-level fields filled elsewhere, and some branches fetch or check a token before the status
' call.
Imports MySql.Data.MySqlClient
Imports System.Net
Imports System.Xml.XPath
Imports System.Threading
Imports RestSharp
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Management

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Assinaturas DLL"

    ''' <summary>
    ''' Returns False for any platform name not listed below. Any exception thrown in here, such as
    ''' an out-of-range Indice or an empty cell 10, ends in the Catch, which shows the error
    ''' message. The function then returns exito as it stood, so an order the platform already
    ''' marked finished still returns True.
    ''' </summary>
    Public Function FinalizarEntrega(ByVal Indice As Integer, ByVal NomeDelivery As String) As Boolean
        Dim exito As Boolean = False
        Try
            Dim i As Integer = 0

            ' These platforms are reported finished with no request and no change to the grid.
            ' Melrelio, UberEats, UaiRango, Delivery Much and Rappi below behave the same way.
            If NomeDelivery = "IFoodMerchant" Then

                exito = True

            ElseIf NomeDelivery = "Neemo" And VNeemoToken.Length > 0 Then

                ' Makes up to four attempts with no pause between them. The loop leaves at the
                ' first response in 200–205; if all four fail, exito stays False and the row is
                ' left unchanged.
                For i = 1 To 4
                    ' Cell 10 holds the platform's order id. It is read again on each attempt and
                    ' appended to the order URL.
                    Dim XIdDelivery As String = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    Dim client = New RestClient("https://deliveryapp.neemo.com.br/api/integration/v1/order/" & XIdDelivery)
                    Dim request = New RestRequest(Method.PUT)
                    request.AddParameter("token_account", VNeemoToken)
                    request.AddParameter("status", "2")
                    Dim response As IRestResponse = client.Execute(request)

                    ' CInt turns the HttpStatusCode into its number, so 200 or 204 pass while 206,
                    ' 400 or 500 do not. Most branches below use the same 200–205 window.
                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then

                        ' 200 a 205 = OK
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                        ' The yellow row and the Finalizada text in cell 2 are the on-screen
                        ' changes made by each branch that calls a platform.
                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                        ' Me.Refresh repaints the form so the change shows before the record
                        ' update runs.
                        Me.Refresh()
                        ' Cell 3 is passed through mCint with 0 as its second argument. A fresh
                        ' IFood object is then filled with just Situacao, IdEntrega and
                        ' AppDelivery before AtualizarIFood is called.
                        Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim XIFood As New IFood
                        XIFood.Situacao = "F"
                        XIFood.IdEntrega = mCint(IdEntrega, 0)
                        ' AppDelivery N tags this platform; each branch sets its own letter or
                        ' digit here.
                        XIFood.AppDelivery = "N"
                        XIFood.AtualizarIFood(XIFood)

                        exito = True
                        Exit For
                    Else
                    End If
                Next

            ElseIf NomeDelivery = "Wabiz" Then

                Dim XIFood As New IFood
                ' Unlike most branches, this one first looks up a record through RetornaIFood,
                ' using the order id from cell 10 and "W". That record's PastaLeitura is later
                ' sent as internalKey.
                XIFood = XIFood.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim, "W", "", "")
                If XIFood IsNot Nothing Then
                    ' Without a PastaLeitura value no request is made and the function returns
                    ' False.
                    If XIFood.PastaLeitura.Trim.Length > 0 Then
                        ' The first request is a password-grant token request, with the Wabiz
                        ' login e-mail and password sent as form parameters to the token resource.
                        Dim client = New RestSharp.RestClient("https://delivery.wabiz.com.br/api/v1/")
                        Dim request = New RestRequest(Method.POST)
                        request.Resource = "token"

                        request.AddHeader("Accept", "application/json")
                        request.AddHeader("Content-Type", "application/x-www-form-urlencoded")

                        request.AddParameter("grant_type", "password")
                        request.AddParameter("username", VEmailLoginWabiz)         'seu e-mail que utiliza para login na plataforma WabizDelivery
                        request.AddParameter("password", VSenhaLoginWabiz)         'sua senha que utiliza para login na plataforma WabizDelivery

                        Dim response As IRestResponse
                        response = client.Execute(request)

                        If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                            ' The JSON reply is read into Wabiz.RetornoToken. Only a non-empty
                            ' access_token leads to the status call; otherwise exito stays False.
                            Dim RetornoToken As Wabiz.RetornoToken = JsonConvert.DeserializeObject(Of Wabiz.RetornoToken)(response.Content)
                            If RetornoToken IsNot Nothing Then
                                If RetornoToken.access_token.Length > 0 Then

                                    Dim Token As String = RetornoToken.access_token

                                    Dim client2 = New RestSharp.RestClient
                                    client2.BaseUrl = New Uri("https://delivery.wabiz.com.br/api/v1/")
                                    Dim request2 = New RestRequest(Method.POST)
                                    request2.Resource = "orders/status"
                                    request2.AddHeader("content-type", "application/x-www-form-urlencoded")
                                    request2.AddHeader("Authorization", "Bearer " + Token)
                                    request2.AddHeader("accept", "application/json")
                                    ' The whole form-encoded body is built as one string:
                                    ' internalKey, newOrderStatus 6, a notification flag with its
                                    ' message, and isProcessed.
                                    request2.AddParameter("undefined", "internalKey=" & XIFood.PastaLeitura.Trim & "&newOrderStatus=6&sendNotification=true&additionalMessage=Seu Pedido Foi Finalizado, Obrigado Pela Preferencia&isProcessed=true", ParameterType.RequestBody)
                                    Dim response2 As IRestResponse = client2.Execute(request2)

                                    ' Only exactly 200 counts here, not the 200–205 window used
                                    ' elsewhere. Any other code leaves through Exit Function.
                                    If response2.StatusCode = HttpStatusCode.OK Then
                                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                                        Me.Refresh()
                                        ' The object loaded by RetornaIFood, not a fresh one, is
                                        ' passed to AtualizarIFood. No IdEntrega is read from cell
                                        ' 3 in this branch.
                                        XIFood.Situacao = "F"
                                        XIFood.AppDelivery = "W"
                                        XIFood.AtualizarIFood(XIFood)
                                        exito = True
                                    Else
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf NomeDelivery = "ZENVAFEN" Then

                Dim XIFood As New IFood
                ' The lookup with code C must return a record, because its PastaLeitura later
                ' serves as codCliente in the push call. With no record, nothing is sent.
                XIFood = XIFood.RetornaIFood("", DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim, "C", "", "")
                If XIFood IsNot Nothing Then

                    ' All parameters, the token included, travel in the query string of a GET;
                    ' valor 6 is the status value sent here.
                    Dim client = New RestSharp.RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" & VCCMToken & "&funcao=updateStatus&pedido=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "&valor=6")
                    Dim request = New RestRequest(Method.GET)

                    Dim response As IRestResponse = client.Execute(request)

                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        ' The HTTP code alone is not enough: the body must be exactly {OK} or OK.
                        ' Otherwise exito is set False and the row is left as it was.
                        If response.Content = "{OK}" Or response.Content = "OK" Then

                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                            DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                            Me.Refresh()
                            Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            ' A new IFood object, separate from the looked-up XIFood, carries the
                            ' update.
                            Dim XIFood1 As New IFood
                            XIFood1.Situacao = "F"
                            XIFood1.IdEntrega = mCint(IdEntrega, 0)
                            XIFood1.AppDelivery = "C"
                            XIFood1.AtualizarIFood(XIFood1)

                            ' exito is set before the push notification. So whatever the push
                            ' returns, even an exception caught below, the order is still reported
                            ' finished.
                            exito = True

                            ' The second GET sends the customer a push message whose title
                            ' includes the order id. Its status is tested, but nothing depends on
                            ' the result.
                            Dim clientP = New RestSharp.RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" & VCCMToken & "&funcao=pushCliente&msgPush=Pedido Pronto e Enviado - Bon Apetit&titulo=Pedido Pronto e Enviado - " & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "&codCliente=" & XIFood.PastaLeitura)
                            Dim requestP = New RestRequest(Method.GET)
                            Dim responseP As IRestResponse = clientP.Execute(requestP)
                            If CInt(responseP.StatusCode) >= 200 And CInt(responseP.StatusCode) <= 205 Then
                            End If
                        Else
                            exito = False
                        End If
                    End If
                End If

            ElseIf NomeDelivery = "Melrelio" Then
                exito = True

            ElseIf NomeDelivery = "Delivery Direto" Then

                ' The order id from cell 10 goes into the path. The two IDs and the bearer token
                ' come from VXDeliveryDiretoID, VClientIdDeliveryDireto and XTokenAdminAPI, which
                ' are set elsewhere.
                Dim client = New RestSharp.RestClient("https://deliverydireto.com.br/admin-api/v1/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "/status")
                Dim request = New RestRequest(Method.PUT)
                request.AddHeader("Content-Type", "application/json")
                request.AddHeader("X-DeliveryDireto-ID", VXDeliveryDiretoID)
                request.AddHeader("X-DeliveryDireto-Client-Id", VClientIdDeliveryDireto)
                request.AddHeader("Authorization", "Bearer " & XTokenAdminAPI.access_token)

                ' The body is the JSON of DeliveryDiretoNovo.AtualizaStatus with status DONE.
                Dim Corpo As New DeliveryDiretoNovo.AtualizaStatus
                Corpo.status = "DONE"
                request.AddParameter("undefined", JsonConvert.SerializeObject(Corpo), ParameterType.RequestBody)

                Dim response As IRestResponse = client.Execute(request)
                ' IdEntrega is read before the status check because both outcomes below use it.
                Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)

                If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                    ' 200 a 205 = OK
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                    DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                    Me.Refresh()
                    Dim XIFood As New IFood
                    XIFood.Situacao = "F"
                    XIFood.IdEntrega = mCint(IdEntrega, 0)
                    XIFood.AppDelivery = "D"
                    XIFood.AtualizarIFood(XIFood)
                    exito = True
                Else
                    ' On a rejected response the row and the record are still marked finished
                    ' locally. Only the return value, False, tells the caller that the platform
                    ' did not accept the change.
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                    DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                    Me.Refresh()
                    Dim XIFood As New IFood
                    XIFood.Situacao = "F"
                    XIFood.IdEntrega = mCint(IdEntrega, 0)
                    XIFood.AppDelivery = "D"
                    XIFood.AtualizarIFood(XIFood)
                    exito = False
                End If

            ElseIf NomeDelivery = "UberEats" Then
                exito = True

            ElseIf NomeDelivery = "UaiRango" Then
                exito = True

            ElseIf NomeDelivery = "Delivery Much" Then
                exito = True

            ElseIf NomeDelivery = "Rappi" Then
                exito = True

            ElseIf NomeDelivery = "PediZap" Then
                ' Both the token and the base URL must be set; the host comes from VURLPediZap and
                ' is not fixed in code.
                If VTokenPediZap.Length > 0 And VURLPediZap.Length > 0 Then
                    Dim client = New RestSharp.RestClient(VURLPediZap & "/api/pedido/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Dim request = New RestRequest(Method.PUT)
                    request.AddHeader("Authorization", VTokenPediZap)
                    request.AddHeader("Accept", "text/json")

                    ' The raw text 6 is the whole request body.
                    request.AddParameter("status", "6", ParameterType.RequestBody)

                    Dim response As IRestResponse = client.Execute(request)

                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                        Me.Refresh()
                        Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim XIFood As New IFood
                        XIFood.Situacao = "F"
                        XIFood.AppDelivery = "Z"
                        XIFood.IdEntrega = mCint(IdEntrega, 0)
                        ' This branch and the later ones also set IdDelivery to the platform order
                        ' id before the update.
                        XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        XIFood.AtualizarIFood(XIFood)
                        exito = True
                    Else
                    End If
                End If
            ElseIf NomeDelivery = "AnotaAi" Then
                ' Without a token no request is sent and exito stays False.
                If VAnotaAiToken.Length > 0 Then
                    Dim client = New RestSharp.RestClient("https://api-parceiros.anota.ai/partnerauth/order/finalize/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Dim request = New RestRequest(Method.POST)
                    request.AddHeader("Authorization", VAnotaAiToken)
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    ' The finalize POST has no body; the order id in the path and the
                    ' Authorization header are all it carries.
                    Dim response As IRestResponse = client.Execute(request)
                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                        Me.Refresh()
                        Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim XIFood As New IFood
                        XIFood.Situacao = "F"
                        XIFood.AppDelivery = "T"
                        XIFood.IdEntrega = mCint(IdEntrega, 0)
                        XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        XIFood.AtualizarIFood(XIFood)
                        exito = True
                    Else
                    End If
                End If
            ElseIf NomeDelivery = "PedZap" Then
                If VTokenPedZap.Length > 0 Then
                    ' Two status changes are sent in order: LOC first, then ENT only if LOC was
                    ' accepted.
                    Dim client = New RestSharp.RestClient("https://www.deeliv.app/apiv1/pedidos_status/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Dim request = New RestSharp.RestRequest(Method.PUT)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/json")
                    request.AddHeader("Auth-Token", VTokenPedZap)

                    Dim CorpoStatusLOC As New PedZap.ParametroBody
                    CorpoStatusLOC.ped_status = "LOC"
                    CorpoStatusLOC.ent_id = "1"
                    request.AddParameter("application/json", JsonConvert.SerializeObject(CorpoStatusLOC), ParameterType.RequestBody)

                    Dim response As IRestResponse = client.Execute(request)

                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        Dim client1 = New RestSharp.RestClient("https://www.deeliv.app/apiv1/pedidos_status/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                        Dim request1 = New RestSharp.RestRequest(Method.PUT)
                        request1.AddHeader("Accept", "application/json")
                        request1.AddHeader("Content-Type", "application/json")
                        request1.AddHeader("Auth-Token", VTokenPedZap)

                        Dim CorpoStatusENT As New PedZap.ParametroBody
                        CorpoStatusENT.ped_status = "ENT"
                        CorpoStatusENT.ent_id = "1"
                        request1.AddParameter("application/json", JsonConvert.SerializeObject(CorpoStatusENT), ParameterType.RequestBody)

                        Dim response1 As IRestResponse = client1.Execute(request1)

                        ' If LOC succeeded but ENT fails, the platform stays at LOC, the row stays
                        ' unchanged and False is returned.
                        If CInt(response1.StatusCode) >= 200 And CInt(response1.StatusCode) <= 205 Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                            DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                            Me.Refresh()
                            Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim XIFood As New IFood
                            XIFood.Situacao = "F"
                            XIFood.AppDelivery = "L"
                            XIFood.IdEntrega = mCint(IdEntrega, 0)
                            XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                            XIFood.AtualizarIFood(XIFood)
                            exito = True
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "ELREBEX" Then
                If VCINNDIChave.Length > 0 Then
                    ' The status FINALIZADO, the key and the order number all go in the query
                    ' string of a POST with no body.
                    Dim client = New RestSharp.RestClient("https://elrebex.com.br/api/status_pedido.php?status=FINALIZADO&chave=" & VCINNDIChave & "&numeropedido=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Dim request = New RestSharp.RestRequest(Method.POST)
                    Dim response As IRestResponse = client.Execute(request)
                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                        Me.Refresh()
                        Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim XIFood As New IFood
                        XIFood.Situacao = "F"
                        XIFood.AppDelivery = "Q"
                        XIFood.IdEntrega = mCint(IdEntrega, 0)
                        XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        XIFood.AtualizarIFood(XIFood)
                        exito = True
                    Else
                    End If
                End If
            ElseIf NomeDelivery = "Meu Cardapio" Then
                ' A missing token object or an empty access_token triggers RetornaTokenMeuCardapio
                ' before the call.
                If XTokenMeuCardapio Is Nothing OrElse mCstr(XTokenMeuCardapio.access_token).Trim.Length = 0 Then
                    RetornaTokenMeuCardapio()
                End If
                ' The token is checked again after the refresh attempt; if it is still empty, no
                ' request is sent and the function returns False.
                If XTokenMeuCardapio.access_token.Trim.Length > 0 Then
                    Dim client = New RestSharp.RestClient(VUrlMeuCardapio & "/api/v1/pedidos/status")
                    Dim request = New RestSharp.RestRequest(Method.PUT)
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                    ' The form body carries codigo, the order id from cell 10, and status
                    ' entregue.
                    request.AddParameter("undefined", "codigo=" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "&status=entregue&undefined=", ParameterType.RequestBody)

                    Dim response As IRestResponse = client.Execute(request)
                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        Dim XRetorno As MeuCardapio.RetornaStatus
                        XRetorno = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaStatus)(response.Content)
                        ' An accepted HTTP code is not enough: the sucesso field of the JSON reply
                        ' must pass mBool as True. If it does not and data is present, that status
                        ' is shown to the user and False is returned.
                        If mBool(XRetorno.sucesso) = True Then
                            DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                            DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                            Me.Refresh()
                            Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                            Dim XIFood As New IFood
                            XIFood.Situacao = "F"
                            XIFood.AppDelivery = "J"
                            XIFood.IdEntrega = mCint(IdEntrega, 0)
                            XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                            XIFood.AtualizarIFood(XIFood)
                            exito = True
                        ElseIf XRetorno.data IsNot Nothing Then
                            ' Timer2 is enabled only while the message box is open and switched
                            ' off once it closes; the Catch does the same.
                            Timer2.Enabled = True
                            MsgBox("Status: " & mCstr(XRetorno.data.status), vbCritical + vbOKOnly)
                            Timer2.Enabled = False
                        End If
                    End If
                End If
            ElseIf NomeDelivery = "Goomer" Then

                ' If AutorizaTokenGoomer returns anything but True, Exit Function returns False
                ' with no request sent.
                If AutorizaTokenGoomer() = True Then

                    Dim client As RestSharp.RestClient
                    ' Only the exact text Produçao in ComboBox2 selects the production host; any
                    ' other text, empty included, selects the other host.
                    If ComboBox2.Text = "Produçao" Then
                        client = New RestSharp.RestClient("https://api-integration.goomer.app/orders/v1.1/update/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    Else
                        client = New RestSharp.RestClient("https://api-integration.goomer.ninja/orders/v1.1/update/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim)
                    End If

                    Dim request = New RestRequest(Method.POST)
                    ' The key is read from XRetornoToken.authToken right after AutorizaTokenGoomer
                    ' has returned True.
                    request.AddHeader("x-api-key", XRetornoToken.authToken)

                    Dim XCorpo As New Goomer.AtualizaStatusPedido
                    XCorpo.status = "finished"
                    request.AddParameter("application/json", JsonConvert.SerializeObject(XCorpo), ParameterType.RequestBody)

                    Dim response As IRestResponse = client.Execute(request)
                    If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                        DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                        DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                        Me.Refresh()
                        Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                        Dim XIFood As New IFood
                        XIFood.Situacao = "F"
                        XIFood.AppDelivery = "V"
                        XIFood.IdEntrega = mCint(IdEntrega, 0)
                        XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                        XIFood.AtualizarIFood(XIFood)
                        exito = True
                    ElseIf response.StatusCode = HttpStatusCode.Unauthorized Then
                        ' A 401 blanks the stored authToken and the call still returns False.
                        ' Other failure codes leave the token as it is.
                        XRetornoToken.authToken = ""
                    End If
                Else
                    Exit Function
                End If

            ElseIf NomeDelivery = "CardapioWeb" Then

                Dim client As RestSharp.RestClient
                ' This uses the same environment choice as Goomer: only Produçao picks the
                ' production host.
                If ComboBox2.Text = "Produçao" Then
                    client = New RestSharp.RestClient("https://integracao.cardapioweb.com/api/partner/v1/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "/finalize")
                Else
                    client = New RestSharp.RestClient("https://integracao.sandbox.cardapioweb.com/api/partner/v1/orders/" & DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim & "/finalize")
                End If
                Dim request = New RestRequest(Method.POST)
                request.AddHeader("Accept", "application/json")
                ' Authentication is the VTokenCardapioWeb key in the X-API-KEY header; the POST
                ' has no body.
                request.AddHeader("X-API-KEY", VTokenCardapioWeb)

                Dim response As IRestResponse = client.Execute(request)

                If CInt(response.StatusCode) >= 200 And CInt(response.StatusCode) <= 205 Then
                    DataGridView1.Rows(Indice).DefaultCellStyle.BackColor = Color.Yellow
                    DataGridView1.Rows(Indice).Cells(2).Value = "Finalizada"
                    Me.Refresh()
                    Dim IdEntrega As Integer = mCint(DataGridView1.Rows(Indice).Cells(3).Value, 0)
                    Dim XIFood As New IFood
                    XIFood.Situacao = "F"
                    ' AppDelivery here is the digit 1, not a letter.
                    XIFood.AppDelivery = "1"
                    XIFood.IdEntrega = mCint(IdEntrega, 0)
                    XIFood.IdDelivery = DataGridView1.Rows(Indice).Cells(10).Value.ToString.Trim
                    XIFood.AtualizarIFood(XIFood)
                    exito = True
                Else
                End If

            End If
            ' Only the platform branches that set exito to True return True. Exit Function leaves
            ' the Boolean at its default, False. After an exception exito is returned as it stood.
            Return exito
        Catch ex As Exception
            Timer2.Enabled = True
            ' The message names the platform that failed, and Timer2 runs only while the box is
            ' open.
            MsgBox("FinalizarEntrega (" & NomeDelivery & "): " & ex.Message, vbCritical + vbOKOnly)
            Timer2.Enabled = False
        End Try
        Return exito
    End Function

#End Region

End Class
