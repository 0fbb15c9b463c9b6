' Handles a group of Form1 events: two date boxes that reject text IsDate cannot parse, menu items
' that open per-service configuration dialogs, a delivery-time box saved straight to the Config
' table, and a button that sends checked grid orders to external delivery services. Timer1 is
' turned off while a modal dialog or the dispatch loop runs and turned back on afterwards, and
' every message box is bracketed by enabling and then disabling Timer2. The dispatch handler reads
' each grid row and finds its delivery through Entrega.RetornaEntrega. It then calls the service's
' REST API through RestSharp and, on success, marks the row "Logistica" and records the change
' with IFood.InsereIFood. Failures are gathered into one message shown after the loop instead of
' stopping it.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Runtime.Remoting.Contexts
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Interop
Imports Integracao.Module1
Imports Integracao.IFoodMerchantAPI
Imports Newtonsoft.Json
Imports RestSharp
Imports JWT

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validation runs only when RetornaSomenteNumero leaves some text, so a blank box is accepted.
    ''' Otherwise IsDate must accept the text under the current culture. A rejected value is cleared
    ''' and focus goes back to the box.
    ''' </summary>
    Private Sub TxData1_LostFocus(sender As Object, e As EventArgs) Handles TxData1.LostFocus
        If RetornaSomenteNumero(TxData1.Text).Length > 0 Then
            If Not IsDate(TxData1.Text) Then
                Timer2.Enabled = True
                MsgBox("Data Invalida", MsgBoxStyle.Critical)
                Timer2.Enabled = False
                ' After clearing, the box is empty, so the next LostFocus passes the first check
                ' and does not raise the message again.
                TxData1.Text = ""
                TxData1.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same check as TxData1_LostFocus, applied to the second date box.
    ''' </summary>
    Private Sub TxData2_LostFocus(sender As Object, e As EventArgs) Handles TxData2.LostFocus
        If RetornaSomenteNumero(TxData2.Text).Length > 0 Then
            If Not IsDate(TxData2.Text) Then
                Timer2.Enabled = True
                MsgBox("Data Invalida", MsgBoxStyle.Critical)
                Timer2.Enabled = False
                TxData2.Text = ""
                TxData2.Focus()
            End If
        End If
    End Sub

    Private Sub UberEatsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UberEatsToolStripMenuItem.Click
        ' ShowDialog blocks until the dialog closes, so Timer1 stays off for the whole time the
        ' configuration window is open.
        Timer1.Enabled = False
        Dim XFrm As New FrmConfigUberEats
        XFrm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub UaiRangoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UaiRangoToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim XFrm As New FrmConfigUaiRango
        XFrm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves the delivery window in minutes to Config. The statement has no filter, so every Config
    ''' row gets the value. The module variable is updated only after the write succeeds.
    ''' </summary>
    Private Sub TxTempoEntrega_LostFocus(sender As Object, e As EventArgs) Handles TxTempoEntrega.LostFocus
        Dim XSql As New SqlCommand()
        Try
            ' The text goes through RetornaSomenteNumero and mCint before being concatenated into
            ' the statement as a bare number, not a quoted string.
            XSql.CommandText = "Update Config Set PrazoMinutosEntregaAposExpedicaoIntegracao=" & mCint(RetornaSomenteNumero(TxTempoEntrega.Text), 0)
            XSql.Connection = New SqlConnection(ConexaoTaltatix)
            XSql.Connection.Open()
            XSql.ExecuteNonQuery()
            ' This line runs only if ExecuteNonQuery returned, so a failed update leaves the
            ' in-memory value as it was.
            VPrazoMinutosEntregaAposExpedicaoIntegracao = mCint(RetornaSomenteNumero(TxTempoEntrega.Text), 0)
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            ' Closing in Finally releases the connection whether the update succeeded or threw.
            XSql.Connection.Close()
        End Try


    End Sub

    Private Sub DeliveryMuchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeliveryMuchToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim xFrm As New FrmConfigDeliveryMuch
        xFrm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Walks every grid row. Column 0 is the check box, column 1 names the service, column 2 holds
    ''' the status, column 8 the delivery number and column 10 the service's order code. Timer1
    ''' stays off for the whole loop and is restored in Finally even when an exception ends the loop
    ''' early.
    ''' </summary>
    Private Sub Button10_Click_1(sender As Object, e As EventArgs) Handles Button10.Click
        Timer1.Enabled = False
        Try
            ' XReturno becomes False on the first failure, and XMensagem gains one line per failed
            ' row, so later rows are still attempted.
            Dim XReturno As Boolean = True
            Dim XMensagem As String = ""
            For XCont2 As Integer = 0 To DataGridView1.Rows.Count - 1
                ' VB's And does not short-circuit, so both status comparisons are evaluated even
                ' for unchecked rows. The comparison here is upper-cased, while the branches below
                ' compare the status with exact case.
                If DataGridView1.Rows(XCont2).Cells(0).Value And DataGridView1.Rows(XCont2).Cells(2).Value.ToString.ToUpper <> "CANCELADA" And DataGridView1.Rows(XCont2).Cells(2).Value.ToString.ToUpper <> "REJEITADA" Then
                    ' IFoodMerchant rows are sent only when the status is exactly "Confirmada" and
                    ' an order code is present. Checked rows that match neither branch are skipped
                    ' without touching XReturno.
                    If DataGridView1.Rows(XCont2).Cells(1).Value = "IFoodMerchant" And DataGridView1.Rows(XCont2).Cells(2).Value = "Confirmada" And DataGridView1.Rows(XCont2).Cells(10).Value.ToString().Length > 0 Then
                        Dim XEntrega As New Entrega
                        ' The delivery is looked up by the column 8 number, and NUMERO greater
                        ' than zero is taken as proof that it was found.
                        XEntrega = XEntrega.RetornaEntrega(0, mCint(DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim, 0), Nothing, "")
                        If XEntrega.NUMERO > 0 Then
                            Dim XCodigo = DataGridView1.Rows(XCont2).Cells(10).Value.ToString().Trim()
                            ' ServicePointManager is process-wide, so forcing TLS 1.2 here also
                            ' applies to every later connection the process opens.
                            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                            Dim XClient As New RestClient("https://merchant-api.ifood.com.br/order/v1.0/orders/" + XCodigo + "/readyToPickup")
                            Dim XRequest As New RestRequest(Method.POST)
                            ' The bearer token comes from the shared XTokenIFoodMerchant, and this
                            ' handler does not request a new one.
                            XRequest.AddHeader("Authorization", "Bearer " & XTokenIFoodMerchant.accessToken)
                            XRequest.AddHeader("Content-Type", "application/json")
                            Dim responsex As IRestResponse = XClient.Execute(XRequest)
                            ' Any status from 200 to 205 counts as success. For example, 204
                            ' passes, while 206 or 401 records a failure for this row.
                            If responsex.StatusCode >= 200 And responsex.StatusCode <= 205 Then
                                DataGridView1.Rows(XCont2).Cells(2).Value = "Logistica"
                                ' The loop runs on the UI thread, so Refresh is what lets the new
                                ' status appear before the remaining rows are processed.
                                Me.Refresh()
                                ' Records the move to logistics with Situacao "L" and AppDelivery
                                ' "H". IdEntrega goes through mCint while IdDelivery takes
                                ' IDENTREGA as it is.
                                Dim XIFood As New IFood
                                With XIFood
                                    .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                    .Motivo = ""
                                    .NumEntrega = XEntrega.NUMERO
                                    .PastaLeitura = ""
                                    .Situacao = "L"
                                    .IdEntrega = mCint(XEntrega.IDENTREGA, 0)
                                    .AppDelivery = "H"
                                    .IdDelivery = XEntrega.IDENTREGA
                                End With
                                XIFood.InsereIFood(XIFood)
                            Else
                                XReturno = False
                                XMensagem &= "IFoodMerchant - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Requisição Pronto Para Retirar Falhou" & vbCrLf
                            End If
                        Else
                            XReturno = False
                            XMensagem &= "IFoodMerchant - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " Não Encontrada" & vbCrLf
                        End If
                    ElseIf DataGridView1.Rows(XCont2).Cells(1).Value = "Delivery Much" And DataGridView1.Rows(XCont2).Cells(2).Value = "Integrada" And DataGridView1.Rows(XCont2).Cells(10).Value.ToString().Length > 0 Then
                        Dim Xentrega As New Entrega
                        Xentrega = Xentrega.RetornaEntrega(0, mCint(DataGridView1.Rows(XCont2).Cells(8).Value.ToString().Trim, 0), Nothing, "")
                        If Xentrega.NUMERO > 0 Then
                            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                            ' A fresh OAuth token is requested for every qualifying row, using the
                            ' password grant and the trimmed credentials held in the V-prefixed
                            ' module variables.
                            Dim client = New RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                            Dim request = New RestRequest(Method.POST)
                            Dim js As New DeliveryMuch.Jsontoken
                            js.grant_type = "password"
                            js.client_id = VDeliveryMuchClientID.Trim
                            ' Besides trimming, any embedded CR+LF pairs are removed from the
                            ' secret before it is serialized.
                            js.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbCrLf, "")
                            js.username = VDeliveryMuchUserName.Trim
                            js.password = VDeliveryMuchPassword.Trim
                            js.scope = "offline_access"
                            request.AddParameter("application/json", JsonConvert.SerializeObject(js), ParameterType.RequestBody)
                            Dim restResponse = client.Execute(request)
                            Dim TokenDel As New DeliveryMuch.token
                            ' Only 200 and 201 are accepted here, a narrower range than the order
                            ' calls allow. Both this failure and a null deserialization produce
                            ' the same "Token Não Gerado" line.
                            If restResponse.StatusCode = HttpStatusCode.OK Or restResponse.StatusCode = HttpStatusCode.Created Then
                                TokenDel = JsonConvert.DeserializeObject(Of DeliveryMuch.token)(restResponse.Content)
                                If TokenDel IsNot Nothing Then
                                    If TokenDel.access_token.Length > 0 Then
                                        ' When VLojaDeliveryMuchAberta is False, no order is sent
                                        ' and the row fails with "Loja Fechada".
                                        If VLojaDeliveryMuchAberta Then
                                            Dim XSerializador = New JWT.Serializers.JsonNetSerializer()
                                            Dim XProvider = New JWT.UtcDateTimeProvider()
                                            Dim Xvalidator = New JWT.JwtValidator(XSerializador, XProvider)
                                            Dim XUrlEncoder = New JwtBase64UrlEncoder()
                                            Dim XAlg = New JWT.Algorithms.HMACSHA256Algorithm
                                            Dim XDecoder As New JWT.JwtDecoder(XSerializador, Xvalidator, XUrlEncoder, XAlg)
                                            ' Decodes the access token into the JSON text of its
                                            ' claims, from which the company list is read.
                                            Dim xjson = XDecoder.Decode(TokenDel.access_token)
                                            Dim UserCom As DeliveryMuch.user_claims
                                            ' The namespaced claim key is renamed to "user" so
                                            ' that JsonConvert can bind it to the user property of
                                            ' user_claims.
                                            xjson = xjson.Replace("https://deliverymuch.com.br/user_claims", "user")
                                            UserCom = JsonConvert.DeserializeObject(Of DeliveryMuch.user_claims)(xjson)
                                            If UserCom IsNot Nothing Then
                                                If UserCom.user IsNot Nothing Then
                                                    If UserCom.user.companies IsNot Nothing Then
                                                        If UserCom.user.companies.Count > 0 Then
                                                            ' Only the first company in the token's claims is
                                                            ' used, both in the request path and as the order's
                                                            ' owner.
                                                            Dim clientPedido = New RestClient("https://api.deliverymuch.com.br/companies/" & UserCom.user.companies(0).ToString.Trim & "/offline-orders")
                                                            Dim requestPedido = New RestRequest(Method.POST)
                                                            requestPedido.AddHeader("Authorization", "Bearer " & TokenDel.access_token)
                                                            Dim XPedidoLog As New DeliveryMuch.PedidoLogistica
                                                            Dim xendereco As New DeliveryMuch.Address
                                                            Dim xcliente As New DeliveryMuch.customer
                                                            xendereco.city = Xentrega.Cidade.Trim
                                                            xendereco.complement = Xentrega.Complement.Trim
                                                            xendereco.district = Xentrega.BAIRRO.Trim
                                                            ' The street number and state name are sent empty,
                                                            ' and the coordinates are 0,0. Only the state
                                                            ' acronym is filled.
                                                            xendereco.number = ""
                                                            xendereco.postal_code = Xentrega.CEP.Trim
                                                            xendereco.reference = Xentrega.Reference.Trim
                                                            xendereco.state = ""
                                                            xendereco.state_acronym = Xentrega.UF.Trim
                                                            xendereco.street = Xentrega.Endereco.Trim
                                                            xendereco.lat = 0
                                                            xendereco.lng = 0
                                                            XPedidoLog.address = xendereco
                                                            xcliente.id = Xentrega.CLIENTE
                                                            xcliente.name = Xentrega.NOMCLIENTE.Trim
                                                            xcliente.phone = Xentrega.FONE.Trim
                                                            XPedidoLog.customer = xcliente
                                                            ' The estimated time is read from the TxTempoEntrega
                                                            ' text at send time, not from the saved setting. The
                                                            ' preparation time is fixed at 10.
                                                            XPedidoLog.estimated_time = mCint(TxTempoEntrega.Text, 0)
                                                            XPedidoLog.id = Xentrega.IDENTREGA
                                                            ' IIf evaluates both arguments before choosing. A
                                                            ' blank payment name falls back to "Dinheiro".
                                                            XPedidoLog.payment_method = IIf(Xentrega.NOMEFORMA.Trim.Length > 0, Xentrega.NOMEFORMA.Trim, "Dinheiro")
                                                            XPedidoLog.preparation_time = 10
                                                            XPedidoLog.subtotal = Xentrega.SUBTOTAL
                                                            XPedidoLog.title = "Produtos"
                                                            requestPedido.AddParameter("application/json", JsonConvert.SerializeObject(XPedidoLog), ParameterType.RequestBody)
                                                            Dim restResponsePedido = clientPedido.Execute(requestPedido)
                                                            If restResponsePedido.StatusCode >= 200 And restResponsePedido.StatusCode <= 205 Then
                                                                DataGridView1.Rows(XCont2).Cells(2).Value = "Logistica" : Me.Refresh()
                                                                Dim XIFood As New IFood
                                                                With XIFood
                                                                    .DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                    .Motivo = ""
                                                                    .NumEntrega = Xentrega.NUMERO
                                                                    .PastaLeitura = ""
                                                                    .Situacao = "L"
                                                                    ' Unlike the IFoodMerchant branch, IdEntrega here
                                                                    ' comes from grid column 3, and AppDelivery is "M".
                                                                    .IdEntrega = mCint(DataGridView1.Rows(XCont2).Cells(3).Value, 0)
                                                                    .AppDelivery = "M"
                                                                    .IdDelivery = Xentrega.IDENTREGA
                                                                End With
                                                                XIFood.InsereIFood(XIFood)
                                                            Else
                                                                XReturno = False
                                                                XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Requisição Pedido Offline Falhou" & vbCrLf
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Runs after the nested checks, so a missing claims
                                            ' object, user, company list or an empty list each add
                                            ' a single "Empresa Não Definida" line. A successful
                                            ' send does not reach this.
                                            If UserCom Is Nothing OrElse UserCom.user Is Nothing OrElse UserCom.user.companies Is Nothing OrElse UserCom.user.companies.Count = 0 Then
                                                XReturno = False
                                                XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Empresa Não Definida" & vbCrLf
                                            End If
                                        Else
                                            XReturno = False
                                            XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Loja Fechada" & vbCrLf
                                        End If
                                    Else
                                        XReturno = False
                                        XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Token Não Definido" & vbCrLf
                                    End If
                                Else
                                    XReturno = False
                                    XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Token Não Gerado" & vbCrLf
                                End If
                            Else
                                XReturno = False
                                XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " - Token Não Gerado" & vbCrLf
                            End If
                        Else
                            XReturno = False
                            XMensagem &= "Delivery Much - " & "Entrega " & DataGridView1.Rows(XCont2).Cells(8).Value.ToString.Trim & " Não Definida" & vbCrLf
                        End If
                    End If
                End If
            Next
            ' One summary box per click: a success message only if no row failed, otherwise every
            ' accumulated failure line together.
            If XReturno Then
                Timer2.Enabled = True
                MsgBox("Operação Efetuada Com Sucesso", MsgBoxStyle.Information)
                Timer2.Enabled = False
            Else
                Timer2.Enabled = True
                MsgBox(XMensagem, MsgBoxStyle.Critical)
                Timer2.Enabled = False
            End If
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message)
            Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub


End Class
