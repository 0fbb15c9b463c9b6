' Pulls orders from the ordering platform's REST API, or takes one order given as JSON text, and
' turns each into a local delivery record. With JSON text it deserializes and inserts that one
' order directly. Otherwise it lists orders, fetches each pending one in full and saves it to a
' file. It then asks the operator unless automatic approval is on, inserts the delivery, records
' the outcome through IFood and posts an accept or reject status back. Orders the listing reports
' as "DES" are matched to an earlier IFood record and their delivery is cancelled. Outcomes go to
' DataGridView1 for orders and DataGridRequisicao for request errors, and any exception ends the
' run with one error row.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A non-blank ArqJson selects the single-order path, which always returns before any polling;
    ''' a blank or omitted ArqJson runs the polling path, which needs VTokenPedZap.
    ''' </summary>
    Function ProcuraPedidosPendentesPedZap(Optional ArqJson As String = "")
        Try
            ' One converter instance serves the single-order path and every order in the polling
            ' loop.
            Dim TrataEntregaPedZap As New PedZap.Funcoes
            If ArqJson.Trim.Length > 0 Then
                ' Only the text before the first newline is kept, matching the one-order-per-line
                ' files written further down; for "{a}" & vbNewLine & "{b}" only "{a}" is parsed.
                ' A newline at index 0 is not trimmed, because the test is > 0.
                If (ArqJson.IndexOf(vbNewLine) > 0) Then ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbNewLine))
                'Convertendo
                Dim zObjRoot As PedZap.PedidoCompleto = JsonConvert.DeserializeObject(Of PedZap.PedidoCompleto)(ArqJson)
                ' If deserialization yields Nothing, no row is added and the function still exits
                ' below.
                If zObjRoot IsNot Nothing Then
                    Dim MovEntrega As New Entrega
                    Dim TMoventrega As New List(Of MovEntra)
                    Dim Clientes As New Clientes
                    ' The three new objects are handed to RetornaEntregaPedZap and then passed
                    ' unchanged to InsereEntrega, so their state after this call is what gets
                    ' inserted.
                    TrataEntregaPedZap.RetornaEntregaPedZap(zObjRoot, zObjRoot.ped_id, MovEntrega, TMoventrega, Clientes)
                    Dim NumeroEntrega As Long = 0
                    Dim IdEntrega As Long = 0
                    ' NumeroEntrega starts at 0 and is the success test, not the returned id. This
                    ' call differs from the polling path's insert only in the fourth argument,
                    ' True here and False there.
                    IdEntrega = MovEntrega.InsereEntrega(MovEntrega, NumeroEntrega, TMoventrega, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False)
                    If NumeroEntrega > 0 Then
                        ' After a successful insert, the new id is written back to the header and
                        ' to every item.
                        MovEntrega.IDENTREGA = IdEntrega
                        For Each Item In TMoventrega
                            Item.id_entrega = IdEntrega
                        Next
                        ' The row is labelled as a manual integration, and the boolean column is
                        ' True only when RETIRARBALCAO is "S".
                        DataGridView1.Rows.Add(False, "PedZap", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumeroEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, zObjRoot.ped_id, " ", "Integração Manual - " & zObjRoot.ped_id, IIf(MovEntrega.RETIRARBALCAO = "S", True, False), "E")
                        ' Selecting the new last row makes it CurrentRow, whose index ExibeEntrega
                        ' receives two lines below.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                    Else
                        ' A failed insert gets a red row and is not passed to ExibeEntrega.
                        DataGridView1.Rows.Add(False, "PedZap", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumeroEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, zObjRoot.ped_id, " ", zObjRoot.ped_id, False, " ")
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Me.Refresh()
                    End If
                End If
                ' The single-order path ends here whether or not the JSON parsed.
                Exit Function
            End If
            ' Polling runs only with a non-empty token; the Else branch handles the empty case.
            If VTokenPedZap.Length > 0 Then
                ' The whole listing pass runs twice per call, re-fetching the list each time.
                ' PedidoJaProcessado and PedidoJaCancelado decide whether an order seen in the
                ' first pass is handled again.
                For ZX As Integer = 1 To 2
                    ' TLS 1.2 is set process-wide before each listing request.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    Dim zClientx As New RestClient("https://www.deeliv.app/apiv1/pedidos/PEN/0")
                    Dim request As New RestRequest(Method.GET)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/json")
                    request.AddHeader("Auth-Token", VTokenPedZap)
                    Dim response As IRestResponse = zClientx.Execute(request)
                    ' Any status from 200 to 205 inclusive counts as success; anything else logs
                    ' its code and description in DataGridRequisicao and skips this pass.
                    If (response.StatusCode >= 200 And response.StatusCode <= 205) Then
                        'Convertendo Todos .
                        Dim zObjRoot = JsonConvert.DeserializeObject(Of List(Of PedZap.Pedido))(response.Content)
                        If zObjRoot IsNot Nothing Then
                            For Each Pedido In zObjRoot
                                'Não Integrado.
                                Dim SSITUA = ""
                                SSITUA = Pedido.ped_status
                                ' Only "PEN" orders that PedidoJaProcessado does not report are
                                ' imported, using the same "L" code that the IFood records below
                                ' store as AppDelivery.
                                If SSITUA = "PEN" And Not PedidoJaProcessado(Pedido.ped_id, "L", "", Nothing) Then
                                    ' Each pending order is fetched in full by its trimmed id.
                                    Dim client As New RestClient("https://www.deeliv.app/apiv1/pedido_completo/" & Pedido.ped_id.Trim)
                                    Dim request2 As New RestRequest(Method.GET)
                                    request2.AddHeader("Accept", "application/json")
                                    request2.AddHeader("Content-Type", "application/json")
                                    request2.AddHeader("Auth-Token", VTokenPedZap)
                                    Dim response2 As IRestResponse = client.Execute(request2)
                                    If (response2.StatusCode >= 200 And response2.StatusCode <= 205) Then
                                        Dim zObjRoot2 As PedZap.PedidoCompleto = JsonConvert.DeserializeObject(Of PedZap.PedidoCompleto)(response2.Content)
                                        If zObjRoot2 IsNot Nothing Then
                                            ' The listing's ped_id overwrites whatever the
                                            ' full-order response carried, so the file and all
                                            ' later records use the listing id.
                                            zObjRoot2.ped_id = Pedido.ped_id
                                            Dim ArqJsonPedido As String = JsonConvert.SerializeObject(zObjRoot2)
                                            ' The PedZap folder under the startup path is created
                                            ' on demand.
                                            If Not IO.Directory.Exists(Application.StartupPath & "\PedZap") Then
                                                Directory.CreateDirectory(Application.StartupPath & "\PedZap")
                                            End If
                                            If IO.Directory.Exists(Application.StartupPath & "\PedZap") Then
                                                ' The file is opened in append mode, so a second
                                                ' fetch of the same id adds another line; the
                                                ' single-order path reads only the first line.
                                                Using outputFile As New StreamWriter(Application.StartupPath & "\PedZap\" & Pedido.ped_id.Trim & ".Json", True)
                                                    outputFile.WriteLine(ArqJsonPedido)
                                                    outputFile.Close()
                                                End Using
                                            End If
                                            Dim MovEntrega As New Entrega
                                            Dim TMoventrega As New List(Of MovEntra)
                                            Dim Clientes As New Clientes
                                            TrataEntregaPedZap.RetornaEntregaPedZap(zObjRoot2, Pedido.ped_id.Trim, MovEntrega, TMoventrega, Clientes)
                                            ' Confirma starts at 0, which is not DialogResult.OK,
                                            ' so any path that leaves it unset leads to rejection.
                                            Dim Confirma As Integer = 0
                                            ' Only DialogResult.OK approves. Any
                                            ' other result, such as closing the window, falls to
                                            ' the reject branch and sends REJ.
                                            If AprovacaoAutomaticaIntegracao Then
                                                Confirma = DialogResult.OK
                                            Else
                                                ' The dialog receives the same objects that
                                                ' InsereEntrega will use if the order is approved.
                                                Dim FrmExibe As New FrmExibePedido
                                                FrmExibe.Text = "Pedido " & "PedZap"
                                                FrmExibe.XEntrega = MovEntrega
                                                FrmExibe.TMoventra = TMoventrega
                                                FrmExibe.XCliente = Clientes
                                                FrmExibe.NomePlataforma = "PedZap"
                                                ' For these two VCodLoja values the dialog opens
                                                ' minimized and without an owner; for all other
                                                ' stores it is modal to this form.
                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                    FrmExibe.WindowState = FormWindowState.Minimized
                                                    Confirma = FrmExibe.ShowDialog()
                                                Else
                                                    Confirma = FrmExibe.ShowDialog(Me)
                                                End If
                                                ' The dialog is disposed explicitly because
                                                ' ShowDialog does not dispose the form on close.
                                                FrmExibe.Dispose()
                                            End If
                                            ' Any playing system sound is stopped once the
                                            ' decision is made, whether the approval was automatic
                                            ' or manual.
                                            My.Computer.Audio.Stop()
                                            If Confirma = DialogResult.OK Then
                                                ' ArqJson is reused to hold the serialized order,
                                                ' which goes both into the grid row and into the
                                                ' IFood record.
                                                ArqJson = JsonConvert.SerializeObject(zObjRoot2)
                                                Dim NumeroEntrega As Long = 0
                                                Dim IdEntrega2 As Long = 0
                                                ' The success test is again NumeroEntrega > 0.
                                                IdEntrega2 = MovEntrega.InsereEntrega(MovEntrega, NumeroEntrega, TMoventrega, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False)
                                                If NumeroEntrega > 0 Then
                                                    MovEntrega.IDENTREGA = IdEntrega2
                                                    For Each Item In TMoventrega
                                                        Item.id_entrega = IdEntrega2
                                                    Next
                                                    DataGridView1.Rows.Add(False, "PedZap", "Integrada", IdEntrega2, "OK", " ", " ", "OK", NumeroEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.ped_id, " ", Pedido.ped_id, IIf(MovEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()
                                                    ExibeEntrega(DataGridView1.CurrentRow.Index)
                                                    'InsereiFood.
                                                    Dim IFood As New IFood With {.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString, .Motivo = "", .NumEntrega = NumeroEntrega, .PastaLeitura = "", .Situacao = "T", .IdEntrega = mCint(IdEntrega2, 0), .AppDelivery = "L", .IdDelivery = Pedido.ped_id, .Code = Pedido.ped_id, .TipoLcto = "E", .JSon = ArqJson}
                                                    IFood.InsereIFood(IFood)
                                                    'Aprovar Pedido.
                                                    Dim clientx As New RestClient("https://www.deeliv.app/apiv1/pedidos_status/" & Pedido.ped_id.Trim)
                                                    Dim request3 As New RestRequest(Method.POST)
                                                    Dim xBody As New PedZap.ParametroBody
                                                    xBody.ped_status = "ACE"
                                                    xBody.ent_id = "1"
                                                    request3.AddHeader("Accept", "application/json")
                                                    request3.AddHeader("Content-Type", "application/json")
                                                    request3.AddHeader("Auth-Token", VTokenPedZap)
                                                    request3.AddParameter("application/json", JsonConvert.SerializeObject(xBody), ParameterType.RequestBody)
                                                    Dim responsex As IRestResponse = clientx.Execute(request3)
                                                    ' Only 200 counts as success here, unlike the
                                                    ' 200–205 range used for the GET requests; a 201,
                                                    ' for example, is logged as an error.
                                                    If responsex.StatusCode = Net.HttpStatusCode.OK Then
                                                    Else
                                                        DataGridRequisicao.Rows.Add("PedZap", Now.ToShortDateString & " " & Now.ToLongTimeString, "Pedido " & Pedido.ped_id & ": " & responsex.StatusCode.ToString & " - " & responsex.StatusDescription)
                                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                                                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                                                        Me.Refresh()
                                                    End If
                                                Else
                                                    ' When the insert fails, no IFood record is written
                                                    ' and no status is posted back for the order.
                                                    DataGridView1.Rows.Add(False, "PedZap", "Não Integrada", IdEntrega2, "Falha", " ", " ", "Falha", NumeroEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.ped_id, " ", Pedido.ped_id, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()
                                                End If
                                            Else
                                                'Rejeitar pedido
                                                Dim clientx As New RestClient("https://www.deeliv.app/apiv1/pedidos_status/" & Pedido.ped_id.Trim)
                                                ' This is the reject path, reached for any Confirma
                                                ' other than OK, including a dialog closed without
                                                ' approval.
                                                Dim request3 As New RestRequest(Method.POST)
                                                Dim xBody As New PedZap.ParametroBody
                                                xBody.ped_status = "REJ"
                                                xBody.ent_id = "1"
                                                request3.AddHeader("Accept", "application/json")
                                                request3.AddHeader("Content-Type", "application/json")
                                                request3.AddHeader("Auth-Token", VTokenPedZap)
                                                request3.AddParameter("application/json", JsonConvert.SerializeObject(xBody), ParameterType.RequestBody)
                                                Dim responsex As IRestResponse = clientx.Execute(request3)
                                                ' The row and the "R" record are written only on
                                                ' 200; any other response is neither logged nor
                                                ' recorded.
                                                If responsex.StatusCode = Net.HttpStatusCode.OK Then
                                                    DataGridView1.Rows.Add(False, "PedZap", "Rejeitada", 0, "Rejeitada Pelo Operador", " ", " ", " ", 0, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.ped_id, " ", Pedido.ped_id, False, " ")
                                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                    Me.Refresh()
                                                    'InsereiFood.
                                                    Dim IFood As New IFood With {.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString, .Motivo = "", .NumEntrega = "0", .PastaLeitura = "", .Situacao = "R", .IdEntrega = 0, .AppDelivery = "L", .IdDelivery = Pedido.ped_id, .Code = Pedido.ped_id}
                                                    ' The rejection record has no JSON or TipoLcto, and
                                                    ' its IdEntrega is 0, so the cancellation branch
                                                    ' below never acts on it.
                                                    IFood.InsereIFood(IFood)
                                                End If
                                            End If
                                        End If
                                    End If
                                ElseIf SSITUA = "DES" And Not PedidoJaCancelado(Pedido.ped_id, "L") Then
                                    'Verificando se já tem um lançamento.
                                    Dim IFood As New IFood
                                    ' For a "DES" order not yet cancelled, the earlier record is
                                    ' looked up by the platform id and the "L" code.
                                    IFood = IFood.RetornaIFood("", Pedido.ped_id, "L", "", "")
                                    ' Cancellation needs a record with IdEntrega > 0 and a
                                    ' Situacao other than "C". A record with IdEntrega 0, or one
                                    ' already marked "C", is skipped.
                                    If IFood IsNot Nothing AndAlso (mCint(IFood.IdEntrega, 0) > 0 And IFood.Situacao <> "C") Then
                                        'Cancelar Solicitação.
                                        Dim Entrega As New Entrega
                                        Entrega = Entrega.RetornaEntrega(IFood.IdEntrega, 0, Nothing, "")
                                        ' The linked delivery must exist and have a positive
                                        ' NUMERO before a cancellation is tried.
                                        If Entrega IsNot Nothing AndAlso mCint(Entrega.NUMERO, 0) > 0 Then
                                            ' The record is updated and the row added only when
                                            ' CancelaEntrega returns True; otherwise nothing is
                                            ' logged.
                                            If Entrega.CancelaEntrega("", "", Entrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False) Then
                                                IFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                IFood.Motivo = "Cancelado Pela Plataforma"
                                                IFood.Situacao = "C"
                                                IFood.AppDelivery = "L"
                                                IFood.CancelarIFood(IFood)
                                                DataGridView1.Rows.Add(False, "PedZap", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", Entrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.ped_id, " ", Pedido.ped_id, False, " ")
                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Me.Refresh()
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' A failed listing request logs its status code and description in red.
                        DataGridRequisicao.Rows.Add("PedZap", Now.ToShortDateString & " " & Now.ToLongTimeString, response.StatusCode.ToString & " - " & response.StatusDescription)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                        DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                        Me.Refresh()
                    End If
                Next
            Else
                If VTokenPedZap.Length = 0 Then
                    ' With no token, a red configuration message is logged, control passes to the
                    ' Button1 click handler, and the function returns.
                    DataGridRequisicao.Rows.Add("PedZap", Now.ToShortDateString & " " & Now.ToLongTimeString, "Informações Insuficientes na Configuração PedZap")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
                    DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
                    Me.Refresh()
                    Button1_Click(Button1, New System.EventArgs())
                    Exit Function
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the remaining orders and passes of this call and is logged as
            ' one red row with its message.
            DataGridRequisicao.Rows.Add("PedZap", Now.ToShortDateString & " " & Now.ToLongTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try
    End Function
End Class
