' Imports orders from an online ordering platform into the local sales system, either from one
' JSON order passed in or by polling the platform's REST API with a bearer token. Each order is
' mapped by MeuCardapio.Funcoes.RetornaEntregaMeuCardapio into an Entrega, a list of MovEntra
' items and a Clientes. If the order names a table whose card is found, each item becomes a
' Termin1 line and kitchen printing is triggered; otherwise the order is inserted as a delivery.
' Polling relies on shared form state: the token XTokenMeuCardapio, the cursor
' VNumeroUltimoPedidoMeuCardapio, the platform URL and credentials. Outcomes are logged to
' DataGridView1 and DataGridRequisicao, and records are written with AppDelivery "J", the same tag
' passed to PedidoJaProcessado and PedidoJaCancelado.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports RestSharp

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two modes chosen by ArqJson. A non-blank ArqJson is one already fetched order,
    ''' imported without the approval dialog, date filter or status update to the platform. A blank
    ''' or omitted ArqJson polls the platform for recent orders, imports new ones, handles
    ''' cancellations and stores the new cursor. No return type is declared and no value is
    ''' assigned, so callers get Nothing; results show up only as grid rows, database inserts and
    ''' files.
    ''' </summary>
    Public Function ProcuraPedidosPendentesMeuCardapio(Optional ArqJson As String = "")
        ' Any exception anywhere in either mode jumps to the Catch at the end. The rest of the
        ' order loop is then abandoned and the cursor is not written to storage.
        Try
            Dim mFuncoes As New MeuCardapio.Funcoes
            If ArqJson.Trim.Length > 0 Then
                ' The passed text goes through TratarJSon before deserializing, just as each
                ' fetched order body does in the polling path.
                ArqJson = mFuncoes.TratarJSon(ArqJson)
                ' Line breaks (vbCrLf) are stripped before deserializing. Null results for the
                ' wrapper or its data object make the whole call a no-op, with nothing logged.
                Dim mPedidoEle As MeuCardapio.RetornaPedido = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaPedido)(ArqJson.Replace(vbCrLf, ""))
                If Not mPedidoEle Is Nothing Then
                    If Not mPedidoEle.data Is Nothing Then
                        Dim XEntrega As New Entrega
                        Dim TPMoventra As New List(Of MovEntra)
                        Dim XCliente As New Clientes
                        ' Fills XEntrega, TPMoventra and XCliente in place from the order data.
                        ' Everything below reads only these three objects plus the order code.
                        mFuncoes.RetornaEntregaMeuCardapio(mPedidoEle.data, XEntrega, TPMoventra, XCliente)

                        Dim XCartao As New Cartao
                        ' A table number above zero triggers a card lookup. A zero or non-numeric
                        ' Mesa leaves XCartao as a fresh, empty instance, so the check below fails
                        ' and the order goes to the delivery branch.
                        If mCint(XEntrega.Mesa) > 0 Then
                            XCartao = XCartao.RetornaCartao(XEntrega.Mesa)
                        End If
                        ' The table route needs both a positive table number and a non-blank card
                        ' code from the lookup. If the card is not found, the order falls through
                        ' to InsereEntrega as a delivery, even when it names a table.
                        If mCint(XEntrega.Mesa) > 0 And mCstr(XCartao.CARTAO).Trim.Length > 0 Then
                            ' Vprod collects the ids returned by InsereTermin1 as a
                            ' comma-separated list. For example, inserts returning 15, 0 and 17
                            ' yield "15,17", because a zero id is left out.
                            Dim Vprod = ""
                            For Each row As MovEntra In TPMoventra
                                Dim Xterm As New Termin1
                                Xterm.aplicacao = "I"
                                Xterm.CANCELA = ""
                                ' The line's card is the card code followed by its sequence passed
                                ' through ColocaEspaco with 4. MESA below holds the bare card
                                ' code.
                                Xterm.CARTAO = XCartao.CARTAO + ColocaEspaco(XCartao.SEQUENCIA.ToString.Trim, 4)
                                Xterm.CODLOJA = XCartao.CODLOJA
                                ' A line earns commission only when both the card and the item are
                                ' flagged "S". Any other combination, including blank flags,
                                ' stores "N".
                                If XCartao.COMISSAO = "S" And row.Comissao = "S" Then
                                    Xterm.COMISSAO = "S"
                                Else
                                    Xterm.COMISSAO = "N"
                                End If
                                Xterm.COZA = row.COZA
                                Xterm.COZB = row.COZB
                                Xterm.COZC = row.COZC
                                Xterm.DEPART = row.DEPART
                                Xterm.FINALIDADE = "VENDA"
                                Xterm.FISCAL = row.FISCAL
                                Xterm.FUNCIONAR = Operador
                                ' TimeString returns the current time as text, and Mid keeps its
                                ' first five characters, the hours and minutes.
                                Xterm.HORA = Mid(TimeString, 1, 5)
                                Xterm.IMPRA = row.IMPRA
                                Xterm.IMPRB = row.IMPRB
                                Xterm.IMPRC = row.IMPRC
                                Xterm.IMPRESSO = row.IMPRESSO
                                Xterm.IMPRESSE = row.IMPRESSE
                                Xterm.IMPRESSI = row.IMPRESSI
                                Xterm.MAIOR = row.MAIOR
                                Xterm.MESA = XCartao.CARTAO
                                Xterm.NOMEPROD = row.NOMEPROD
                                Xterm.NOMEVENDED = NomeOperador
                                Xterm.NroImpressao = "0"
                                Xterm.OBS = row.OBS
                                Xterm.PROD = row.PRODUTO
                                Xterm.QUANT = row.QUANT
                                Xterm.TIPO = "C"
                                Xterm.USOIMP1 = "P"
                                Xterm.USOIMP2 = "P"
                                Xterm.VALOBS = row.VALOBS
                                Xterm.VALOR = row.VALOR
                                Xterm.VALORREAL = row.VALOR
                                Xterm.DESCONTO = ""
                                Xterm.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                ' Every line is tagged with the platform order number taken from
                                ' XEntrega, so lines from one order can be matched back to it.
                                Xterm.IdLanctoAppIntegracao = XEntrega.NumeroPedidoDelivery

                                ' InsereTermin1 returns the new line id. Only ids above zero count
                                ' as inserted and are added to Vprod.
                                Dim X As Long = Xterm.InsereTermin1(Xterm)
                                If X > 0 Then
                                    If Vprod.Trim.Length > 0 Then
                                        Vprod = Vprod & "," & X.ToString.Trim
                                    Else
                                        Vprod = X.ToString.Trim
                                    End If
                                End If
                            Next

                            ' Kitchen printing runs once per order for all inserted lines
                            ' together. If every insert returned zero, nothing is printed, yet the
                            ' row below is still logged as "Integrada".
                            If Vprod.Trim.Length > 0 Then
                                Dim mTerm As New Termin1
                                mTerm.ImprimeProdutosCozinha(Vprod)
                            End If

                            ' Rows tagged "T" are table orders, and the fourth column carries the
                            ' Vprod id list. Unlike the polling path, this row has no JSON column.
                            DataGridView1.Rows.Add(False, "Meu Cardapio", "Integrada", Vprod, "OK", " ", " ", "OK", XEntrega.Mesa, Now.ToShortDateString & " " & Now.ToShortTimeString, mPedidoEle.data.codigo, " ", mPedidoEle.data.codigo, False, "T")
                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                            Me.Refresh()
                        Else
                            Dim X As Long = 0
                            Dim Y As Long = 0
                            ' X receives the delivery number by reference, and the return value Y
                            ' is the entry id. The first flag is True here, while the polling path
                            ' passes False. Success is judged by X alone, not by Y.
                            Y = XEntrega.InsereEntrega(XEntrega, X, TPMoventra, True, False, False, False, False, MeuCardapio:=True)
                            If X > 0 Then
                                ' The new id is copied to the entry and its items before
                                ' ExibeEntrega is called for the new grid row.
                                XEntrega.IDENTREGA = Y
                                For Each d As MovEntra In TPMoventra
                                    d.id_entrega = Y
                                Next
                                ' Rows tagged "E" are deliveries. The checkbox column is True only
                                ' when RETIRARBALCAO is "S".
                                DataGridView1.Rows.Add(False, "Meu Cardapio", "Integrada", Y, "OK", " ", " ", "OK", X, Now.ToShortDateString & " " & Now.ToShortTimeString, mPedidoEle.data.codigo, " ", "Integração Manual - " & mPedidoEle.data.codigo, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E")
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                                Call ExibeEntrega(DataGridView1.CurrentRow.Index)
                            Else
                                ' A failed insert is logged in red with status "Falha". No retry
                                ' is made and no record is written.
                                DataGridView1.Rows.Add(False, "Meu Cardapio", "Não Integrada", Y, "Falha", " ", " ", "Falha", X, Now.ToShortDateString & " " & Now.ToShortTimeString, mPedidoEle.data.codigo, " ", mPedidoEle.data.codigo, False, " ")
                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                            End If
                        End If
                    End If
                End If
            Else
                ' Polling needs both a client id and a secret. If either is blank, the request
                ' grid logs the gap and Button1_Click is invoked instead.
                If Vclient_idMeuCardapio.Trim.Length > 0 And Vclient_secretMeuCardapio.Trim.Length > 0 Then
                    ' The token is fetched lazily, only when none is held or its access_token is
                    ' blank. It is then reused on later calls, and nothing here checks whether it
                    ' has expired.
                    If XTokenMeuCardapio Is Nothing Then
                        RetornaTokenMeuCardapio()
                    ElseIf mCstr(XTokenMeuCardapio.access_token).Trim.Length = 0 Then
                        RetornaTokenMeuCardapio()
                    End If

                    ' The check is repeated after RetornaTokenMeuCardapio, so a failed token
                    ' request skips the poll without raising an error.
                    If Not XTokenMeuCardapio Is Nothing Then
                        If mCstr(XTokenMeuCardapio.access_token).Trim.Length > 0 Then
                            ' The list URL carries the stored last order code as the cursor and a
                            ' fixed t=10 query value. A cursor of 0 is sent as "0".
                            Dim XClientPreco As New RestClient(VUrlMeuCardapio & "/api/v1/liste/ultimos/" & VNumeroUltimoPedidoMeuCardapio.ToString.Trim & "?t=10")
                            Dim requestp As New RestRequest(Method.GET)
                            requestp.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                            Dim responsep As IRestResponse = XClientPreco.Execute(requestp)
                            ' Only status codes 200 to 205 count as success; 204 passes and 206
                            ' does not. Any other status, including a 401 for a rejected token, is
                            ' silently ignored, and nothing is logged for that poll.
                            If responsep.StatusCode >= 200 And responsep.StatusCode <= 205 Then
                                DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToShortTimeString, "OK")
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Me.Refresh()
                                ' The request grid logs "OK" before the body is parsed. A body
                                ' that cannot be deserialized then adds an error row through the
                                ' Catch.
                                Dim RetornoPedidosEle As MeuCardapio.RetornaPedidos = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaPedidos)(responsep.Content)
                                If Not RetornoPedidosEle Is Nothing Then
                                    ' Orders are processed only when sucesso is True and the
                                    ' Pedidos list exists and is non-empty. Otherwise the cursor
                                    ' is not saved.
                                    If RetornoPedidosEle.sucesso = True Then
                                        If Not RetornoPedidosEle.data Is Nothing Then
                                            If Not RetornoPedidosEle.data.Pedidos Is Nothing Then
                                                If RetornoPedidosEle.data.Pedidos.Count > 0 Then
                                                    For Each PedidoEle As MeuCardapio.Pedido In RetornoPedidosEle.data.Pedidos
                                                        ' The cursor moves to each listed order's code
                                                        ' before its status is checked. After the loop it
                                                        ' therefore holds the last code in the list,
                                                        ' whatever that order's status, so orders skipped
                                                        ' here are not listed again on later polls.
                                                        VNumeroUltimoPedidoMeuCardapio = PedidoEle.codigo
                                                        Dim VVStatus As String = ""
                                                        VVStatus = mCstr(PedidoEle.status)
                                                        ' Only orders whose status is "NOVO" or "ENTREGUE"
                                                        ' are imported; ToUpper makes the match
                                                        ' case-insensitive. PedidoJaProcessado with "J"
                                                        ' stops an order already recorded from being
                                                        ' imported twice.
                                                        If VVStatus.ToUpper = "NOVO" Or VVStatus.ToUpper = "ENTREGUE" Then
                                                            If PedidoJaProcessado(PedidoEle.codigo, "J") = False Then
                                                                ' Full order details come from a second request per
                                                                ' order. A non-success status here skips the order
                                                                ' with nothing logged, even though the cursor has
                                                                ' already moved past it.
                                                                Dim XClientPreco1 As New RestClient(VUrlMeuCardapio & "/api/v1/pedido/" & PedidoEle.codigo)
                                                                Dim requestp1 As New RestRequest(Method.GET)
                                                                requestp1.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                                                                Dim responsep1 As IRestResponse = XClientPreco1.Execute(requestp1)
                                                                If responsep1.StatusCode >= 200 And responsep1.StatusCode <= 205 Then
                                                                    ArqJson = mFuncoes.TratarJSon(responsep1.Content)
                                                                    ' This detail JSON is what gets archived to disk,
                                                                    ' stored in the grid row and saved in the
                                                                    ' integration record.
                                                                    Dim mPedidoEle As MeuCardapio.RetornaPedido = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaPedido)(ArqJson)
                                                                    '08-04-2020 Verificando se o pedido possui Data/Hora maior que a data/hora inicial de procura de pedidos
                                                                    Dim mPodeAceitarPedido As Boolean = True
                                                                    Dim mDataPedido As New DateTime
                                                                    Dim mDataInicialConf As New DateTime
                                                                    ' The date filter applies only when DataNeemo holds
                                                                    ' digits and IsDate accepts its text. An empty or
                                                                    ' invalid field lets every order through.
                                                                    If RetornaSomenteNumero(DataNeemo.Text).Length > 0 Then 'Os componentes Neemo são utilizados para armazenar os valores de forma fixa nas telas de configurações
                                                                        If IsDate(DataNeemo.Text) Then
                                                                            mDataInicialConf = CDate(DataNeemo.Text)
                                                                            '2020-04-08T15:27:57.9600784-03:00
                                                                            mDataPedido = CDate(Mid(PedidoEle.horario, 9, 2) & "/" & Mid(PedidoEle.horario, 6, 2) & "/" & Mid(PedidoEle.horario, 1, 4))
                                                                            ' Orders dated before the configured date are
                                                                            ' rejected; an order on the same day is accepted.
                                                                            ' Because the time part was dropped, any time
                                                                            ' entered in DataNeemo makes orders from that same
                                                                            ' day compare as earlier.
                                                                            If mDataPedido < mDataInicialConf Then
                                                                                mPodeAceitarPedido = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    If mPodeAceitarPedido = True Then
                                                                        ' The archive folder under the application's startup
                                                                        ' path is created on first use.
                                                                        If Not Directory.Exists(Application.StartupPath & "\MeuCardapio") Then
                                                                            Directory.CreateDirectory(Application.StartupPath & "\MeuCardapio")
                                                                        End If
                                                                        If Directory.Exists(Application.StartupPath & "\MeuCardapio") Then
                                                                            ' The file is opened in append mode. Re-fetching the
                                                                            ' same order code adds another JSON line to the
                                                                            ' existing file instead of replacing it.
                                                                            Using vStreamWriter As StreamWriter = New StreamWriter(Application.StartupPath & "\MeuCardapio\" & PedidoEle.codigo.Trim & ".Json", True)
                                                                                vStreamWriter.WriteLine(JsonConvert.SerializeObject(mPedidoEle))
                                                                                vStreamWriter.Close()
                                                                            End Using
                                                                        End If
                                                                        Dim XEntrega As New Entrega
                                                                        Dim TPMoventra As New List(Of MovEntra)
                                                                        Dim XCliente As New Clientes
                                                                        ' The order is mapped to Entrega, items and client
                                                                        ' after archiving, so a mapping exception still
                                                                        ' leaves the JSON file on disk.
                                                                        mFuncoes.RetornaEntregaMeuCardapio(mPedidoEle.data, XEntrega, TPMoventra, XCliente)
                                                                        Dim vSimNao As Integer = 0
                                                                        ' With automatic approval on, the order counts as
                                                                        ' accepted without asking. Otherwise FrmExibePedido
                                                                        ' shows the mapped order, and its dialog result
                                                                        ' decides between import and rejection.
                                                                        If AprovacaoAutomaticaIntegracao = True Then
                                                                            vSimNao = DialogResult.OK
                                                                        Else
                                                                            Dim VExibePedido As New FrmExibePedido
                                                                            VExibePedido.Text = "Pedido Meu Cardapio"
                                                                            VExibePedido.XEntrega = XEntrega
                                                                            VExibePedido.TMoventra = TPMoventra
                                                                            VExibePedido.XCliente = XCliente
                                                                            ' For these two store codes the dialog opens
                                                                            ' minimized and without an owner window. All other
                                                                            ' stores get a normal modal dialog owned by this
                                                                            ' form.
                                                                            If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                                                                VExibePedido.WindowState = FormWindowState.Minimized
                                                                                vSimNao = VExibePedido.ShowDialog()
                                                                            Else
                                                                                vSimNao = VExibePedido.ShowDialog(Me)
                                                                            End If
                                                                            VExibePedido.Dispose()
                                                                        End If

                                                                        ' Any sound playing through My.Computer.Audio is
                                                                        ' stopped once the decision is made, whether the
                                                                        ' order was accepted or rejected.
                                                                        My.Computer.Audio.Stop()
                                                                        ' Both numbers stay 0 unless InsereEntrega runs.
                                                                        ' Table orders and rejections therefore log and
                                                                        ' record zeros here.
                                                                        Dim INumero As Long = 0
                                                                        Dim INumeroPedido As Long = 0
                                                                        If vSimNao = DialogResult.OK Then
                                                                            Dim XCartao As New Cartao
                                                                            If mCint(XEntrega.Mesa) > 0 Then
                                                                                XCartao = XCartao.RetornaCartao(XEntrega.Mesa)
                                                                            End If
                                                                            ' The table-versus-delivery choice is the same as in
                                                                            ' the single-order path. The only difference is that
                                                                            ' the line tag, the grid row and the record use the
                                                                            ' polled order code.
                                                                            If mCint(XEntrega.Mesa) > 0 And mCstr(XCartao.CARTAO).Trim.Length > 0 Then
                                                                                If mCstr(XCartao.CARTAO).Trim.Length > 0 Then
                                                                                    Dim Vprod = ""
                                                                                    For Each row As MovEntra In TPMoventra
                                                                                        Dim Xterm As New Termin1
                                                                                        Xterm.aplicacao = "I"
                                                                                        Xterm.CANCELA = ""
                                                                                        Xterm.CARTAO = XCartao.CARTAO + ColocaEspaco(XCartao.SEQUENCIA.ToString.Trim, 4)
                                                                                        Xterm.CODLOJA = XCartao.CODLOJA
                                                                                        If XCartao.COMISSAO = "S" And row.Comissao = "S" Then
                                                                                            Xterm.COMISSAO = "S"
                                                                                        Else
                                                                                            Xterm.COMISSAO = "N"
                                                                                        End If
                                                                                        Xterm.COZA = row.COZA
                                                                                        Xterm.COZB = row.COZB
                                                                                        Xterm.COZC = row.COZC
                                                                                        Xterm.DEPART = row.DEPART
                                                                                        Xterm.FINALIDADE = "VENDA"
                                                                                        Xterm.FISCAL = row.FISCAL
                                                                                        Xterm.FUNCIONAR = Operador
                                                                                        Xterm.HORA = Mid(TimeString, 1, 5)
                                                                                        Xterm.IMPRA = row.IMPRA
                                                                                        Xterm.IMPRB = row.IMPRB
                                                                                        Xterm.IMPRC = row.IMPRC
                                                                                        Xterm.IMPRESSO = row.IMPRESSO
                                                                                        Xterm.IMPRESSE = row.IMPRESSE
                                                                                        Xterm.IMPRESSI = row.IMPRESSI
                                                                                        Xterm.MAIOR = row.MAIOR
                                                                                        Xterm.MESA = XCartao.CARTAO
                                                                                        Xterm.NOMEPROD = row.NOMEPROD
                                                                                        Xterm.NOMEVENDED = NomeOperador
                                                                                        Xterm.NroImpressao = "0"
                                                                                        Xterm.OBS = row.OBS
                                                                                        Xterm.PROD = row.PRODUTO
                                                                                        Xterm.QUANT = row.QUANT
                                                                                        Xterm.TIPO = "C"
                                                                                        Xterm.USOIMP1 = "P"
                                                                                        Xterm.USOIMP2 = "P"
                                                                                        Xterm.VALOBS = row.VALOBS
                                                                                        Xterm.VALOR = row.VALOR
                                                                                        Xterm.VALORREAL = row.VALOR
                                                                                        Xterm.DESCONTO = ""
                                                                                        Xterm.DATAC = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                        Xterm.IdLanctoAppIntegracao = PedidoEle.codigo

                                                                                        ' A zero id means the line was not inserted. It is
                                                                                        ' left out of the print list, but the order is still
                                                                                        ' reported as integrated.
                                                                                        Dim X As Long = Xterm.InsereTermin1(Xterm)
                                                                                        If X > 0 Then
                                                                                            If Vprod.Trim.Length > 0 Then
                                                                                                Vprod = Vprod & "," & X.ToString.Trim
                                                                                            Else
                                                                                                Vprod = X.ToString.Trim
                                                                                            End If
                                                                                        End If
                                                                                    Next

                                                                                    If Vprod.Trim.Length > 0 Then
                                                                                        Dim mTerm As New Termin1
                                                                                        mTerm.ImprimeProdutosCozinha(Vprod)
                                                                                    End If

                                                                                    ' The last column stores the detail JSON alongside
                                                                                    ' the row, unlike the manual path's row.
                                                                                    DataGridView1.Rows.Add(False, "Meu Cardapio", "Integrada", Vprod, "OK", " ", " ", "OK", XEntrega.Mesa, Now.ToShortDateString & " " & Now.ToShortTimeString, mCstr(PedidoEle.codigo), " ", mCstr(PedidoEle.codigo), False, "T", ArqJson)
                                                                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                    Me.Refresh()
                                                                                    ' ExibeEntrega is called for the new row, whose
                                                                                    ' index is read from CurrentRow after CurrentCell
                                                                                    ' was moved to it.
                                                                                    Call ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                                                    ' A table order is recorded with Situacao "T",
                                                                                    ' TipoLcto "T", IdEntrega 0 and the table number as
                                                                                    ' NumEntrega. Because IdEntrega is 0, the
                                                                                    ' cancellation handling below never reverses table
                                                                                    ' orders.
                                                                                    Dim RegistroIFood As New IFood
                                                                                    RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                    RegistroIFood.Motivo = ""
                                                                                    RegistroIFood.NumEntrega = XEntrega.Mesa
                                                                                    RegistroIFood.PastaLeitura = ""
                                                                                    RegistroIFood.Situacao = "T"
                                                                                    RegistroIFood.IdEntrega = 0
                                                                                    RegistroIFood.AppDelivery = "J"
                                                                                    RegistroIFood.IdDelivery = mCstr(PedidoEle.codigo)
                                                                                    RegistroIFood.Code = mCstr(PedidoEle.codigo)
                                                                                    RegistroIFood.TipoLcto = "T"
                                                                                    RegistroIFood.JSon = ArqJson
                                                                                    RegistroIFood.InsereIFood(RegistroIFood)

                                                                                    ' The platform is told the order is in preparation
                                                                                    ' with a form-encoded PUT carrying codigo and
                                                                                    ' status=emPreparacao.
                                                                                    Dim XClientStatus As New RestClient(VUrlMeuCardapio & "/api/v1/pedidos/status")
                                                                                    Dim requestStatus As New RestRequest(Method.PUT)
                                                                                    requestStatus.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                                                    requestStatus.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                                                                                    requestStatus.AddParameter("undefined", "codigo=" & PedidoEle.codigo & "&status=emPreparacao&undefined=", ParameterType.RequestBody)
                                                                                    Dim responseStatus As IRestResponse = XClientStatus.Execute(requestStatus)
                                                                                    If responseStatus.StatusCode >= 200 And responseStatus.StatusCode <= 205 Then
                                                                                        Dim RetornoEle As MeuCardapio.RetornaStatus = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaStatus)(responseStatus.Content)
                                                                                        ' Problems are shown only when a successful HTTP
                                                                                        ' reply reports sucesso as false and includes data.
                                                                                        ' A non-2xx reply is ignored, and the order stays
                                                                                        ' integrated locally either way.
                                                                                        If Not RetornoEle Is Nothing AndAlso mBool(RetornoEle.sucesso) = False Then
                                                                                            If Not RetornoEle.data Is Nothing Then
                                                                                                ' Timer2 is enabled only while the blocking message
                                                                                                ' box is open.
                                                                                                Timer2.Enabled = True
                                                                                                MsgBox("Status: " & mCstr(RetornoEle.data.status), MsgBoxStyle.Critical)
                                                                                                Timer2.Enabled = False
                                                                                            End If
                                                                                        End If
                                                                                    End If
                                                                                    ' Continue For skips the delivery insertion below,
                                                                                    ' so a table order is never also inserted as a
                                                                                    ' delivery.
                                                                                    Continue For
                                                                                End If
                                                                            End If

                                                                            ' INumero receives the delivery number by reference,
                                                                            ' and INumeroPedido is the entry id. Success is
                                                                            ' judged only by INumero being above zero.
                                                                            INumeroPedido = XEntrega.InsereEntrega(XEntrega, INumero, TPMoventra, False, False, False, False, False, MeuCardapio:=True)
                                                                            If INumero > 0 Then
                                                                                XEntrega.IDENTREGA = INumeroPedido
                                                                                For Each d As MovEntra In TPMoventra
                                                                                    d.id_entrega = INumeroPedido
                                                                                Next

                                                                                ' The delivery row carries the entry id, the
                                                                                ' delivery number, the pickup checkbox from
                                                                                ' RETIRARBALCAO and the detail JSON.
                                                                                DataGridView1.Rows.Add(False, "Meu Cardapio", "Integrada", INumeroPedido, "OK", " ", " ", "OK", INumero, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoEle.codigo, " ", PedidoEle.codigo, IIf(XEntrega.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Me.Refresh()
                                                                                Call ExibeEntrega(DataGridView1.CurrentRow.Index)

                                                                                ' A delivery is recorded with TipoLcto "E" and the
                                                                                ' entry id as IdEntrega. That id is what later lets
                                                                                ' a platform cancellation find and cancel this
                                                                                ' delivery.
                                                                                Dim RegistroIFood As New IFood
                                                                                RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                RegistroIFood.Motivo = ""
                                                                                RegistroIFood.NumEntrega = INumero
                                                                                RegistroIFood.PastaLeitura = ""
                                                                                RegistroIFood.Situacao = "T"
                                                                                RegistroIFood.IdEntrega = mCint(INumeroPedido)
                                                                                RegistroIFood.AppDelivery = "J"
                                                                                RegistroIFood.IdDelivery = PedidoEle.codigo
                                                                                RegistroIFood.Code = PedidoEle.codigo
                                                                                RegistroIFood.TipoLcto = "E"
                                                                                RegistroIFood.JSon = ArqJson
                                                                                RegistroIFood.InsereIFood(RegistroIFood)

                                                                                ' The status update is the same as for table orders:
                                                                                ' a PUT with status=emPreparacao and the same
                                                                                ' handling of a sucesso false reply.
                                                                                Dim XClientStatus As New RestClient(VUrlMeuCardapio & "/api/v1/pedidos/status")
                                                                                Dim requestStatus As New RestRequest(Method.PUT)
                                                                                requestStatus.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                                                                requestStatus.AddHeader("Authorization", "Bearer " & XTokenMeuCardapio.access_token)
                                                                                requestStatus.AddParameter("undefined", "codigo=" & PedidoEle.codigo & "&status=emPreparacao&undefined=", ParameterType.RequestBody)
                                                                                Dim responseStatus As IRestResponse = XClientStatus.Execute(requestStatus)
                                                                                If responseStatus.StatusCode >= 200 And responseStatus.StatusCode <= 205 Then
                                                                                    Dim RetornoEle As MeuCardapio.RetornaStatus = JsonConvert.DeserializeObject(Of MeuCardapio.RetornaStatus)(responseStatus.Content)
                                                                                    If Not RetornoEle Is Nothing AndAlso mBool(RetornoEle.sucesso) = False Then
                                                                                        If Not RetornoEle.data Is Nothing Then
                                                                                            Timer2.Enabled = True
                                                                                            MsgBox("Status: " & mCstr(RetornoEle.data.status), MsgBoxStyle.Critical)
                                                                                            Timer2.Enabled = False
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                                Continue For
                                                                            Else
                                                                                ' When the insert fails, no record is written and no
                                                                                ' status is sent to the platform. The row is painted
                                                                                ' red with "Falha", and the cursor has already moved
                                                                                ' past this order.
                                                                                DataGridView1.Rows.Add(False, "Meu Cardapio", "Não Integrada", INumeroPedido, "Falha", " ", " ", "Falha", INumero, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoEle.codigo, " ", PedidoEle.codigo, False, " ")
                                                                                DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                Me.Refresh()
                                                                            End If
                                                                        Else
                                                                            ' An order the operator rejected, meaning any dialog
                                                                            ' result other than OK, is logged red as "Rejeitada"
                                                                            ' with zero numbers.
                                                                            DataGridView1.Rows.Add(False, "Meu Cardapio", "Rejeitada", INumeroPedido, "OK", " ", " ", "OK", INumero, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoEle.codigo.Trim, " ", PedidoEle.codigo, False, " ")
                                                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                            Me.Refresh()
                                                                            ' The rejection is recorded with Situacao "R" and no
                                                                            ' JSON. The record's existence should keep
                                                                            ' PedidoJaProcessado from offering the order again.
                                                                            Dim RegistroIFood As New IFood
                                                                            RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                            RegistroIFood.Motivo = ""
                                                                            RegistroIFood.NumEntrega = INumero
                                                                            RegistroIFood.PastaLeitura = ""
                                                                            RegistroIFood.Situacao = "R"
                                                                            RegistroIFood.IdEntrega = INumeroPedido
                                                                            RegistroIFood.AppDelivery = "J"
                                                                            RegistroIFood.IdDelivery = PedidoEle.codigo.Trim
                                                                            RegistroIFood.Code = PedidoEle.codigo.Trim
                                                                            RegistroIFood.InsereIFood(RegistroIFood)

                                                                            ' CancelarEntrega runs against the rejected row just
                                                                            ' added, using a fixed operator-cancellation reason.
                                                                            ' No platform status request is sent here.
                                                                            Call CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "Meu Cardapio", False, False)

                                                                            Continue For
                                                                        End If
                                                                    Else
                                                                        ' A date-rejected order skips the dialog. It is
                                                                        ' logged red, with the reason and the rebuilt order
                                                                        ' date in the message column.
                                                                        DataGridView1.Rows.Add(False, "Meu Cardapio", "Rejeitada", 0, "OK", " ", " ", "OK", 0, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoEle.codigo.Trim, "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos - Codigo:" & PedidoEle.codigo & "  -  Data Pedido: " & mDataPedido.ToShortDateString, PedidoEle.codigo, False, " ")
                                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                        Me.Refresh()
                                                                        ' The date rejection is also recorded as Situacao
                                                                        ' "R" with the reason as Motivo.
                                                                        Dim RegistroIFood As New IFood
                                                                        RegistroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                        RegistroIFood.Motivo = "Pedido Rejeitado Devido Data/Hora do Pedido ser Anterior a Data/Hora Inicial de Procura de Pedidos"
                                                                        RegistroIFood.NumEntrega = 0
                                                                        RegistroIFood.PastaLeitura = ""
                                                                        RegistroIFood.Situacao = "R"
                                                                        RegistroIFood.IdEntrega = 0
                                                                        RegistroIFood.AppDelivery = "J"
                                                                        RegistroIFood.IdDelivery = PedidoEle.codigo.Trim
                                                                        RegistroIFood.Code = PedidoEle.codigo.Trim
                                                                        RegistroIFood.InsereIFood(RegistroIFood)
                                                                        Continue For
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' A cancellation is acted on only when the order was
                                                        ' already processed and not yet cancelled.
                                                        ' Cancellations for orders never imported are
                                                        ' ignored.
                                                        If VVStatus.ToUpper = "CANCELADO" Then
                                                            If PedidoJaProcessado(PedidoEle.codigo, "J") = True Then
                                                                If PedidoJaCancelado(PedidoEle.codigo, "J") = False Then
                                                                    Dim XEntrega As New Entrega
                                                                    Dim RegistroIFoodCancelado As New IFood
                                                                    ' The integration record is looked up by order code
                                                                    ' and the "J" tag. A Nothing result ends handling
                                                                    ' for this order quietly.
                                                                    RegistroIFoodCancelado = RegistroIFoodCancelado.RetornaIFood("", PedidoEle.codigo, "J")
                                                                    If Not RegistroIFoodCancelado Is Nothing Then
                                                                        ' Only records with a positive IdEntrega that are
                                                                        ' not already "C" are cancelled. Table-order records
                                                                        ' (IdEntrega 0) and rejections with IdEntrega 0 are
                                                                        ' skipped.
                                                                        If mCint(RegistroIFoodCancelado.IdEntrega) > 0 And RegistroIFoodCancelado.Situacao <> "C" Then
                                                                            ' The entry is reloaded by its stored id, and its
                                                                            ' NUMERO must be positive before cancelling.
                                                                            XEntrega = XEntrega.RetornaEntrega(RegistroIFoodCancelado.IdEntrega, 0, Nothing)
                                                                            If Not XEntrega Is Nothing Then
                                                                                If mCint(XEntrega.NUMERO) > 0 Then
                                                                                    ' The record is marked "C" with the reason
                                                                                    ' "Cancelado Pela Plataforma" only if CancelaEntrega
                                                                                    ' returns True. A failed cancel leaves the record
                                                                                    ' unchanged, so the next poll retries it, provided
                                                                                    ' the order is listed again.
                                                                                    If XEntrega.CancelaEntrega("", "", XEntrega.NUMERO, 0, False, False, False, False, False, False, False, False, False, False, False, False, MeuCardapio:=True) = True Then
                                                                                        RegistroIFoodCancelado.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                                                                        RegistroIFoodCancelado.Motivo = "Cancelado Pela Plataforma"
                                                                                        RegistroIFoodCancelado.Situacao = "C"
                                                                                        RegistroIFoodCancelado.AppDelivery = "J"
                                                                                        RegistroIFoodCancelado.CancelarIFood(RegistroIFoodCancelado)
                                                                                        ' The cancellation is logged as a red row showing
                                                                                        ' the delivery number.
                                                                                        DataGridView1.Rows.Add(False, "Meu Cardapio", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", XEntrega.NUMERO, Now.ToShortDateString & " " & Now.ToShortTimeString, PedidoEle.codigo, " ", PedidoEle.codigo, False, " ")
                                                                                        DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                                                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                                                                        Me.Refresh()
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next


                                                    ' After the loop the cursor is stored through
                                                    ' GravaCodigoUltimoPedido, but only when it is above
                                                    ' zero. The next poll then asks for orders after
                                                    ' that code.
                                                    If VNumeroUltimoPedidoMeuCardapio > 0 Then
                                                        Dim mFunc As New MeuCardapio.Funcoes
                                                        VNumeroUltimoPedidoMeuCardapio = VNumeroUltimoPedidoMeuCardapio
                                                        mFunc.GravaCodigoUltimoPedido(VNumeroUltimoPedidoMeuCardapio)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The missing-configuration message is logged with the long time format,
                    ' unlike the success rows.
                    DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToLongTimeString, "Informações Insuficientes na Configuração Meu Cardapio")
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Me.Refresh()
                    ' The form's Button1 click handler runs directly with a new EventArgs, as if
                    ' the button had been clicked.
                    Call Button1_Click(Button1, New System.EventArgs)
                End If
            End If
        Catch ex As Exception
            ' Any exception message becomes a red row in the request grid. Nothing is re-thrown,
            ' so the caller cannot tell that the call failed.
            DataGridRequisicao.Rows.Add("Meu Cardapio", Now.ToShortDateString & " " & Now.ToLongTimeString, ex.Message)
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            DataGridRequisicao.CurrentRow.Cells(0).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(1).Style.ForeColor = Color.Red
            DataGridRequisicao.CurrentRow.Cells(2).Style.ForeColor = Color.Red
            Me.Refresh()
        End Try
    End Function
End Class
