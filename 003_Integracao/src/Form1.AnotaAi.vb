' Pulls orders from the AnotaAi partner API into the local delivery system, or imports a single
' order from JSON text when ArqJson is supplied. In polling mode one list request drives a loop.
' Each listed order is sorted by its check status and by local lookups, then fetched in detail,
' filtered and optionally shown to the operator. It is then saved as a delivery entry or as table
' items, recorded in the IFood table and acknowledged to the API with accept or finalize. Raw
' responses are appended to JSON files in an AnotaAi folder beside the executable. DataGridView1
' gets a row for each handled order and DataGridRequisicao logs requests, using form-level state
' for the token, the approval flag, the store code and the operator.
Imports Newtonsoft
Imports RestSharp
Imports System.Data.OleDb
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ArqJson chooses the mode. Non-blank text is parsed as one order and inserted at once, with
    ''' no filters, no dialog and no API acknowledgement. Blank text runs a full poll. Results and
    ''' failures are reported through the two grids rather than thrown, because one Try covers the
    ''' whole body.
    ''' </summary>
    Public Function ProcuraPedidosPendentesAnotaAi(Optional ArqJson As String = "") As Object
        ' The only handler sits outside the order loop. An exception on one order ends the poll at
        ' that point. Orders handled earlier keep their inserts, records and API calls.
        Try
            ' One helper instance serves both modes. It maps an order onto a delivery entry, its
            ' item list and its customer.
            Dim FuncoesAnotaAi As New AnotaAi.Funcoes()

            If ArqJson.Trim.Length > 0 Then
                ' Only the text before the first CRLF is kept. For "{A}" & vbCrLf & "{B}", IndexOf
                ' returns 3 and Mid(…, 1, 3) keeps "{A}". A CRLF at position 0 gives 0, which
                ' fails the > 0 test, so the text is left whole.
                If ArqJson.IndexOf(vbCrLf) > 0 Then
                    ArqJson = Mid(ArqJson, 1, ArqJson.IndexOf(vbCrLf))
                End If

                ' Each backslash in the text is turned into a space before deserializing.
                Dim oPedidoAnotaAi As AnotaAi.Pedido = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AnotaAi.Pedido)(ArqJson.Replace("\"c, " "c))

                If oPedidoAnotaAi IsNot Nothing Then
                    Dim XEntrega As Entrega = New Entrega()
                    Dim TMoventra As New List(Of MovEntra)
                    Dim XCliente As Clientes = New Clientes
                    Dim IdEntrega As Long = 0
                    Dim NumEntrega As Long = 0
                    ' The helper must fill the three new objects before anything is inserted.
                    FuncoesAnotaAi.RetornaEntregaAnotaAi(oPedidoAnotaAi, XEntrega, TMoventra, XCliente)
                    ' The call is the same as the polling one except for the first flag, which is
                    ' True here. The returned number goes to NumEntrega and becomes the entry id.
                    ' IdEntrega is passed as the second argument, and it is what the next test
                    ' reads.
                    NumEntrega = XEntrega.InsereEntrega(XEntrega, IdEntrega, TMoventra, True, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, True, False, False, False, True, False, False, False, False, False, False, False, False)

                    ' Success depends on IdEntrega being positive, not on the returned number. A
                    ' zero leads to the red Não Integrada row below.
                    If IdEntrega > 0 Then
                        XEntrega.IDENTREGA = NumEntrega
                        ' Each item is stamped with the returned id so it points at the entry just
                        ' inserted.
                        For Each Mv As MovEntra In TMoventra
                            Mv.id_entrega = NumEntrega
                        Next
                        ' The row holds fifteen values. Column 2 is the status text, column 3 the
                        ' returned number, column 8 the second-argument number and column 10 the
                        ' order id. Column 13 is a checkbox that is True when RETIRARBALCAO is
                        ' "S".
                        DataGridView1.Rows.Add(False, "AnotaAi", "Integrada", NumEntrega, "OK", " ", " ", "OK", IdEntrega, Now.ToShortDateString() & " " & Now.ToShortTimeString, oPedidoAnotaAi.info.id, " ", "Integração Manual - " & oPedidoAnotaAi.info.id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                        ' Selecting the new row makes it CurrentRow, which ExibeEntrega is then
                        ' given by index.
                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Refresh()

                        ExibeEntrega(DataGridView1.CurrentRow.Index)
                    Else

                        ' The failure row keeps the same column layout, shows both numbers as they
                        ' came back, and is painted red after being added.
                        DataGridView1.Rows.Add(False, "AnotaAi", "Não Integrada", NumEntrega, "Falha", " ", " ", "Falha", IdEntrega, Now.ToShortDateString() & " " & Now.ToShortTimeString, oPedidoAnotaAi.info.id, " ", oPedidoAnotaAi.info.id, False, " ")
                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red

                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If

                End If
            Else

                ' A blank token skips every network call and goes to the configuration-failure
                ' branch at the end.
                If VAnotaAiToken.Length > 0 Then
                    'Rota para sabermos quais pedidos estão pendentes
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ' One list request is made per run. Each order handled below comes from this
                    ' response.
                    Dim ClientRota As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/ping/list")
                    Dim Requestrota As New RestRequest(Method.GET)
                    ' The token is sent unchanged in the Authorization header of this request and
                    ' every later one. Only the logged text masks it.
                    Requestrota.AddHeader("Authorization", VAnotaAiToken)
                    Requestrota.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    ' Execute is synchronous, so the form waits for the reply. A transport failure
                    ' reports StatusCode 0, which is outside the accepted range and produces the
                    ' FALHA log row.
                    Dim Responserota As IRestResponse = ClientRota.Execute(Requestrota)

                    ' Any status from 200 to 205 counts as success. An empty body deserializes to
                    ' Nothing and ends the run at the checks below.
                    If Responserota.StatusCode >= 200 And Responserota.StatusCode <= 205 Then
                        ' The success log shows the request with the token replaced by ***.
                        DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK - https://api-parceiros.anota.ai/partnerauth/ping/list&Authorization=***&Content-Type=application/x-www-form-urlencoded")
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()

                        ' The body is parsed before it is written to disk. A body that fails to
                        ' parse throws to the handler and is never saved.
                        Dim ListaPedido As AnotaAi.ListaPedido = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AnotaAi.ListaPedido)(Responserota.Content)

                        ' The folder is created on demand. The next check only guards the write in
                        ' case creation had no effect.
                        If Not Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                            Directory.CreateDirectory(Application.StartupPath & "\AnotaAi")
                        End If

                        If Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                            ' The file name is built from the current date and time passed through
                            ' RetornaSomenteNumero. The True argument opens the file for
                            ' appending, so two polls in the same second add to one file.
                            Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\AnotaAi\ListaDePedidos_" & RetornaSomenteNumero(Now.ToShortDateString) & "_" & RetornaSomenteNumero(Now.ToLongTimeString) & ".Json", True)
                                writer.WriteLine(Responserota.Content)
                                writer.Close()
                            End Using
                        End If

                        ' A missing list or missing info ends the run quietly after the raw body
                        ' has been saved. The OK request row is already logged, but no order rows
                        ' are added.
                        If ListaPedido Is Nothing Then
                            Exit Function
                        End If

                        If ListaPedido.info Is Nothing Then
                            Exit Function
                        End If

                        ' A Nothing docs list throws here, and the handler reports it as a generic
                        ' failure.
                        For Each Pedido As AnotaAi.docs In ListaPedido.info.docs
                            Dim YStatus As String = ""
                            ' check picks the branch: 0, 1, 2, 3 or -2 lead to integration, 6 to
                            ' cancellation and anything else to the diagnostic dump. The
                            ' comparison is on text after mCstr, so the value must convert to
                            ' exactly these strings.
                            YStatus = mCstr(Pedido.check)

                            ' Local lookups identify an order by the platform _id together with
                            ' app code "T", the same code written into each IFood record below.
                            Dim AppDeliverySource As String = Pedido._id
                            Dim AppDelivery As String = "T"
                            Dim TipoLcto As String = ""
                            Dim XClassIFood As IFood = Nothing

                            ' PedidoJaProcessado also receives TipoLcto and XClassIFood, but only
                            ' its Boolean result is used afterwards.
                            Dim RetPed As Boolean = PedidoJaProcessado(AppDeliverySource, AppDelivery, TipoLcto, XClassIFood)
                            Dim RetPedExcluido As Boolean = PedidoJaCancelado(Pedido._id, "T")

                            ' Integration needs a pending status and both lookups negative. An
                            ' order with status 1 that is already recorded fails this test and,
                            ' not being 6, falls to the diagnostic branch. Status 6 is handled
                            ' whatever the lookups returned.
                            If (YStatus = "0" Or YStatus = "1" Or YStatus = "2" Or YStatus = "3" Or YStatus = "-2") And RetPed = False And RetPedExcluido = False Then
                                '--------------------------------------------------------------------
                                'Rota para Procurar Pedidos que não foram visualizados ainda por Id 
                                '--------------------------------------------------------------------
                                Dim ClientRota2 As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/ping/get/" & Pedido._id.Trim)
                                ' The detail request uses the trimmed id with the same headers.
                                ' Its body, not the list entry, is what gets integrated.
                                Dim Requestrota2 As New RestRequest(Method.GET)
                                Requestrota2.AddHeader("Authorization", VAnotaAiToken)
                                Requestrota2.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                Dim Responserota2 As IRestResponse = ClientRota2.Execute(Requestrota2)

                                ' A failed detail request only adds a FALHA log row with the body.
                                ' Nothing is recorded locally for the order.
                                If Responserota2.StatusCode >= 200 And Responserota2.StatusCode <= 205 Then
                                    DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK - https://api-parceiros.anota.ai/partnerauth/ping/get/" & Pedido._id.Trim & "&Authorization=***&Content-Type=application/x-www-form-urlencoded")
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Refresh()

                                    Dim PedidoAnotaAi As AnotaAi.Pedido = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AnotaAi.Pedido)(Responserota2.Content)

                                    If PedidoAnotaAi IsNot Nothing Then
                                        ' ProcessaPedido starts True, and each filter can only
                                        ' clear it. FiltroCanal keeps the channel reason so the
                                        ' rejection branch can tell a channel rejection from a
                                        ' date rejection.
                                        Dim ProcessaPedido As Boolean = True
                                        Dim DtaHoraPedidoAnotaAi As Date = Nothing
                                        Dim DtaHoraInicio As Date = Nothing
                                        Dim FiltroCanal As String = ""
                                        ' The sales channel must equal ANOTAAI, ignoring case. Any
                                        ' other channel is rejected and named in the reason text.
                                        If mCstr(PedidoAnotaAi.info.salesChannel).ToUpper <> "ANOTAAI" Then
                                            ProcessaPedido = False
                                            FiltroCanal = " Canal de Venda é " & mCstr(PedidoAnotaAi.info.salesChannel) & ". "
                                        End If
                                        If RetPed = True Then
                                            ProcessaPedido = False
                                            FiltroCanal = " Canal de Venda é IFood. "
                                        End If
                                        ' The start-date filter runs only when DataNeemo holds
                                        ' digits and parses as a date. Otherwise every order
                                        ' passes this filter.
                                        If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then
                                            If IsDate(DataNeemo.Text) Then
                                                DtaHoraInicio = CDate(DataNeemo.Text)
                                                ' createdAt is read by position. Characters 9-10 are
                                                ' the day, 6-7 the month and 1-4 the year, so
                                                ' "YYYY-MM-DDThh:mm…" becomes "DD/MM/YYYY" before
                                                ' CDate. Only the calendar date survives, and CDate
                                                ' parses it with the current culture.
                                                DtaHoraPedidoAnotaAi = CDate(Mid(PedidoAnotaAi.info.createdAt, 9, 2) & "/" & Mid(PedidoAnotaAi.info.createdAt, 6, 2) & "/" & Mid(PedidoAnotaAi.info.createdAt, 1, 4))
                                                ' Rejection needs both dates in the same year and a
                                                ' start day later than the order day. An order on
                                                ' day 40 with a start on day 42 gives 2 and is
                                                ' rejected. The same day gives 0 and passes, and so
                                                ' does any order from an earlier year.
                                                If Year(DtaHoraPedidoAnotaAi) = Year(DtaHoraInicio) And DateDiff(DateInterval.DayOfYear, DtaHoraPedidoAnotaAi, DtaHoraInicio) > 0 Then
                                                    ProcessaPedido = False
                                                End If
                                            End If
                                        End If
                                        ' Only orders that passed every filter reach saving, and
                                        ' saving first goes through approval.
                                        If ProcessaPedido = True Then

                                            If Not Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                                Directory.CreateDirectory(Application.StartupPath & "\AnotaAi")
                                            End If

                                            If Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                                ' The detail body is appended to a file named after
                                                ' the order id, so each fetch of the same order adds
                                                ' another line.
                                                Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\AnotaAi\" & Pedido._id.Trim & ".Json", True)
                                                    writer.WriteLine(Responserota2.Content)
                                                    writer.Close()
                                                End Using
                                            End If

                                            ' ArqJson is reused to hold the re-serialized order.
                                            ' It goes into the sixteenth grid column and into the
                                            ' IFood JSon field.
                                            ArqJson = Newtonsoft.Json.JsonConvert.SerializeObject(PedidoAnotaAi)

                                            Dim XEntrega As Entrega = New Entrega()
                                            Dim TMoventra As New List(Of MovEntra)
                                            Dim XCliente As Clientes = New Clientes

                                            ' Mapping happens before approval, so the dialog shows
                                            ' the same entry, items and customer that will be
                                            ' saved.
                                            FuncoesAnotaAi.RetornaEntregaAnotaAi(PedidoAnotaAi, XEntrega, TMoventra, XCliente)

                                            ' The sound starts only if the file exists. It loops
                                            ' in the background until the Stop after approval, so
                                            ' it keeps playing while the dialog is open.
                                            If System.IO.File.Exists(Application.StartupPath & "\sino.wav") Then
                                                My.Computer.Audio.Play(Application.StartupPath & "\sino.wav", AudioPlayMode.BackgroundLoop)
                                            End If

                                            Dim Aprovacao As Integer = 0

                                            ' With automatic approval the dialog is skipped and
                                            ' the order is saved as if OK had been pressed.
                                            If AprovacaoAutomaticaIntegracao = True Then
                                                Aprovacao = DialogResult.OK
                                            Else

                                                ' The dialog receives the mapped objects and the raw
                                                ' order. Its DialogResult, stored as an Integer, is
                                                ' the only value read back.
                                                Dim Frm As New FrmExibePedido
                                                Frm.Text = "Pedido AnotaAi"
                                                Frm.XEntrega = XEntrega
                                                Frm.TMoventra = TMoventra
                                                Frm.XCliente = XCliente
                                                Frm.PedidoAnotaAi = PedidoAnotaAi

                                                ' For the two store codes listed, the dialog opens
                                                ' minimized with no owner form. Other stores get a
                                                ' normal dialog owned by this form.
                                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                    Frm.WindowState = FormWindowState.Minimized
                                                    Aprovacao = Frm.ShowDialog()
                                                Else
                                                    Aprovacao = Frm.ShowDialog(Me)
                                                End If
                                                ' Disposed right away, because a form shown with
                                                ' ShowDialog is not disposed when it closes.
                                                Frm.Dispose()
                                            End If

                                            ' Stop runs after both approval paths, including
                                            ' automatic approval where nothing was started, so the
                                            ' loop ends before saving.
                                            My.Computer.Audio.Stop()

                                            Dim NumEntrega As Long = 0
                                            Dim IdEntrega As Long = 0
                                            ' Any result other than OK is treated as an operator
                                            ' rejection and goes to the Rejeitada branch.
                                            If Aprovacao = DialogResult.OK Then

                                                ' DELIVERY and TAKE orders, and LOCAL orders with no
                                                ' digits in pdv.table, become delivery entries.
                                                ' LOCAL orders with a table number go to table
                                                ' items. Any other type matches neither branch and
                                                ' gets no record, no grid row and no accept.
                                                If PedidoAnotaAi.info.type.Trim.ToUpper = "DELIVERY" Or
                                                PedidoAnotaAi.info.type.Trim.ToUpper = "TAKE" Or
                                            (PedidoAnotaAi.info.type.Trim.ToUpper = "LOCAL" AndAlso (PedidoAnotaAi.info.pdv Is Nothing OrElse (PedidoAnotaAi.info.pdv IsNot Nothing AndAlso RetornaSomenteNumero(mCstr(PedidoAnotaAi.info.pdv.table)).Length = 0))) Then
                                                    '-------------------------------------------
                                                    'Confirmar pedidos que foram visualizados 
                                                    '-------------------------------------------

                                                    IdEntrega = XEntrega.InsereEntrega(XEntrega, NumEntrega, TMoventra, False, False, False, False, False, Nothing, False, False, False, False, False, False, False, False, True, False, False, False, True, False, False, False, False, False, False, False, False)

                                                    ' Only the variable names swap here. NumEntrega is
                                                    ' the second argument that signals success, and
                                                    ' IdEntrega holds the returned id. This matches the
                                                    ' manual path, where the returned number is also
                                                    ' written to IDENTREGA.
                                                    If NumEntrega > 0 Then
                                                        XEntrega.IDENTREGA = IdEntrega
                                                        For Each Mv As MovEntra In TMoventra
                                                            Mv.id_entrega = IdEntrega
                                                        Next

                                                        ' The layout matches the manual row plus a sixteenth
                                                        ' value holding the order JSON. Column 3 again gets
                                                        ' the returned id and column 8 the second-argument
                                                        ' number.
                                                        DataGridView1.Rows.Add(False, "AnotaAi", "Integrada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id, " ", Pedido._id, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Refresh()

                                                        ' Shows the entry for the row just selected.
                                                        ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                        'Inserir Pedido   
                                                        Dim XClassIFood2 As IFood = New IFood
                                                        ' The local record is written before the accept
                                                        ' call. A failed accept therefore still leaves the
                                                        ' order recorded with situation "T" and entry type
                                                        ' "E".
                                                        XClassIFood2.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                        XClassIFood2.Motivo = ""
                                                        XClassIFood2.NumEntrega = NumEntrega
                                                        XClassIFood2.PastaLeitura = ""
                                                        XClassIFood2.Situacao = "T"
                                                        XClassIFood2.IdEntrega = mCint(IdEntrega, 0)
                                                        XClassIFood2.AppDelivery = "T"
                                                        XClassIFood2.IdDelivery = Pedido._id
                                                        XClassIFood2.Code = Pedido._id
                                                        XClassIFood2.TipoLcto = "E"
                                                        XClassIFood2.JSon = ArqJson
                                                        XClassIFood2.InsereIFood(XClassIFood2)

                                                        ' Accept is sent only after a successful insert. A
                                                        ' failed insert never tells the platform the order
                                                        ' was taken.
                                                        Dim ClientRota3 As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/order/accept/" & Pedido._id.Trim)
                                                        Dim Requestrota3 As New RestRequest(Method.POST)
                                                        Requestrota3.AddHeader("Authorization", VAnotaAiToken)
                                                        Requestrota3.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                        Dim Responserota3 As IRestResponse = ClientRota3.Execute(Requestrota3)

                                                        ' A failed accept paints the row red and logs the
                                                        ' status code and body. The delivery entry and the
                                                        ' local record stay in place.
                                                        If Responserota3.StatusCode >= 200 And Responserota3.StatusCode <= 205 Then
                                                            DataGridView1.Rows(DataGridView1.CurrentRow.Index).Cells(2).Value = "Integrada"
                                                        Else
                                                            DataGridView1.Rows(DataGridView1.CurrentRow.Index).DefaultCellStyle.BackColor = Color.Red
                                                            DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Accept - Falha - " & Responserota3.StatusCode & " - " & Responserota3.Content)
                                                        End If
                                                    Else
                                                        ' An insert that reports zero adds a red Não
                                                        ' Integrada row. It writes no IFood record and sends
                                                        ' no accept.
                                                        DataGridView1.Rows.Add(False, "AnotaAi", "Não Integrada", IdEntrega, "Falha", " ", " ", "Falha", NumEntrega, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id, " ", Pedido._id, False, " ")

                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red

                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Refresh()

                                                    End If

                                                ElseIf PedidoAnotaAi.info.type.Trim.ToUpper = "LOCAL" AndAlso PedidoAnotaAi.info.pdv IsNot Nothing _
                                            AndAlso RetornaSomenteNumero(mCstr(PedidoAnotaAi.info.pdv.table)).Length > 0 Then
                                                    'Inserir Movenra
                                                    For Each Mvent As MovEntra In TMoventra
                                                        ' The table number is the digits of pdv.table. It is
                                                        ' recomputed for each item and gives the same result
                                                        ' each time.
                                                        Dim YMesa As String = RetornaSomenteNumero(mCstr(PedidoAnotaAi.info.pdv.table))
                                                        Dim ClassCartao As Cartao = New Cartao()
                                                        ' RetornaCartao looks up the card for that table. An
                                                        ' empty CARTAO skips the item without a message, and
                                                        ' the accept below is still sent even if every item
                                                        ' was skipped.
                                                        ClassCartao = ClassCartao.RetornaCartao(YMesa)

                                                        If ClassCartao.CARTAO.Length > 0 Then
                                                            Dim xTermin1 As New Termin1
                                                            xTermin1.aplicacao = "I"
                                                            xTermin1.CANCELA = ""
                                                            ' The card field is the card code followed by its
                                                            ' SEQUENCIA passed through ColocaEspaco with width
                                                            ' 4.
                                                            xTermin1.CARTAO = ClassCartao.CARTAO & ColocaEspaco(ClassCartao.SEQUENCIA.ToString.Trim, 4)
                                                            xTermin1.CODLOJA = ClassCartao.CODLOJA

                                                            ' Commission applies only when both the card and the
                                                            ' item carry "S". Any other pair gives "N".
                                                            If ClassCartao.COMISSAO = "S" And Mvent.Comissao = "S" Then
                                                                xTermin1.COMISSAO = "S"
                                                            Else
                                                                xTermin1.COMISSAO = "N"
                                                            End If

                                                            ' Kitchen routing flags are copied from the item
                                                            ' unchanged.
                                                            xTermin1.COZA = Mvent.COZA
                                                            xTermin1.COZB = Mvent.COZB
                                                            xTermin1.COZC = Mvent.COZC
                                                            xTermin1.DEPART = Mvent.DEPART
                                                            xTermin1.FISCAL = Mvent.FISCAL
                                                            ' Operator and seller name come from form-level
                                                            ' state, not from the order.
                                                            xTermin1.FUNCIONAR = Operador
                                                            ' The first five characters of TimeString keep hours
                                                            ' and minutes, so "hh:mm:ss" becomes "hh:mm".
                                                            xTermin1.HORA = Mid(TimeString, 1, 5)
                                                            ' IMPRA to IMPRC take the item's printed flags.
                                                            ' IMPRESSO, IMPRESSE and IMPRESSI become "X" when
                                                            ' the matching COZA, COZB or COZC is "S", and "N"
                                                            ' otherwise.
                                                            xTermin1.IMPRA = Mvent.IMPRESSO
                                                            xTermin1.IMPRB = Mvent.IMPRESSE
                                                            xTermin1.IMPRC = Mvent.IMPRESSI
                                                            xTermin1.IMPRESSO = IIf(Mvent.COZA = "S", "X", "N")
                                                            xTermin1.IMPRESSE = IIf(Mvent.COZB = "S", "X", "N")
                                                            xTermin1.IMPRESSI = IIf(Mvent.COZC = "S", "X", "N")
                                                            xTermin1.MAIOR = Mvent.MAIOR
                                                            xTermin1.MESA = ClassCartao.CARTAO
                                                            xTermin1.NOMEPROD = mCstr(Mvent.NOMEPROD)
                                                            xTermin1.NOMEVENDED = NomeOperador
                                                            xTermin1.NroImpressao = "0"
                                                            xTermin1.OBS = Mvent.OBS
                                                            xTermin1.PROD = Mvent.PRODUTO
                                                            ' Quantity goes through RetornaValorFormatado and
                                                            ' then mCdec before it is stored.
                                                            xTermin1.QUANT = mCdec(RetornaValorFormatado(Mvent.QUANT, False))
                                                            xTermin1.TIPO = "C"
                                                            xTermin1.USOIMP1 = "P"
                                                            xTermin1.USOIMP2 = "P"
                                                            xTermin1.VALOBS = Mvent.VALOBS
                                                            ' Item price and observation price are added
                                                            ' together: 10.00 plus 2.50 stores 12.50 in both
                                                            ' VALOR and VALORREAL.
                                                            xTermin1.VALOR = (Mvent.VALOR + Mvent.VALOBS)
                                                            xTermin1.VALORREAL = xTermin1.VALOR
                                                            xTermin1.DESCONTO = ""
                                                            xTermin1.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString

                                                            ' Each item carries the platform order id, the only
                                                            ' link between these rows and the order.
                                                            xTermin1.IdLanctoAppIntegracao = Pedido._id
                                                            xTermin1.INDICEAGRU = Mvent.INDICEAGRU

                                                            ' Each item is inserted as its own record. This
                                                            ' branch creates no delivery entry and no IFood
                                                            ' record.
                                                            xTermin1.InsereTermin1(xTermin1, Nothing, False)
                                                        End If
                                                    Next
                                                    '-------------------------------------------
                                                    'Confirmar pedidos que foram visualizados 
                                                    '-------------------------------------------
                                                    Dim ClientRota3 As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/order/accept/" & Pedido._id.Trim)
                                                    Dim Requestrota3 As New RestRequest(Method.POST)
                                                    Requestrota3.AddHeader("Authorization", VAnotaAiToken)
                                                    Requestrota3.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                    Dim Responserota3 As IRestResponse = ClientRota3.Execute(Requestrota3)

                                                    ' Only a successful accept adds a grid row, with 0
                                                    ' for both entry numbers. A failed accept adds no
                                                    ' row and no log entry, although the items are
                                                    ' already inserted.
                                                    If Responserota3.StatusCode >= 200 And Responserota3.StatusCode <= 205 Then
                                                        DataGridView1.Rows.Add(False, "AnotaAi", "Integrada", 0, "OK", " ", " ", "OK", 0, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id, " ", Pedido._id, False, " ")
                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                        Refresh()
                                                    End If
                                                End If
                                            Else
                                                ' The operator rejected the order, so nothing was
                                                ' inserted and both numbers are still 0 in the red
                                                ' row.
                                                DataGridView1.Rows.Add(False, "AnotaAi", "Rejeitada", IdEntrega, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id.Trim, " ", Pedido._id, False, " ")

                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red

                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                Refresh()

                                                Dim XClassIFoodRejeitado As IFood = New IFood

                                                XClassIFoodRejeitado.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                XClassIFoodRejeitado.Motivo = ""
                                                XClassIFoodRejeitado.NumEntrega = NumEntrega
                                                XClassIFoodRejeitado.PastaLeitura = ""
                                                ' Situation "R" records the rejection locally. No
                                                ' call is made to the platform for it.
                                                XClassIFoodRejeitado.Situacao = "R"
                                                XClassIFoodRejeitado.IdEntrega = IdEntrega
                                                XClassIFoodRejeitado.AppDelivery = "T"
                                                XClassIFoodRejeitado.IdDelivery = Pedido._id.Trim
                                                XClassIFoodRejeitado.Code = Pedido._id.Trim
                                                XClassIFoodRejeitado.InsereIFood(XClassIFoodRejeitado)

                                                ' Cancels through the row just added, which is
                                                ' CurrentRow after the selection above. A fixed
                                                ' reason text and the AnotaAi label are passed.
                                                CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "AnotaAi", False, False, "")
                                            End If
                                        Else
                                            '' Inserindo Rejeitado no IFood   
                                            Dim XClassIFood2 As New IFood
                                            ' Filtered orders get a rejection record with no entry
                                            ' numbers.
                                            XClassIFood2.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString

                                            ' Only the channel filter sets FiltroCanal, so an
                                            ' empty value means the date filter alone cleared
                                            ' ProcessaPedido. When both filters fail, the channel
                                            ' reason is used.
                                            If FiltroCanal.Trim.Length > 0 Then
                                                XClassIFood2.Motivo = FiltroCanal
                                            Else
                                                XClassIFood2.Motivo = "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos"
                                            End If

                                            XClassIFood2.NumEntrega = 0
                                            XClassIFood2.PastaLeitura = ""
                                            XClassIFood2.Situacao = "R"
                                            XClassIFood2.IdEntrega = 0
                                            XClassIFood2.AppDelivery = "T"
                                            XClassIFood2.IdDelivery = Pedido._id.Trim
                                            XClassIFood2.Code = Pedido._id.Trim
                                            XClassIFood2.InsereIFood(XClassIFood2)

                                            ' The reason goes into column 11 of the red row, which
                                            ' is blank in the other rows.
                                            If FiltroCanal.Trim.Length > 0 Then
                                                DataGridView1.Rows.Add(False, "AnotaAi", "Rejeitada", 0, "OK", " ", " ", "OK", 0, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id.Trim, FiltroCanal, Pedido._id, False, " ")
                                            Else
                                                DataGridView1.Rows.Add(False, "AnotaAi", "Rejeitada", 0, "OK", " ", " ", "OK", 0, Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id.Trim, "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos", Pedido._id, False, " ")
                                            End If

                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red

                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Refresh()
                                        End If
                                    End If
                                Else
                                    ' A failed detail request is only logged with its body.
                                    ' Nothing is saved locally for the order.
                                    DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - https://api-parceiros.anota.ai/partnerauth/ping/get/" & Pedido._id.Trim & "&Authorization=***&Content-Type=application/x-www-form-urlencoded  -  " & Responserota2.Content)
                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                    Refresh()
                                End If
                            ElseIf YStatus = "6" Then
                                ' Holds the local entry number for display. It stays 0 when no
                                ' entry with a positive NUMERO is found.
                                Dim NumEntregaCartao As Long = 0
                                Dim XClassIFood3 As IFood = New IFood
                                ' The local record is looked up by platform id and app code "T",
                                ' with the other arguments passed as empty strings.
                                XClassIFood3 = XClassIFood3.RetornaIFood("", Pedido._id, "T", "", "")

                                If XClassIFood3 IsNot Nothing Then
                                    ' Cancellation runs only for a record linked to a positive
                                    ' entry id and not already in situation "C", so a repeated
                                    ' status 6 is not cancelled twice locally.
                                    If mCint(XClassIFood3.IdEntrega, 0) > 0 And XClassIFood3.Situacao <> "C" Then
                                        Dim XEntrega4 As New Entrega
                                        ' The entry is reloaded by its id. Only an entry with a
                                        ' positive NUMERO is cancelled, but the record below is
                                        ' marked "C" either way.
                                        XEntrega4 = XEntrega4.RetornaEntrega(XClassIFood3.IdEntrega, 0, Nothing, "")
                                        If XEntrega4 IsNot Nothing AndAlso mCint(XEntrega4.NUMERO, 0) > 0 Then
                                            NumEntregaCartao = XEntrega4.NUMERO
                                            XEntrega4.CancelaEntrega("", "", XEntrega4.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False)
                                        End If
                                        ' The record is rewritten as cancelled by the platform,
                                        ' with the current time.
                                        XClassIFood3.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString

                                        XClassIFood3.Motivo = "Cancelado Pela Plataforma"
                                        XClassIFood3.Situacao = "C"
                                        XClassIFood3.AppDelivery = "T"
                                        XClassIFood3.CancelarIFood(XClassIFood3)
                                    End If
                                End If

                                '-------------------------------------------
                                'Confirmar pedidos que foram Finalizados 
                                '-------------------------------------------
                                Dim ClientRota3 As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/order/finalize/" & Pedido._id.Trim)
                                ' Finalize is posted for each status 6 order, whether or not a
                                ' local record or entry was found, on each poll that lists it.
                                Dim Requestrota3 As New RestRequest(Method.POST)
                                Requestrota3.AddHeader("Authorization", VAnotaAiToken)
                                Requestrota3.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                Dim Responserota3 As IRestResponse = ClientRota3.Execute(Requestrota3)

                                ' Only a successful finalize adds the red Cancelada row, showing
                                ' the cancelled entry number or 0.
                                If Responserota3.StatusCode >= 200 And Responserota3.StatusCode <= 205 Then
                                    DataGridView1.Rows.Add(False, "AnotaAi", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", NumEntregaCartao.ToString(), Now.ToShortDateString() & " " & Now.ToShortTimeString, Pedido._id, " ", Pedido._id, False, " ")
                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red

                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()
                                End If

                            Else
                                ' Orders outside both branches are fetched in detail only to be
                                ' written to a PedidoNaoProcessado file with a reason. Nothing is
                                ' inserted or acknowledged.
                                Dim ClientRota2 As RestClient = New RestClient("https://api-parceiros.anota.ai/partnerauth/ping/get/" & Pedido._id.Trim)
                                Dim Requestrota2 As New RestRequest(Method.GET)
                                Requestrota2.AddHeader("Authorization", VAnotaAiToken)
                                Requestrota2.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                Dim Responserota2 As IRestResponse = ClientRota2.Execute(Requestrota2)

                                If Responserota2.StatusCode >= 200 And Responserota2.StatusCode <= 205 Then
                                    Dim PedidoAnotaAi As AnotaAi.Pedido = Newtonsoft.Json.JsonConvert.DeserializeObject(Of AnotaAi.Pedido)(Responserota2.Content)

                                    If PedidoAnotaAi IsNot Nothing Then
                                        ' The reason follows a fixed priority: already recorded,
                                        ' then already cancelled, then the detail status, then
                                        ' plain unknown when info is missing.
                                        If RetPed = True Then
                                            PedidoAnotaAi.MotivoNaoIntegracao = "Pedido Já Cadastrado"
                                        ElseIf RetPedExcluido = True Then
                                            PedidoAnotaAi.MotivoNaoIntegracao = "Pedido Já Excluido"
                                        ElseIf PedidoAnotaAi.info IsNot Nothing Then
                                            PedidoAnotaAi.MotivoNaoIntegracao = "Desconhecido - Status=" & mCstr(PedidoAnotaAi.info.check)
                                        Else
                                            PedidoAnotaAi.MotivoNaoIntegracao = "Desconhecido"
                                        End If

                                        If Not Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                            Directory.CreateDirectory(Application.StartupPath & "\AnotaAi")
                                        End If

                                        If Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                            ' The reason is set on the object before serializing,
                                            ' so MotivoNaoIntegracao appears in the saved JSON
                                            ' next to the order.
                                            Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\AnotaAi\PedidoNaoProcessado_" & Pedido._id.Trim & ".Json", True)
                                                writer.WriteLine(Newtonsoft.Json.JsonConvert.SerializeObject(PedidoAnotaAi))
                                                writer.Close()
                                            End Using
                                        End If
                                    Else
                                        ' When the body does not parse to an order, the raw body
                                        ' is saved instead under the same file name.
                                        If Not Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                            Directory.CreateDirectory(Application.StartupPath & "\AnotaAi")
                                        End If

                                        If Directory.Exists(Application.StartupPath & "\AnotaAi") Then
                                            Using writer As StreamWriter = New StreamWriter(Application.StartupPath & "\AnotaAi\PedidoNaoProcessado_" & Pedido._id.Trim & ".Json", True)
                                                writer.WriteLine(Responserota2.Content)
                                                writer.Close()
                                            End Using
                                        End If

                                    End If
                                End If

                                ' This row is logged even when the detail request failed. The text
                                ' joins the status, the two lookup flags and the whole list
                                ' response body.
                                DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Pedido: " & mCstr(Pedido._id) & " - Não Integrado - Status=" & mCstr(Pedido.check) & "  -  " & IIf(RetPed, "Já Cadastrado Anteriormente", "") & "  -  " & IIf(RetPedExcluido, "Já Excluido Anteriormente", "") & Responserota.Content)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Refresh()
                            End If
                        Next
                    Else
                        ' A failed list request logs the body and ends the run without touching
                        ' any order.
                        DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "FALHA - https://api-parceiros.anota.ai/partnerauth/ping/list&Authorization=***&Content-Type=application/x-www-form-urlencoded  -  " & Responserota.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                Else
                    ' This row is labelled "ZENVAFEN" rather than "AnotaAi", unlike the other
                    ' request log rows.
                    DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - Informações Insuficientes na Configuração AnotaAi")
                    ' The configuration failure row is painted red like the other failure rows.
                    DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Refresh()
                    ' Calls the Button1 click handler directly with a new EventArgs, as if the
                    ' button had been pressed.
                    Button1_Click(Button1, New System.EventArgs())

                End If
            End If
        Catch ex As Exception
            ' Any exception shows only its message in a red log row, and the function then returns
            ' without setting a value.
            DataGridRequisicao.Rows.Add("AnotaAi", Now.ToShortDateString & " " & Now.ToShortTimeString, "Falha - " & ex.Message)
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()
        End Try
    End Function
End Class
