' Handles manual Delivery Much actions from the main form, plus a set of configuration menu
' entries. Button11 walks the checked grid rows. For each Delivery Much row whose stored delivery
' is in state L, it gets an OAuth password-grant token, reads the company id from the token's
' claims and posts the cancellation. It then records the outcome both as a new grid row and
' through AtualizarIFood. Button12 runs the same token flow to PATCH the store's delivery and
' pickup times, while the pickup box's LostFocus writes its value to the Config table. Handlers
' that can block pause Timer1 and restore it afterwards, and each message box is preceded by
' enabling Timer2, whose tick sends Enter to close it.
Imports System.Data.SqlClient
Imports System.Net
Imports RestSharp
Imports Newtonsoft.Json
Imports JWT

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        ' Timer1 stays off for the whole handler and is turned back on in Finally, so its work
        ' does not run while this loop changes the grid; Finally runs on every exit, including
        ' exceptions.
        Timer1.Enabled = False
        Try
            ' With no rows at all, the handler only shows the "Nenhuma Entrega" message.
            If DataGridView1.Rows.Count > 0 Then
                Dim n As Integer
                ' OK turns False for any checked row rejected by the Situacao check, and MError
                ' collects one CR LF–terminated line per such row; both are reported once, after
                ' the loop.
                Dim OK As Boolean = True
                Dim MError As String = ""
                Dim OKItem As String = ""
                Dim IdPedido As Long
                Dim IdEntrega As Long
                ' A VB For loop evaluates its end value once when it starts, so result rows
                ' appended inside the loop are never visited. For example, with 3 rows and one
                ' success, n runs 0 to 2 and the new row at index 3 is skipped.
                For n = 0 To DataGridView1.Rows.Count - 1
                    ' Column 0 is the selection checkbox; only checked rows are processed, and
                    ' each is unchecked again at the end of its iteration.
                    If DataGridView1.Rows(n).Cells(0).Value Then
                        ' Column 10 supplies the order id and column 8 the delivery id, both
                        ' converted through mCint with 0 as second argument; they are copied into
                        ' the result row added below.
                        IdPedido = mCint(DataGridView1.Rows(n).Cells(10).Value, 0)
                        IdEntrega = mCint(DataGridView1.Rows(n).Cells(8).Value, 0)
                        ' Checked rows from the five listed apps with a non-empty column 10 are
                        ' left untouched here. VB And/Or evaluate both sides, so
                        ' Cells(10).Value.ToString runs for every checked row; a Nothing there
                        ' throws, and the Catch then ends the whole loop.
                        If Not (((DataGridView1.Rows(n).Cells(1).Value = "IFoodMerchant") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Or
                                ((DataGridView1.Rows(n).Cells(1).Value = "Neemo") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Or
                                ((DataGridView1.Rows(n).Cells(1).Value = "Wabiz") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Or
                                ((DataGridView1.Rows(n).Cells(1).Value = "Melrelio") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Or
                                ((DataGridView1.Rows(n).Cells(1).Value = "UaiRango") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0))) Then
                            ' Only Delivery Much rows with a non-empty column 10 reach the
                            ' cancellation. Column 3 is the key passed to BuscaEntrega, and a
                            ' Nothing result skips the row without any message.
                            If ((DataGridView1.Rows(n).Cells(1).Value = "Delivery Much") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Then
                                Dim Entrega As New IFood : Entrega = BuscaEntrega(DataGridView1.Rows(n).Cells(3).Value)
                                If Not (Entrega Is Nothing) Then
                                    'Efetivar
                                    If Entrega.Situacao = "L" Then
                                        ' Reached only when the stored delivery's Situacao is "L";
                                        ' any other state is reported through MError instead. All
                                        ' four credentials must be non-empty, otherwise a
                                        ' configuration message is shown and nothing is sent for
                                        ' this row.
                                        If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                                            ' Sets TLS 1.2 process-wide through
                                            ' ServicePointManager before the HTTPS calls, so it
                                            ' also applies to every later connection in the
                                            ' process.
                                            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                                            Dim Client As New RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                                            ' The token request is an OAuth password grant with
                                            ' scope offline_access, sent as a JSON body rather
                                            ' than a form body.
                                            Dim RequestToken As New RestRequest(Method.POST)
                                            Dim ObjToken As New DeliveryMuch.Jsontoken
                                            ObjToken.grant_type = "password"
                                            ObjToken.client_id = VDeliveryMuchClientID.Trim
                                            ' The secret is trimmed and also stripped of CR LF
                                            ' pairs inside it, so a value stored across several
                                            ' lines is sent as one string.
                                            ObjToken.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbNewLine, "")
                                            ObjToken.username = VDeliveryMuchUserName.Trim
                                            ObjToken.password = VDeliveryMuchPassword.Trim
                                            ObjToken.scope = "offline_access"
                                            RequestToken.AddParameter("application/json", JsonConvert.SerializeObject(ObjToken), ParameterType.RequestBody)
                                            ' RestSharp's Execute reports transport failures in
                                            ' the response rather than throwing, so a failed
                                            ' connection arrives as a status other than 200/201
                                            ' and is dropped by the check below.
                                            Dim Response As IRestResponse = Client.Execute(RequestToken)
                                            Dim TokenAcesso As New DeliveryMuch.token
                                            ' Only 200 and 201 are accepted for the token; any
                                            ' other status, or a body that deserializes to
                                            ' Nothing, ends this row with no message.
                                            If Response.StatusCode = System.Net.HttpStatusCode.OK Or Response.StatusCode = System.Net.HttpStatusCode.Created Then
                                                TokenAcesso = JsonConvert.DeserializeObject(Of DeliveryMuch.token)(Response.Content)
                                                If Not (TokenAcesso Is Nothing) Then
                                                    If TokenAcesso.access_token.Length > 0 Then
                                                        ' The cancellation is only attempted while
                                                        ' VLojaDeliveryMuchAberta is True; otherwise the
                                                        ' "Loja Fechada" message is shown.
                                                        If VLojaDeliveryMuchAberta Then
                                                            ' The decoder is assembled from the serializer,
                                                            ' validator, URL encoder and HMAC-SHA256 algorithm.
                                                            ' Decode is then called with only the token and
                                                            ' returns the payload JSON used below.
                                                            Dim serializer = New JWT.Serializers.JsonNetSerializer()
                                                            Dim provider = New JWT.UtcDateTimeProvider()
                                                            Dim validator = New JWT.JwtValidator(serializer, provider)
                                                            Dim urlEncoder = New JWT.JwtBase64UrlEncoder()
                                                            Dim algorithm = New JWT.Algorithms.HMACSHA256Algorithm()
                                                            Dim decoder = New JWT.JwtDecoder(serializer, validator, urlEncoder, algorithm)
                                                            ' The payload stores the user claims under a
                                                            ' URI-named key; replacing that key text with "user"
                                                            ' lets Json.NET map it onto the user property of
                                                            ' user_claims.
                                                            Dim UserClaims As DeliveryMuch.user_claims = JsonConvert.DeserializeObject(Of DeliveryMuch.user_claims)(decoder.Decode(TokenAcesso.access_token).Replace("https://deliverymuch.com.br/user_claims", "user"))
                                                            If Not (UserClaims Is Nothing) Then
                                                                If Not (UserClaims.user Is Nothing) Then
                                                                    If Not (UserClaims.user.companies Is Nothing) Then
                                                                        ' The first entry of companies becomes the company
                                                                        ' id in the URL; with a missing or empty list
                                                                        ' nothing is sent and no message appears.
                                                                        If (UserClaims.user.companies.Count > 0) Then
                                                                            Dim ClientEfetivacao As New RestClient("https://api.deliverymuch.com.br/companies/" + UserClaims.user.companies(0).ToString.Trim + "/offline-orders")
                                                                            Dim EfetivacaoPedido As New RestRequest(Method.POST)
                                                                            ' The access token from the grant goes in a Bearer
                                                                            ' header, and the body carries only the delivery's
                                                                            ' id, taken from Entrega.IdDelivery.
                                                                            EfetivacaoPedido.AddHeader("Authorization", "Bearer " + TokenAcesso.access_token)
                                                                            Dim Pedido As New DeliveryMuch.CancelaLogistica
                                                                            Pedido.id = Entrega.IdDelivery
                                                                            EfetivacaoPedido.AddParameter("application/json", JsonConvert.SerializeObject(Pedido), ParameterType.RequestBody)
                                                                            Dim ResponseEfetivacao As IRestResponse = ClientEfetivacao.Execute(EfetivacaoPedido)
                                                                            ' Any status from 200 to 205 inclusive counts as
                                                                            ' success, for example 204 No Content is accepted
                                                                            ' while 206 is not.
                                                                            If ResponseEfetivacao.StatusCode >= Net.HttpStatusCode.OK And ResponseEfetivacao.StatusCode <= 205 Then
                                                                                ' The result row follows the grid's 15-column
                                                                                ' layout. Column 0 is unchecked, then come app name,
                                                                                ' operation, order id and status, delivery id in
                                                                                ' column 8, timestamp in 9, the order id again in 10
                                                                                ' and False in 13.
                                                                                DataGridView1.Rows.Add(False, "Delivery Much", "Canc. Logistica", IdPedido, "OK", " ", " ", "OK", IdEntrega,
                                                                                                        Now.ToShortDateString & " " & Now.ToShortTimeString, IdPedido, " ", " ", False, " ")
                                                                                ' Making the new last row's first cell current
                                                                                ' scrolls it into view. Refresh repaints at once,
                                                                                ' because the handler keeps running on the UI thread
                                                                                ' until all rows are done.
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Refresh()
                                                                                ' A fresh IFood object carries only the values to
                                                                                ' store: Situacao "X", the current timestamp, empty
                                                                                ' Motivo and PastaLeitura, and AppDelivery "M".
                                                                                Dim NEntrega As New IFood
                                                                                NEntrega.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                NEntrega.Motivo = ""
                                                                                NEntrega.PastaLeitura = ""
                                                                                NEntrega.Situacao = "X"
                                                                                ' Only the request's own record is marked, by the
                                                                                ' IdDelivery "Requisitar Logística" wrote.
                                                                                NEntrega.IdDelivery = Entrega.IdDelivery
                                                                                NEntrega.AppDelivery = "M"
                                                                                ' The grid row is added before this call; if
                                                                                ' AtualizarIFood throws, the Catch reports it and
                                                                                ' the row already listed as OK stays in the grid.
                                                                                NEntrega.AtualizarIFood(NEntrega)
                                                                            Else
                                                                                ' Any status outside 200–205 appends a "Falha" row
                                                                                ' with the same layout and leaves the stored
                                                                                ' delivery record unchanged.
                                                                                DataGridView1.Rows.Add(False, "Delivery Much", "Logistica", IdPedido, "Falha", " ", " ", "Falha", IdEntrega,
                                                                                                        Now.ToShortDateString & " " & Now.ToShortTimeString, IdPedido, " ", " ", False, " ")
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Refresh()
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' Timer2 is enabled just before MsgBox so that its
                                                            ' tick presses Enter and closes the modal box, and
                                                            ' it is disabled once MsgBox returns. Every message
                                                            ' box in this class follows this pattern.
                                                            Timer2.Enabled = True
                                                            MsgBox("Loja Delivery Much Fechada", MsgBoxStyle.Critical) : Timer2.Enabled = False
                                                        End If
                                                    Else
                                                        Timer2.Enabled = True
                                                        MsgBox("Token Não Definido", MsgBoxStyle.Critical) : Timer2.Enabled = False
                                                    End If
                                                End If
                                            End If
                                        Else
                                            Timer2.Enabled = True
                                            MsgBox("Informações Insuficientes Na Configuração Delivery Much", MsgBoxStyle.Critical) : Timer2.Enabled = False
                                        End If
                                    Else
                                        ' The delivery id from column 8 identifies the rejected
                                        ' row in the summary shown after the loop.
                                        OK = False : MError &= "Entrega - Delivery Much - " & DataGridView1.Rows(n).Cells(8).Value & " Deve Estar Com Logistica Efetuada" & vbCr & vbLf
                                    End If
                                End If
                            Else
                                If Not (((DataGridView1.Rows(n).Cells(1).Value = "ByFood") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Or
                                   ((DataGridView1.Rows(n).Cells(1).Value = "PediZap") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0))) Then
                                    If ((DataGridView1.Rows(n).Cells(1).Value = "AnotaAi") And (DataGridView1.Rows(n).Cells(10).Value.ToString.Length > 0)) Then

                                    End If
                                End If
                            End If
                        End If
                        ' Every checked row is unchecked here whatever happened to it, including
                        ' rows of other apps that nothing above acted on.
                        DataGridView1.Rows(n).Cells(0).Value = False
                    End If
                Next
                ' After the loop a single box shows OKItem when no row failed the Situacao check,
                ' otherwise the accumulated MError lines.
                If OK Then
                    Timer2.Enabled = True
                    MsgBox(OKItem, MsgBoxStyle.Information) : Timer2.Enabled = False
                Else
                    Timer2.Enabled = True
                    MsgBox(MError, MsgBoxStyle.Critical) : Timer2.Enabled = False
                End If
            Else
                Timer2.Enabled = True
                MsgBox("Nenhuma Entrega Existente Para Esta Operação", MsgBoxStyle.Critical) : Timer2.Enabled = False
            End If
        Catch ex As Exception
            ' Any exception, including HTTP, JSON or JWT decoding errors, stops the remaining
            ' rows; only its message is shown.
            Timer2.Enabled = True
            MsgBox(ex.Message) : Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    Private Sub TxTempoRetirada_LostFocus(sender As Object, e As EventArgs) Handles TxTempoRetirada.LostFocus
        ' The connection is created inside the Try, and Finally closes it both on success and
        ' after a failed ExecuteNonQuery.
        Dim Cmm As New SqlCommand

        Try
            ' The text passes through RetornaSomenteNumero and then mCint with 0 as second
            ' argument, so an integer is concatenated into the SQL. The UPDATE has no WHERE
            ' clause, so every Config row receives the value.
            Cmm.CommandText = "Update Config Set PrazoMinutosRetirada=" & mCint(RetornaSomenteNumero(TxTempoRetirada.Text), 0)
            Cmm.Connection = New SqlConnection(ConexaoTaltatix)
            Cmm.Connection.Open()
            Cmm.ExecuteNonQuery()
        Catch EX As Exception
            Timer2.Enabled = True
            MsgBox(EX.Message) : Timer2.Enabled = False
        Finally
            Cmm.Connection.Close()
        End Try
    End Sub

    'Alterar Tempo Delivery/Retirada
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        ' Timer1 is paused for the handler and resumed in Finally, as in Button11.
        Timer1.Enabled = False
        Try
            ' Only "Delivery Much" sends anything; every other listed name and Case Else just
            ' report "Opção Inexistente".
            Select Case ComboBox1.Text
                Case "IFoodMerchant"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "ZENVAFEN"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "Melrelio"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "Delivery Direto"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "Neemo"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "Wabiz"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "UberEats"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "UaiRango"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "Delivery Much"
                    ' Same credential check, token grant and claim decoding as the cancellation in
                    ' Button11, but ending in a PATCH on the company resource instead of a POST.
                    If VDeliveryMuchClientID.Length > 0 And VDeliveryMuchClientSecret.Length > 0 And VDeliveryMuchUserName.Length > 0 And VDeliveryMuchPassword.Length > 0 Then
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        Dim Client As New RestClient("https://auth.deliverymuch.com.br/oauth/token/")
                        Dim RequestToken As New RestRequest(Method.POST)
                        Dim ObjToken As New DeliveryMuch.Jsontoken
                        ObjToken.grant_type = "password"
                        ObjToken.client_id = VDeliveryMuchClientID.Trim
                        ObjToken.client_secret = VDeliveryMuchClientSecret.Trim.Replace(vbNewLine, "")
                        ObjToken.username = VDeliveryMuchUserName.Trim
                        ObjToken.password = VDeliveryMuchPassword.Trim
                        ObjToken.scope = "offline_access"
                        RequestToken.AddParameter("application/json", JsonConvert.SerializeObject(ObjToken), ParameterType.RequestBody)
                        Dim Response As IRestResponse = Client.Execute(RequestToken)
                        Dim TokenAcesso As New DeliveryMuch.token
                        If Response.StatusCode = System.Net.HttpStatusCode.OK Or Response.StatusCode = System.Net.HttpStatusCode.Created Then
                            TokenAcesso = JsonConvert.DeserializeObject(Of DeliveryMuch.token)(Response.Content)
                            If Not (TokenAcesso Is Nothing) Then
                                If TokenAcesso.access_token.Length > 0 Then
                                    If VLojaDeliveryMuchAberta Then
                                        Dim serializer = New JWT.Serializers.JsonNetSerializer()
                                        Dim provider = New JWT.UtcDateTimeProvider()
                                        Dim validator = New JWT.JwtValidator(serializer, provider)
                                        Dim urlEncoder = New JWT.JwtBase64UrlEncoder()
                                        Dim algorithm = New JWT.Algorithms.HMACSHA256Algorithm()
                                        Dim decoder = New JWT.JwtDecoder(serializer, validator, urlEncoder, algorithm)
                                        Dim UserClaims As DeliveryMuch.user_claims = JsonConvert.DeserializeObject(Of DeliveryMuch.user_claims)(decoder.Decode(TokenAcesso.access_token).Replace("https://deliverymuch.com.br/user_claims", "user"))
                                        If Not (UserClaims Is Nothing) Then
                                            If Not (UserClaims.user Is Nothing) Then
                                                If Not (UserClaims.user.companies Is Nothing) Then
                                                    If (UserClaims.user.companies.Count > 0) Then
                                                        ' The company id from the token's claims is the last
                                                        ' segment of the URL; the PATCH body holds only the
                                                        ' two times.
                                                        Dim ClientEspera As New RestClient("https://api.deliverymuch.com.br/companies/" + UserClaims.user.companies(0).ToString.Trim)
                                                        Dim TempoEntrega As New RestRequest(Method.PATCH)
                                                        TempoEntrega.AddHeader("Authorization", "Bearer " + TokenAcesso.access_token)
                                                        Dim Tempo As New DeliveryMuch.TempoEntregaRetirada
                                                        ' Both times are converted through mCint with 0 as
                                                        ' second argument. Unlike TxTempoRetirada_LostFocus,
                                                        ' the text is not passed through
                                                        ' RetornaSomenteNumero first, and nothing is written
                                                        ' to the database here.
                                                        Tempo.delivery_time = mCint(TxTempoEntrega.Text, 0)
                                                        Tempo.pickup_time = mCint(TxTempoRetirada.Text, 0)
                                                        TempoEntrega.AddParameter("application/json", JsonConvert.SerializeObject(Tempo), ParameterType.RequestBody)
                                                        Dim ResponseRecebido As IRestResponse = ClientEspera.Execute(TempoEntrega)
                                                        ' Timer2 is enabled once before whichever of the two
                                                        ' messages follows and disabled after it returns.
                                                        Timer2.Enabled = True
                                                        ' The 200 to 205 inclusive range counts as success,
                                                        ' the same rule as in Button11.
                                                        If ResponseRecebido.StatusCode >= Net.HttpStatusCode.OK And ResponseRecebido.StatusCode <= 205 Then
                                                            MsgBox("Operação Efetuada Com Sucesso", MsgBoxStyle.Information)
                                                        Else
                                                            MsgBox("Nenhuma Operação Efetuada", MsgBoxStyle.Critical)
                                                        End If
                                                        Timer2.Enabled = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        Timer2.Enabled = True
                                        MsgBox("Loja Delivery Much Fechada", MsgBoxStyle.Critical) : Timer2.Enabled = False
                                    End If
                                Else
                                    Timer2.Enabled = True
                                    MsgBox("Token Não Definido", MsgBoxStyle.Critical) : Timer2.Enabled = False
                                End If
                            End If
                        End If
                    Else
                        Timer2.Enabled = True
                        MsgBox("Informações Insuficientes Na Configuração Delivery Much", MsgBoxStyle.Critical) : Timer2.Enabled = False
                    End If
                Case "ByFood"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "PediZap"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case "AnotaAi"
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
                Case Else
                    Timer2.Enabled = True
                    MsgBox("Opção Inexistente", MsgBoxStyle.Critical) : Timer2.Enabled = False
            End Select
        Catch ex As Exception
            Timer2.Enabled = True
            MsgBox(ex.Message) : Timer2.Enabled = False
        Finally
            Timer1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Checking CheckBox1 pauses integration by setting IntegrarPedidos to False and stopping
    ''' Timer1; unchecking restores both. The other handlers here turn Timer1 back on after their
    ''' work regardless of this box.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            IntegrarPedidos = False : Timer1.Enabled = False
        Else
            IntegrarPedidos = True : Timer1.Enabled = True
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' Sends Enter to whichever window has focus, which is how an open MsgBox gets closed.
        ' False makes the call return without waiting for the keystroke to be processed.
        My.Computer.Keyboard.SendKeys(vbCr, False)
    End Sub

    Private Sub ByFoodToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ByFoodToolStripMenuItem.Click
        ' Each configuration entry pauses Timer1 while its dialog is open. ShowDialog blocks until
        ' the dialog closes, so Timer1 restarts only afterwards.
        Timer1.Enabled = False
        ' Passing Me makes this form the dialog's owner; the entries from Rappi onward show their
        ' dialogs without an owner.
        Dim Frm As New FrmConfigByFood : Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub RSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RSToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigPediZap : Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub AnotaAiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AnotaAiToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigAnotaAi : Frm.ShowDialog(Me)
        Timer1.Enabled = True
    End Sub

    Private Sub RappiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RappiToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigRappi : Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub ELREBEXToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ELREBEXToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigELREBEX : Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub PedZapToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PedZapToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigPedZap : Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub FoodyDeliveryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FoodyDeliveryToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigFoodyDelivery : Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub MacAddressToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MacAddressToolStripMenuItem.Click
        Timer1.Enabled = False
        ' Uses the same pause-and-resume of Timer1 around a modal dialog as the configuration
        ' entries.
        Dim Mac As New FrmMacAddress
        Mac.ShowDialog()
        Timer1.Enabled = True
    End Sub

    Private Sub AiqFomeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AiqFomeToolStripMenuItem.Click
        Timer1.Enabled = False
        Dim Frm As New FrmConfigAiqFome : Frm.ShowDialog()
        Timer1.Enabled = True
    End Sub

End Class
