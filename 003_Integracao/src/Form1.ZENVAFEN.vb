' Polls an online ordering service for new orders, or reads a pasted payload, and turns each
' qualifying order into a local delivery with its item lines. ProcuraPedidosPendentesZENVAFEN
' sends a ping chosen by two flags kept between calls, then fetches the order list and hands the
' body to DesserializarZENVAFEN. For each order it fills an Entrega, finds or creates the
' customer, builds MovEntra lines from items, parts, extras and gifts, and reconciles the totals.
' It then auto-approves or asks the operator, saves through InsereEntrega and confirms the import
' back to the service. Every step is echoed to DataGridRequisicao and InsereLogOperacional, and
' each outcome becomes a row in DataGridView1.
Imports System.Net
Imports System.Windows.Forms

Imports System.IO
Imports System.Xml.Serialization
Imports RestSharp
Imports Newtonsoft.Json
Imports JWT
Imports MySql.Data.MySqlClient
Imports Newtonsoft
Imports System.Security.Cryptography

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' IntegracaoManual relaxes most rules below: the status and branch filters, the duplicate
    ''' check, the file write, the confirmations sent back to the service, and the handling of
    ''' rejected orders. ArqJson is the manual payload on entry and is reused later to hold each
    ''' approved order serialized as JSON. The method writes to the form's grids directly and calls
    ''' Refresh after each row, so they repaint between the blocking HTTP calls. Any exception ends
    ''' the whole run in the Catch at the bottom.
    ''' </summary>
    Public Function ProcuraPedidosPendentesZENVAFEN(ArqJson As String, IntegracaoManual As Boolean)
        Try

            ' ZenvafenPedidos stays as this fresh instance when nothing is deserialized. That
            ' happens when manual text does not start with "<", when either request fails, and
            ' when the list body is a "RESULTADO" reply. The guard before the order loop then
            ' decides, from its pedido member, whether any orders are walked.
            Dim ZenvafenPedidos As New ZENVAFENPedido.pedidos

            Dim xmlSerializador As New XmlSerializer(GetType(ZENVAFENPedido.pedidos))

            Dim ConteudoJson As String = ""

            Dim ArquivoJson As String

            ' The file name is rebuilt on every call from the current date and time after the
            ' helpers filter them, so the name follows the machine's culture formats. The path is
            ' only written to further down, in automatic mode, once for each new order about to be
            ' processed. It is also quoted in the log entry for the list request, even when that
            ' write never happens.
            ArquivoJson = Application.StartupPath & "\ZENVAFEN\Ped" + RetornaSomenteNumeroLetra(Now.ToShortDateString.Trim()) + "_" + RetornaSomenteNumero(Now.ToLongTimeString()) + ".Json"

            ' The pasted payload is parsed only when it is non-empty and the manual flag is set. A
            ' non-empty ArqJson with the flag off still polls the service and ignores the text. An
            ' empty ArqJson with the flag on also polls, and the manual flag still relaxes the
            ' filters further down.
            If ArqJson.Length > 0 And IntegracaoManual Then
                ' Only text whose first character is "<" is handed to DesserializarZENVAFEN. Any
                ' other text skips parsing and leaves the empty collection created above.
                If Mid(ArqJson, 1, 1) = "<" Then

                    ZenvafenPedidos = New ZENVAFENPedido.pedidos

                    Dim JsonConvertido As New StringReader(ArqJson)

                    ZenvafenPedidos = DesserializarZENVAFEN(ArqJson)

                    IntegracaoManual = True

                End If
            Else

                ' Setting ServicePointManager.SecurityProtocol affects the whole process, not only
                ' this call. It must happen before the first Execute so that the HTTPS requests
                ' below negotiate TLS 1.2.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

                Dim client As New RestClient
                ' The two flags are not locals, so their values carry over from one poll to the
                ' next and pick one of three pings. With both flags True the ping is activePing
                ' with primeiraVerificacao=1. With only the second flag True it is passivePing
                ' with 1. With neither it is passivePing with 0. Successful replies clear the
                ' flags one per poll, so starting from both True the polls run activePing(1),
                ' passivePing(1), then passivePing(0) from then on.
                If PrimeiraRequisicaoZENVAFEN Then
                    client = New RestClient("https://api.ccmpedidoonline.com.br/wsccm_v2.php?token=" + VCCMToken + "&funcao=activePing&codFilial=" + VCodigoFilialZENVAFEN + "&primeiraVerificacao=1")
                Else
                    If PrimeiraRequisicaoZENVAFENPassivePing Then
                        client = New RestClient("https://api.ccmpedidoonline.com.br/wsccm_v2.php?token=" + VCCMToken + "&funcao=passivePing&codFilial=" + VCodigoFilialZENVAFEN + "&primeiraVerificacao=1")
                    Else
                        client = New RestClient("https://api.ccmpedidoonline.com.br/wsccm_v2.php?token=" + VCCMToken + "&funcao=passivePing&codFilial=" + VCodigoFilialZENVAFEN + "&primeiraVerificacao=0")
                    End If
                End If

                Dim Request As New RestRequest(Method.GET)
                Dim response As IRestResponse = client.Execute(Request)
                ' StatusCode is an enum compared by its numeric value, so only 200 to 205 count as
                ' success. A 206 or any redirect, client or server error goes to the error branch
                ' at the end of this block, and then the order list is not requested.
                If response.StatusCode >= 200 And response.StatusCode <= 205 Then
                    ' The ping body is read into a Resultado only to inspect its mensagem. A null
                    ' result skips the flag update. A null mensagem makes Trim throw, which the
                    ' Catch at the end turns into a red "Falha" row and which ends this poll.
                    Dim JsonConvertido As ZENVAFENPedido.Resultado = Newtonsoft.Json.JsonConvert.DeserializeObject(Of ZENVAFENPedido.Resultado)(response.Content)
                    If Not JsonConvertido Is Nothing Then
                        ' A "LOJA FECHADA" reply sets both flags back to True, so the next poll
                        ' starts again with activePing and primeiraVerificacao=1. Any other reply
                        ' clears only the first flag that is still set. That is why the sequence
                        ' moves one step per successful poll.
                        If JsonConvertido.mensagem.Trim.ToUpper = "LOJA FECHADA" Then
                            PrimeiraRequisicaoZENVAFEN = True
                            PrimeiraRequisicaoZENVAFENPassivePing = True
                        Else
                            If PrimeiraRequisicaoZENVAFEN Then
                                PrimeiraRequisicaoZENVAFEN = False
                            Else
                                If PrimeiraRequisicaoZENVAFENPassivePing Then
                                    PrimeiraRequisicaoZENVAFENPassivePing = False
                                End If
                            End If
                        End If

                    End If
                    ' The raw ping body is shown in the request grid. Setting CurrentCell to the
                    ' last row scrolls the grid to it, and Refresh repaints before the next HTTP
                    ' call blocks.
                    DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, response.Content)
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Refresh()

                    ' The order list request carries the token and branch code but no funcao
                    ' parameter. It runs only after a successful ping, so a failed ping means no
                    ' orders are fetched in that poll.
                    Dim client1 As New RestClient("https://api.ccmpedidoonline.com.br/wsccm_v2.php?token=" + VCCMToken + "&codFilial=" + VCodigoFilialZENVAFEN)
                    Dim request1 As New RestRequest(Method.GET)
                    Dim response1 As IRestResponse = client1.Execute(request1)
                    If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                        ' ConteudoJson keeps the whole list body so it can be appended to the file
                        ' at ArquivoJson when a new order is found further down.
                        ConteudoJson = response1.Content
                        InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Requisicao - Novos Pedidos ->> ", " ", response1.StatusCode.ToString + " - " + response1.Content, "Arquivo Gerado - ", "", ArquivoJson, "", "", "", "", "", "", "", "", "", "")

                        DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToShortTimeString, response1.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()

                        ' A body whose letters begin with "RESULTADO" is a status reply rather
                        ' than an order list. It is not deserialized and ZenvafenPedidos stays as
                        ' created above.
                        If Mid(RetornaSomenteLetra(response1.Content), 1, 9).ToUpper <> "RESULTADO" Then
                            ZenvafenPedidos = DesserializarZENVAFEN(response1.Content)
                        End If
                    Else
                        ' On a failed list request the error is logged and shown, ZenvafenPedidos
                        ' stays empty, and the guard below falls through to the "Não Retornou
                        ' Pedidos" branch or walks nothing.
                        InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Requisição - Novos Pedidos - Erro ->> ", "", response1.StatusCode.ToString + " - " + response1.Content, "", "", "", "", "", "", "", "", "", "", "", "", "")

                        DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToShortTimeString, response1.StatusCode.ToString + " - " + response1.Content)
                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                        Refresh()
                    End If
                Else
                    ' When the ping fails, the log records the response body while the grid row
                    ' shows the status description instead.
                    InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Requisição - Abertura/Manutenção Loja - Erro ->> ", "", response.StatusCode.ToString + " - " + response.Content, "", "", "", "", "", "", "", "", "", "", "", "", "")

                    DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, response.StatusCode.ToString + " - " + response.StatusDescription)
                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                    Refresh()
                End If
            End If

            ' Both the collection and its pedido list must exist. Otherwise "Não Retornou Pedidos"
            ' is logged and shown, and no order is touched.
            If Not ZenvafenPedidos Is Nothing AndAlso Not ZenvafenPedidos.pedido Is Nothing Then

                For Each item In ZenvafenPedidos.pedido
                    ' An order qualifies when its status is "Aguardando" or "Pedido Aceito" and
                    ' its branch code, trimmed, equals VCodigoFilialZENVAFEN. The manual flag
                    ' satisfies each of the two conditions on its own. VB's Or and And evaluate
                    ' every operand, so CodigoFilial.Trim still runs in manual mode. Orders that
                    ' fail this test go to the refused or wrong-branch handling in the Else far
                    ' below.
                    If (item.StatusPedido = "Aguardando" Or item.StatusPedido = "Pedido Aceito" Or IntegracaoManual) And (item.CodigoFilial.Trim = VCodigoFilialZENVAFEN.Trim Or IntegracaoManual) Then
                        ' PedidoZENVAFEN is passed to PedidoJaProcessado and read again in the
                        ' already-processed branch to report the earlier import's order number,
                        ' customer name and read date.
                        Dim PedidoZENVAFEN As New IFood
                        ' The duplicate check is keyed on the order number and the "C" tag, the
                        ' same tag written as AppDelivery on the records saved after approval or
                        ' rejection. Manual mode reprocesses an order even when it was already
                        ' handled. Because Or evaluates both sides, the lookup still runs in
                        ' manual mode.
                        If PedidoJaProcessado(item.nroPedido, "C", "", PedidoZENVAFEN) = False Or IntegracaoManual = True Then
                            ' In automatic mode the whole list body is appended to the file once
                            ' for every new order in the poll. A reply with three new orders
                            ' therefore writes the same body three times into the same file. The
                            ' directory is created first if it is missing.
                            If Not IntegracaoManual Then
                                If Not Directory.Exists(Application.StartupPath + "\ZENVAFEN") Then
                                    Directory.CreateDirectory(Application.StartupPath + "\ZENVAFEN")
                                End If
                                If Directory.Exists(Application.StartupPath + "\ZENVAFEN") Then
                                    Using Arq As New StreamWriter(ArquivoJson, True)
                                        Arq.WriteLine(ConteudoJson)
                                        Arq.Close()
                                    End Using
                                End If
                            End If

                            Dim OpcaoPrevisao As Boolean = False
                            Dim NumeroPedido As String = ""

                            NumeroPedido = item.nroPedido

                            ' Ent is the delivery header that InsereEntrega saves, and XMovEntra
                            ' collects its item lines. PedidoPago is set through the payment
                            ' lookup and becomes SITUACAOPGTO.
                            Dim Ent As New Entrega
                            Dim XMovEntra As New List(Of MovEntra)
                            Dim PedidoPago As Boolean = False

                            Ent.Aplicacao = "I"
                            Ent.Plataforma = "ZENVAFEN"
                            Ent.TipoDelivery = ""
                            Ent.BAIRRO = mCstr(item.endereco.bairro)
                            Ent.BAIXA = "N"
                            Ent.CELULAR = mCstr(item.cliente.telefone)
                            Ent.Cidade = mCstr(item.endereco.cidade)
                            Ent.CEP = mCstr(item.endereco.cep)
                            Ent.CLIENTE = item.cliente.codigo
                            Ent.cpf = mCstr(item.PedidoCPF)
                            ' DataHoraPedido is read by position as a year-month-day string.
                            ' Characters 9–10, 6–7 and 1–4 are rearranged, so a value shaped
                            ' yyyy-MM-dd... becomes dd/MM/yyyy. DATAC and the unscheduled delivery
                            ' date both use this form.
                            Ent.DATAC = Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4)

                            ' A scheduled order needs Agendamento equal to "1" and a non-empty
                            ' date and hour. When any of the three is missing, the delivery date
                            ' is the order date and the hour is filled with the current time
                            ' further down.
                            If mCstr(item.Agendamento) = "1" And mCstr(item.DataAgendamento).Length > 0 And mCstr(item.HoraAgendamento).Length > 0 Then

                                ' Only the day and month of DataAgendamento are used, and the year
                                ' comes from the clock. If that day and month have already passed
                                ' this year, the delivery is placed in the next year. CDate parses
                                ' the dd/MM/yyyy string with the current culture, so that reading
                                ' depends on a day-first culture.
                                If CDate(Mid(item.DataAgendamento, 9, 2) + "/" + Mid(item.DataAgendamento, 6, 2) + "/" + Now.Year.ToString()) < Now.Date Then
                                    Ent.DATAENTREGA = CDate(Mid(item.DataAgendamento, 9, 2) + "/" + Mid(item.DataAgendamento, 6, 2) + "/" + (Now.Year + 1).ToString() + " " + mCstr(item.HoraAgendamento))
                                Else
                                    Ent.DATAENTREGA = CDate(Mid(item.DataAgendamento, 9, 2) + "/" + Mid(item.DataAgendamento, 6, 2) + "/" + (Now.Year).ToString() + " " + mCstr(item.HoraAgendamento))
                                End If
                                Ent.HORA = mCstr(item.HoraAgendamento)

                            Else
                                ' Without a schedule, DATAENTREGA gets the order date as a
                                ' dd/MM/yyyy string with no time part. HORA stays empty here and
                                ' receives the current time below.
                                Ent.DATAENTREGA = Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4)
                            End If

                            Ent.DESCONTO = 0
                            Ent.EMPRESA = "W"
                            ' The street and number are joined as "street ,number". The same
                            ' string is reused for both address fields of a newly created
                            ' customer.
                            Ent.Endereco = mCstr(item.endereco.rua) + " ," + mCstr(item.endereco.numero)
                            Ent.Complement = mCstr(item.endereco.complemento)
                            Ent.Reference = mCstr(item.endereco.referencia)
                            Ent.Expedido = "N"
                            Ent.FIADO = "N"
                            Ent.FONE = mCstr(item.cliente.telefone)
                            Ent.formacliente = ""
                            Ent.FUNCIONAP = ""
                            Ent.FUNCIONARI = Operador
                            ' TimeOfDay.ToString starts with hh:mm:ss, so its first five
                            ' characters give HH:mm for the current time. This runs only when no
                            ' scheduled hour filled HORA.
                            If mCstr(Ent.HORA).Trim.Length = 0 Then Ent.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                            Ent.IdCartaoTicket = ""
                            Ent.IdClienteIntegracao = item.cliente.codigo
                            Ent.IMPRESSO = "N"
                            Ent.KM = 0
                            Ent.NOMCLIENTE = mCstr(item.cliente.nome)
                            Ent.Nome = mCstr(item.cliente.nome)
                            Ent.PorcentTaxa = 0
                            ' Retira "1" marks a counter pickup, shown as RETIRARBALCAO "S" and
                            ' the note "Vem Buscar". The same note is repeated on every main item
                            ' line further down.
                            Ent.RETIRARBALCAO = IIf(mCstr(item.Retira) = "1", "S", "N")
                            If Ent.RETIRARBALCAO = "S" Then
                                Ent.OBS = "Vem Buscar"
                            End If


                            Ent.SitCancela = ""
                            ' Amounts arrive with "." as the decimal point. Commas are removed
                            ' first and dots then become commas, so "1,234.50" becomes "1234,50"
                            ' before mCdec converts it. TARIFA, TOTAL and TROCO all use this
                            ' conversion.
                            Ent.TARIFA = mCdec(item.ValorTaxa.Replace(",", "").Replace(".", ","))
                            Ent.TIPO = "0"
                            Ent.TOTAL = mCdec(item.ValorTotal.Replace(",", "").Replace(".", ","))
                            Ent.TROCO = mCdec(item.TrocoPara.Replace(",", "").Replace(".", ","))
                            ' SUBTOTAL starts as TOTAL minus TARIFA. For example, TOTAL 50 with
                            ' TARIFA 5 gives 45. The reconciliation with the item lines near the
                            ' end may rewrite it together with DESCONTO.
                            Ent.SUBTOTAL = Ent.TOTAL - Ent.TARIFA
                            Ent.NumeroPedidoDelivery = item.nroPedido
                            ' The order's general note is appended straight after an existing note
                            ' with no separator. "Vem Buscar" followed by a note therefore runs
                            ' the two texts together. With no existing note, the general note
                            ' replaces the empty one.
                            If Ent.OBS.Trim.Length > 0 And mCstr(item.ObsGeraisPedido).Trim.Length > 0 Then
                                Ent.OBS += item.ObsGeraisPedido
                            Else
                                If mCstr(item.ObsGeraisPedido).Trim.Length > 0 Then
                                    Ent.OBS = item.ObsGeraisPedido
                                End If
                            End If

                            ' A gift whose code fails TemNumeroESomenteNumero becomes only text in
                            ' the header note, prefixed with "\". Gifts whose code passes become
                            ' zero-priced item lines after the items.
                            If Not item.brindes Is Nothing Then
                                For Each Brinde In item.brindes

                                    If TemNumeroESomenteNumero(Brinde.codPdvBrinde) = False Then
                                        Ent.OBS += "\" + Brinde.descricao
                                    End If
                                Next
                            End If

                            Dim CodigoFinalizadora As String = ""
                            Dim DescricaoFinalizadora As String = ""
                            ' The platform's payment code is mapped to a local code by
                            ' PegaCodigoFinalizadora. DescricaoFinalizadora and PedidoPago are
                            ' passed to the call and read right after it. With an empty payment
                            ' code, FORMA and FORMACARTAO are left untouched and PedidoPago stays
                            ' False.
                            If item.CodPdvPagamento.Length > 0 Then

                                CodigoFinalizadora = PegaCodigoFinalizadora(item.CodPdvPagamento, DescricaoFinalizadora, "ZENVAFEN", 0, 0, PedidoPago, "", "", "", False)
                                If Ent.TROCO > 0 Then
                                    ' FORMA is the local code followed by the amount right-aligned
                                    ' in 8 characters. Six spaces are prefixed and Right keeps the
                                    ' last 8, so "12,50" becomes "   12,50", and an amount longer
                                    ' than 8 characters loses its leftmost digits. The change-for
                                    ' amount is used when TROCO is above zero, and the order total
                                    ' otherwise.
                                    Ent.FORMA = CodigoFinalizadora + Microsoft.VisualBasic.Right(Space(6) + Trim(item.TrocoPara.Replace(",", "").Replace(".", ",")), 8)
                                Else
                                    Ent.FORMA = CodigoFinalizadora + Microsoft.VisualBasic.Right(Space(6) + Trim(item.ValorTotal.Replace(",", "").Replace(".", ",")), 8)
                                End If
                                ' The payment description is appended to whatever FORMACARTAO
                                ' already holds rather than replacing it.
                                Ent.FORMACARTAO = Ent.FORMACARTAO + DescricaoFinalizadora

                            End If
                            Ent.SITUACAOPGTO = IIf(PedidoPago, "S", "N")


                            Dim PesquisaCliente As New Clientes
                            ' The customer is looked up by Ent.CLIENTE, which at this point holds
                            ' the platform's customer code. A CODIGO of 0 in the result means no
                            ' local match, and a new customer is created from the order's fields.
                            PesquisaCliente = PesquisaCliente.RetornaCliente(0, Ent.CLIENTE, 0, "", "", "", "", 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

                            ' A new customer gets a blank CEP and CPF even when the order carries
                            ' them. ESTADO and EMAIL come straight from the order, and the
                            ' platform code is stored as IdClienteZENVAFEN.
                            If mCint(PesquisaCliente.CODIGO, 0) = 0 Then


                                PesquisaCliente.BAIRRO = Ent.BAIRRO
                                PesquisaCliente.CELULAR = Ent.CELULAR
                                PesquisaCliente.CEP = ""
                                PesquisaCliente.CIDADE = Ent.Cidade
                                PesquisaCliente.CPF = ""
                                PesquisaCliente.EMAIL = item.cliente.email
                                PesquisaCliente.ENDER = Ent.Endereco

                                PesquisaCliente.ENDERENT = Ent.Endereco
                                PesquisaCliente.ESTADO = item.endereco.estado

                                PesquisaCliente.FIDELIZACAO = 0
                                PesquisaCliente.FIDELIZADO = "N"
                                PesquisaCliente.IdClienteZENVAFEN = item.cliente.codigo
                                PesquisaCliente.FONE = Ent.FONE
                                PesquisaCliente.NOME = Ent.NOMCLIENTE
                                PesquisaCliente.OBSCLI = ""

                                PesquisaCliente.RG = ""
                                PesquisaCliente.SITUACAO = "A"

                                ' InsereCliente returns the new local code. Only a positive code
                                ' replaces Ent.CLIENTE, so on failure the platform code stays in
                                ' place and goes into every MovEntra line built below.
                                Dim VCodigoCliente As Long = PesquisaCliente.InsereCliente(PesquisaCliente, 0, Ent.CLIENTE, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                If VCodigoCliente > 0 Then
                                    Ent.CLIENTE = VCodigoCliente
                                End If
                            Else
                                ' For a known customer, the local code replaces the platform code.
                                ' The stored CPF also replaces the order's PedidoCPF, even when
                                ' the stored one is blank.
                                Ent.CLIENTE = PesquisaCliente.CODIGO
                                Ent.cpf = PesquisaCliente.CPF
                            End If

                            ' IndiceItem goes up once per unit iteration and links every line
                            ' built in that iteration through idvinculo. Sequencia numbers the
                            ' accepted item entries and is recorded in ListaJaInseridas.
                            ' IndiceAgrupado is a character code starting at 65, which Chr turns
                            ' into "A". QuantidadeAuxiliar adds up line quantities until they
                            ' reach 0.96, and then the group letter moves to the next one.
                            Dim IndiceItem As Integer = 1
                            Dim IndiceAgrupado As Integer = 65
                            Dim Sequencia As Integer = 0
                            Dim QuantidadeAuxiliar As Double = 0
                            Dim ListaJaInseridas As New List(Of String)
                            Dim Pizza As Boolean = False
                            Dim CodigoPizza As String = ""
                            Dim Contador As Integer = 0

                            ' An order with no items list skips line building entirely and sets
                            ' Pizza, which later stops InsereEntrega from running, so that order
                            ' ends as "Nao Integrada" when approved.
                            If Not item.itens Is Nothing Then
                                For Each itemPedido In item.itens

                                    Dim QuantidadeRepetir As Integer
                                    Dim ProdutoKG As Boolean = False
                                    Dim QuantidadeAuxItem As Double

                                    Dim PesquisaProduto As New ProdutoTaltatix

                                    ' AndAlso binds tighter than OrElse, so an item counts as sold
                                    ' by weight in either of two cases. The first is a positive
                                    ' quantity with a fractional part. The second is a numeric
                                    ' code that finds a product whose TIPO is "KG". For example,
                                    ' "1.5" qualifies by the first test, and "2" qualifies only
                                    ' when its product is typed KG.
                                    If mCdec(RetornaValorFormatado(itemPedido.Quantidade, False)) > 0 AndAlso mCdec(RetornaValorFormatado(itemPedido.Quantidade, False)) - Int(mCdec(RetornaValorFormatado(itemPedido.Quantidade, False))) > 0 OrElse TemNumeroESomenteNumero(itemPedido.CodPdv) AndAlso RetornaSomenteNumero(itemPedido.CodPdv).Length > 0 AndAlso PesquisaProduto.RetornaProduto(itemPedido.CodPdv, 1, "", 0, "", PesquisaProduto, False, False).CODIGO > 0 AndAlso PesquisaProduto.TIPO.Trim.ToUpper = "KG" Then
                                        ProdutoKG = True
                                    End If

                                    ' A weight item is handled in one pass carrying its full
                                    ' quantity. Any other item is repeated once per unit with
                                    ' quantity 1, so a quantity of 3 makes three separate sets of
                                    ' lines. A quantity of 0 or less runs no pass and adds no line
                                    ' for that item.
                                    QuantidadeRepetir = IIf(ProdutoKG, 1, mCdec(RetornaValorFormatado(itemPedido.Quantidade, False)))

                                    Contador = 1
                                    Do While Contador <= QuantidadeRepetir
                                        Pizza = False
                                        CodigoPizza = ""
                                        QuantidadeAuxItem = 0

                                        ' A weight item carries its whole quantity and a unit item
                                        ' carries 1. A weight item that reached this point with
                                        ' quantity 0, through the KG product test, is corrected to
                                        ' 1.
                                        QuantidadeAuxItem = IIf(ProdutoKG, mCdec(RetornaValorFormatado(itemPedido.Quantidade, False)), 1)

                                        If QuantidadeAuxItem = 0 Then
                                            QuantidadeAuxItem = 1
                                        End If
                                        ' Three conditions must hold to build lines. The item must
                                        ' have a code, the current Sequencia must not already be
                                        ' in ListaJaInseridas, and CodPdv (or CodPdvGrupo when
                                        ' CodPdv is blank) must reduce to a positive number. When
                                        ' they fail, the unit is skipped but IndiceItem still
                                        ' advances.
                                        If mCstr(itemPedido.Codigo.Length > 0) And ProcuraSequenciaJaInseridaNoPedido(ListaJaInseridas, Sequencia) = False And mCint(RetornaSomenteNumero(IIf(itemPedido.CodPdv.Trim.Length > 0, itemPedido.CodPdv, itemPedido.CodPdvGrupo)), 0) > 0 Then

                                            ' The number is recorded before the increment, so the
                                            ' lines built in this pass carry the incremented
                                            ' value. The first accepted entry gets NUMERO 1, and
                                            ' the next check uses a number not yet in the list.
                                            ListaJaInseridas.Add(Sequencia)
                                            Sequencia += 1

                                            Dim ProdutoZenvafen As New ProdutoTaltatix
                                            ' The lookup receives the code together with the
                                            ' item's description and unit price. When it returns a
                                            ' CODIGO of 0, the main line is not built, but the
                                            ' parts, extras and gifts below are still processed.
                                            Dim PesquisaProdutoZENVAFENIfood As ProdutoTaltatix = ProdutoZenvafen.RetornaProduto(mCint(RetornaSomenteNumero(IIf(itemPedido.CodPdv.Trim.Length > 0, itemPedido.CodPdv, itemPedido.CodPdvGrupo)), 0), 1, mCstr(itemPedido.Descricao), mCdec(itemPedido.ValorUnit.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)

                                            If PesquisaProdutoZENVAFENIfood.CODIGO > 0 Then

                                                Dim MNovo As New MovEntra

                                                MNovo.idvinculo = IndiceItem
                                                MNovo.NUMERO = Sequencia

                                                ' VALOR starts as the item's unit price. Extras that
                                                ' do not map to a product are added to it below, so
                                                ' a 30,00 item with a 4,00 extra ends with VALOR
                                                ' 34,00.
                                                MNovo.VALOR = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                MNovo.VALORREAL = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                If itemPedido.CodPdv.Trim.Length > 0 Then
                                                    MNovo.PRODUTO = RetornaSomenteNumero(itemPedido.CodPdv)
                                                Else
                                                    MNovo.PRODUTO = RetornaSomenteNumero(itemPedido.CodPdvGrupo)
                                                End If

                                                MNovo.QUANT = QuantidadeAuxItem
                                                If MNovo.QUANT = 0 Then
                                                    MNovo.QUANT = 1
                                                End If

                                                MNovo.Aplicacao = "I"
                                                MNovo.CLIENTE = Ent.CLIENTE
                                                MNovo.DATAC = Ent.DATAC

                                                MNovo.EMPRESA = "1"
                                                MNovo.FUNCIONAR = Operador
                                                MNovo.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                MNovo.NomeVended = NomeOperador
                                                ' The pickup note is set first. An item note is then
                                                ' appended directly, or becomes the whole note when
                                                ' there is no pickup note.
                                                If Ent.RETIRARBALCAO = "S" Then
                                                    MNovo.OBS = "Vem Buscar"
                                                End If
                                                If MNovo.OBS.Trim.Length > 0 And mCstr(itemPedido.ObsItem).Trim.Length > 0 Then
                                                    MNovo.OBS += itemPedido.ObsItem
                                                Else
                                                    If mCstr(itemPedido.ObsItem).Trim.Length > 0 Then
                                                        MNovo.OBS = itemPedido.ObsItem
                                                    End If
                                                End If

                                                MNovo.PROCESSADO = "N"
                                                MNovo.CANCELA = ""

                                                MNovo.CODOBS = ""

                                                MNovo.COMBO = ""
                                                MNovo.COZA = mCstr(PesquisaProdutoZENVAFENIfood.COZINHA)
                                                MNovo.COZB = mCstr(PesquisaProdutoZENVAFENIfood.COZINHE)
                                                MNovo.COZC = mCstr(PesquisaProdutoZENVAFENIfood.COZINHI)
                                                MNovo.DEPART = mCstr(PesquisaProdutoZENVAFENIfood.DEPART)

                                                MNovo.FISCAL = mCstr(PesquisaProdutoZENVAFENIfood.FISCAL)
                                                MNovo.GRUPO = ""
                                                MNovo.IMPRA = mCstr(PesquisaProdutoZENVAFENIfood.IMPRESSO)
                                                MNovo.IMPRB = mCstr(PesquisaProdutoZENVAFENIfood.IMPRESSE)
                                                MNovo.IMPRC = mCstr(PesquisaProdutoZENVAFENIfood.IMPRESSI)
                                                MNovo.IMPRESSE = "X"
                                                MNovo.IMPRESSO = "X"
                                                MNovo.IMPRESSI = "X"

                                                MNovo.impresseWinVideo = "X"
                                                MNovo.impressoWinVideo = "X"
                                                MNovo.MAIOR = PesquisaProdutoZENVAFENIfood.Maior
                                                MNovo.MAQUINO = VMaquina
                                                MNovo.NOMEPROD = mCstr(PesquisaProdutoZENVAFENIfood.NOME)
                                                MNovo.TIPO = "0"

                                                MNovo.WINVIDEO = ""
                                                MNovo.DESCRITIVO = itemPedido.Descricao

                                                ' An extra whose code has no letter "O" and contains
                                                ' digits is looked up as a product. When found, it
                                                ' is only flagged here and becomes its own line
                                                ' after the parts. Otherwise its quantity and
                                                ' description are appended to the note with a "\"
                                                ' separator and its unit price is added to VALOR.
                                                ' The flag is set on the extra object itself, so it
                                                ' stays set through every later unit pass of the
                                                ' same item.
                                                If Not itemPedido.adicionais Is Nothing Then
                                                    For Each adicional In itemPedido.adicionais

                                                        Dim ProdutoAdicional As New ProdutoTaltatix

                                                        If mCstr(adicional.CodPdv).Trim.IndexOf("O") = -1 AndAlso RetornaSomenteNumero(mCstr(adicional.CodPdv)).Trim.Length > 0 Then
                                                            ProdutoAdicional = ProdutoAdicional.RetornaProduto(RetornaSomenteNumero(mCstr(adicional.CodPdv)), 1, "", 0, "", Nothing, False, False)
                                                        End If
                                                        If Not ProdutoAdicional Is Nothing AndAlso ProdutoAdicional.CODIGO > 0 Then
                                                            adicional.AdicionarAdicionalComoProduto = True
                                                        Else
                                                            MNovo.OBS += IIf(MNovo.OBS.Length > 0, "\", "")
                                                            MNovo.OBS += adicional.Quantidade.Trim + " "
                                                            MNovo.OBS += adicional.Descricao

                                                            MNovo.VALOR += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                            MNovo.VALORREAL += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                        End If
                                                    Next
                                                End If
                                                ' The main line's quantity feeds the group counter
                                                ' before the letter is assigned. A full-unit line of
                                                ' 1 reaches 0.96 at once, so the next line gets the
                                                ' next letter. Two weight lines of 0,5 share one
                                                ' letter and then move on.
                                                QuantidadeAuxiliar += MNovo.QUANT
                                                MNovo.INDICEAGRU = Chr(IndiceAgrupado)
                                                If QuantidadeAuxiliar >= 0.96 Then
                                                    IndiceAgrupado += 1
                                                    QuantidadeAuxiliar = 0
                                                End If

                                                XMovEntra.Add(MNovo)
                                            End If

                                            ' Multiplicador counts the parts whose code finds a
                                            ' product, and each part line receives
                                            ' QuantidadeAuxItem divided by that count. With three
                                            ' found parts and quantity 1, each gets 0,333…, and
                                            ' the three sum to about 0,999, which reaches 0.96 on
                                            ' the third so all three share one letter. When no
                                            ' part is found, the count is forced to 1 so the
                                            ' division stays valid.
                                            If Not itemPedido.parte Is Nothing Then
                                                Dim Multiplicador As Integer = 0
                                                For Each Parte In itemPedido.parte
                                                    Dim ProdutoAnterior As New ProdutoTaltatix
                                                    If ProdutoAnterior.RetornaProduto(Parte.CodPdvItem, 1, "", 0, "", Nothing, False, False).CODIGO > 0 Then
                                                        Multiplicador += 1
                                                    End If
                                                Next

                                                If Multiplicador = 0 Then
                                                    Multiplicador = 1
                                                End If

                                                For Each Parte In itemPedido.parte
                                                    ' A positive numeric part code is looked up as a
                                                    ' product and becomes a part line. A non-numeric or
                                                    ' zero part code goes to the Else branch, which
                                                    ' builds one line for the item's own CodPdv instead.
                                                    If mCint(Parte.CodPdvItem, 0) > 0 Then
                                                        Dim Produto As New ProdutoTaltatix
                                                        Dim PesquisaProdutoParte As ProdutoTaltatix = Produto.RetornaProduto(Parte.CodPdvItem, 1, mCstr(itemPedido.Descricao), mCdec(itemPedido.ValorUnit.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)

                                                        If mCint(PesquisaProdutoParte.CODIGO, 0) > 0 Then
                                                            Dim MNovo As New MovEntra

                                                            MNovo.idvinculo = IndiceItem
                                                            MNovo.NUMERO = Sequencia

                                                            ' When the item has a positive unit price, part
                                                            ' lines carry VALOR 0, so the price is counted once,
                                                            ' on the main line. Otherwise each part copies the
                                                            ' item's unit price.
                                                            If mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False)) > 0 Then
                                                                MNovo.VALOR = 0
                                                                MNovo.VALORREAL = 0
                                                            Else
                                                                MNovo.VALOR = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                                MNovo.VALORREAL = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                            End If

                                                            MNovo.PRODUTO = Parte.CodPdvItem
                                                            MNovo.QUANT = QuantidadeAuxItem / Multiplicador

                                                            MNovo.Aplicacao = "I"
                                                            MNovo.CLIENTE = Ent.CLIENTE
                                                            MNovo.DATAC = Ent.DATAC

                                                            MNovo.EMPRESA = "1"
                                                            MNovo.FUNCIONAR = Operador
                                                            MNovo.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                            MNovo.NomeVended = NomeOperador
                                                            MNovo.OBS = itemPedido.ObsItem

                                                            MNovo.PROCESSADO = "N"
                                                            MNovo.CANCELA = ""

                                                            MNovo.CODOBS = ""

                                                            MNovo.COMBO = ""
                                                            MNovo.COZA = mCstr(PesquisaProdutoParte.COZINHA)
                                                            MNovo.COZB = mCstr(PesquisaProdutoParte.COZINHE)
                                                            MNovo.COZC = mCstr(PesquisaProdutoParte.COZINHI)
                                                            MNovo.DEPART = mCstr(PesquisaProdutoParte.DEPART)

                                                            MNovo.FISCAL = mCstr(PesquisaProdutoParte.FISCAL)
                                                            MNovo.GRUPO = ""
                                                            MNovo.IMPRA = mCstr(PesquisaProdutoParte.IMPRESSO)
                                                            MNovo.IMPRB = mCstr(PesquisaProdutoParte.IMPRESSE)
                                                            MNovo.IMPRC = mCstr(PesquisaProdutoParte.IMPRESSI)
                                                            MNovo.IMPRESSE = "X"
                                                            MNovo.IMPRESSO = "X"
                                                            MNovo.IMPRESSI = "X"

                                                            MNovo.impresseWinVideo = "X"
                                                            MNovo.impressoWinVideo = "X"
                                                            MNovo.MAIOR = PesquisaProdutoParte.Maior
                                                            MNovo.MAQUINO = VMaquina
                                                            MNovo.NOMEPROD = mCstr(PesquisaProdutoParte.NOME)
                                                            MNovo.TIPO = "0"

                                                            MNovo.WINVIDEO = ""
                                                            MNovo.DESCRITIVO = itemPedido.Descricao

                                                            QuantidadeAuxiliar += MNovo.QUANT

                                                            MNovo.INDICEAGRU = Chr(IndiceAgrupado)

                                                            ' Every part line applies the same extras rule as
                                                            ' the main line. Extras that do not map to a product
                                                            ' are therefore appended to each part's note, and
                                                            ' their price is added to each part's VALOR.
                                                            If Not itemPedido.adicionais Is Nothing Then
                                                                For Each adicional In itemPedido.adicionais

                                                                    Dim ProdutoAdicional As New ProdutoTaltatix

                                                                    If mCstr(adicional.CodPdv).Trim.IndexOf("O") = -1 AndAlso RetornaSomenteNumero(mCstr(adicional.CodPdv)).Trim.Length > 0 Then
                                                                        ProdutoAdicional = ProdutoAdicional.RetornaProduto(RetornaSomenteNumero(mCstr(adicional.CodPdv)), 1, "", 0, "", Nothing, False, False)
                                                                    End If
                                                                    If Not ProdutoAdicional Is Nothing AndAlso ProdutoAdicional.CODIGO > 0 Then
                                                                        adicional.AdicionarAdicionalComoProduto = True
                                                                    Else

                                                                        MNovo.OBS += IIf(MNovo.OBS.Length > 0, "\", "")
                                                                        MNovo.OBS += adicional.Quantidade.Trim + " "
                                                                        MNovo.OBS += adicional.Descricao

                                                                        MNovo.VALOR += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                        MNovo.VALORREAL += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                    End If
                                                                Next
                                                            End If

                                                            ' The part's own note is appended with a "\"
                                                            ' separator after the item note and the extras text,
                                                            ' and only then is the group counter checked.
                                                            MNovo.OBS += IIf(MNovo.OBS.Length > 0, "\", "")
                                                            MNovo.OBS += Parte.ObsParte

                                                            If QuantidadeAuxiliar >= 0.96 Then
                                                                IndiceAgrupado += 1
                                                                QuantidadeAuxiliar = 0
                                                            End If

                                                            XMovEntra.Add(MNovo)
                                                        Else
                                                            ' When a part's code does not find a product and the
                                                            ' item's own CodPdv is positive, one line for the
                                                            ' item is built instead. Its quantity is the full
                                                            ' QuantidadeAuxItem. It copies kitchen, print and
                                                            ' name fields from the part lookup result, and it
                                                            ' appends every extra and every part note. Exit For
                                                            ' then stops the remaining parts, so at most one
                                                            ' such line is built per pass.
                                                            If mCint(itemPedido.CodPdv, 0) > 0 Then
                                                                Dim MNovo1 As New MovEntra

                                                                MNovo1.idvinculo = IndiceItem
                                                                MNovo1.NUMERO = Sequencia

                                                                MNovo1.VALOR = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                                MNovo1.VALORREAL = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                                MNovo1.PRODUTO = mCint(itemPedido.CodPdv, 0)
                                                                MNovo1.QUANT = QuantidadeAuxItem

                                                                MNovo1.Aplicacao = "I"
                                                                MNovo1.CLIENTE = Ent.CLIENTE
                                                                MNovo1.DATAC = Ent.DATAC

                                                                MNovo1.EMPRESA = "1"
                                                                MNovo1.FUNCIONAR = Operador
                                                                MNovo1.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                                MNovo1.NomeVended = NomeOperador
                                                                MNovo1.OBS = itemPedido.ObsItem

                                                                MNovo1.PROCESSADO = "N"
                                                                MNovo1.CANCELA = ""

                                                                MNovo1.CODOBS = ""

                                                                MNovo1.COMBO = ""
                                                                MNovo1.COZA = mCstr(PesquisaProdutoParte.COZINHA)
                                                                MNovo1.COZB = mCstr(PesquisaProdutoParte.COZINHE)
                                                                MNovo1.COZC = mCstr(PesquisaProdutoParte.COZINHI)
                                                                MNovo1.DEPART = mCstr(PesquisaProdutoParte.DEPART)

                                                                MNovo1.FISCAL = mCstr(PesquisaProdutoParte.FISCAL)
                                                                MNovo1.GRUPO = ""
                                                                MNovo1.IMPRA = mCstr(PesquisaProdutoParte.IMPRESSO)
                                                                MNovo1.IMPRB = mCstr(PesquisaProdutoParte.IMPRESSE)
                                                                MNovo1.IMPRC = mCstr(PesquisaProdutoParte.IMPRESSI)
                                                                MNovo1.IMPRESSE = "X"
                                                                MNovo1.IMPRESSO = "X"
                                                                MNovo1.IMPRESSI = "X"

                                                                MNovo1.impresseWinVideo = "X"
                                                                MNovo1.impressoWinVideo = "X"
                                                                MNovo1.MAIOR = PesquisaProdutoParte.Maior
                                                                MNovo1.MAQUINO = VMaquina
                                                                MNovo1.NOMEPROD = mCstr(PesquisaProdutoParte.NOME)
                                                                MNovo1.TIPO = "0"

                                                                MNovo1.WINVIDEO = ""
                                                                MNovo1.DESCRITIVO = itemPedido.Descricao

                                                                QuantidadeAuxiliar += MNovo1.QUANT

                                                                MNovo1.INDICEAGRU = Chr(IndiceAgrupado)

                                                                If Not itemPedido.adicionais Is Nothing Then
                                                                    For Each adicional In itemPedido.adicionais
                                                                        MNovo1.OBS += IIf(MNovo1.OBS.Length > 0, "\", "")
                                                                        MNovo1.OBS += adicional.Quantidade.Trim + " "
                                                                        MNovo1.OBS += adicional.Descricao

                                                                        ' In this fallback every extra adds its text and
                                                                        ' price to the line, with no product lookup.
                                                                        MNovo1.VALOR += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                        MNovo1.VALORREAL += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                    Next
                                                                End If

                                                                For Each ParteObs In itemPedido.parte

                                                                    MNovo1.OBS += IIf(MNovo1.OBS.Length > 0, "\", "")
                                                                    MNovo1.OBS += ParteObs.ObsParte
                                                                Next

                                                                If QuantidadeAuxiliar >= 0.96 Then
                                                                    IndiceAgrupado += 1
                                                                    QuantidadeAuxiliar = 0
                                                                End If

                                                                XMovEntra.Add(MNovo1)
                                                                Exit For
                                                            End If
                                                        End If
                                                    Else
                                                        ' A part code that is not a positive number falls
                                                        ' back to the item's own CodPdv. When that is
                                                        ' positive, its product is looked up and one line
                                                        ' with all extras and part notes is built. Exit For
                                                        ' then ends the part loop for this pass.
                                                        If mCint(itemPedido.CodPdv, 0) > 0 Then
                                                            Dim Produto As New ProdutoTaltatix
                                                            Dim PesquisaProdutoItem As ProdutoTaltatix = Produto.RetornaProduto(itemPedido.CodPdv, 1, mCstr(itemPedido.Descricao), mCdec(itemPedido.ValorUnit.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)

                                                            Dim MNovo As New MovEntra

                                                            MNovo.idvinculo = IndiceItem
                                                            MNovo.NUMERO = Sequencia

                                                            MNovo.VALOR = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                            MNovo.VALORREAL = mCdec(RetornaValorFormatado((itemPedido.ValorUnit), False))
                                                            MNovo.PRODUTO = mCint(itemPedido.CodPdv, 0)
                                                            MNovo.QUANT = QuantidadeAuxItem

                                                            MNovo.Aplicacao = "I"
                                                            MNovo.CLIENTE = Ent.CLIENTE
                                                            MNovo.DATAC = Ent.DATAC

                                                            MNovo.EMPRESA = "1"
                                                            MNovo.FUNCIONAR = Operador
                                                            MNovo.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                            MNovo.NomeVended = NomeOperador
                                                            MNovo.OBS = itemPedido.ObsItem

                                                            MNovo.PROCESSADO = "N"
                                                            MNovo.CANCELA = ""

                                                            MNovo.CODOBS = ""

                                                            MNovo.COMBO = ""
                                                            MNovo.COZA = mCstr(PesquisaProdutoItem.COZINHA)
                                                            MNovo.COZB = mCstr(PesquisaProdutoItem.COZINHE)
                                                            MNovo.COZC = mCstr(PesquisaProdutoItem.COZINHI)
                                                            MNovo.DEPART = mCstr(PesquisaProdutoItem.DEPART)

                                                            MNovo.FISCAL = mCstr(PesquisaProdutoItem.FISCAL)
                                                            MNovo.GRUPO = ""
                                                            MNovo.IMPRA = mCstr(PesquisaProdutoItem.IMPRESSO)
                                                            MNovo.IMPRB = mCstr(PesquisaProdutoItem.IMPRESSE)
                                                            MNovo.IMPRC = mCstr(PesquisaProdutoItem.IMPRESSI)
                                                            MNovo.IMPRESSE = "X"
                                                            MNovo.IMPRESSO = "X"
                                                            MNovo.IMPRESSI = "X"

                                                            MNovo.impresseWinVideo = "X"
                                                            MNovo.impressoWinVideo = "X"
                                                            MNovo.MAIOR = PesquisaProdutoItem.Maior
                                                            MNovo.MAQUINO = VMaquina
                                                            MNovo.NOMEPROD = mCstr(PesquisaProdutoItem.NOME)
                                                            MNovo.TIPO = "0"

                                                            MNovo.WINVIDEO = ""
                                                            MNovo.DESCRITIVO = itemPedido.Descricao

                                                            QuantidadeAuxiliar += MNovo.QUANT

                                                            MNovo.INDICEAGRU = Chr(IndiceAgrupado)

                                                            If Not itemPedido.adicionais Is Nothing Then
                                                                For Each adicional In itemPedido.adicionais
                                                                    MNovo.OBS += IIf(MNovo.OBS.Length > 0, "\", "")
                                                                    MNovo.OBS += adicional.Quantidade.Trim + " "
                                                                    MNovo.OBS += adicional.Descricao

                                                                    MNovo.VALOR += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                    MNovo.VALORREAL += mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                                Next
                                                            End If

                                                            For Each ParteObs In itemPedido.parte

                                                                MNovo.OBS += IIf(MNovo.OBS.Length > 0, "\", "")
                                                                MNovo.OBS += ParteObs.ObsParte
                                                            Next

                                                            If QuantidadeAuxiliar >= 0.96 Then
                                                                IndiceAgrupado += 1
                                                                QuantidadeAuxiliar = 0
                                                            End If

                                                            XMovEntra.Add(MNovo)
                                                            Exit For

                                                        End If

                                                    End If
                                                Next

                                            End If

                                            ' Extras flagged as products during the main or part
                                            ' handling become separate lines here, priced at their
                                            ' own unit price. Because the flag stays on the
                                            ' object, a unit item repeated three times adds this
                                            ' line in every pass.
                                            If Not itemPedido.adicionais Is Nothing Then
                                                For Each adicional In itemPedido.adicionais

                                                    If adicional.AdicionarAdicionalComoProduto Then
                                                        Dim ProdutoAdicional As New ProdutoTaltatix
                                                        If mCstr(adicional.CodPdv).Trim.IndexOf("O") = -1 AndAlso RetornaSomenteNumero(mCstr(adicional.CodPdv)).Trim.Length > 0 Then
                                                            ProdutoAdicional = ProdutoAdicional.RetornaProduto(RetornaSomenteNumero(mCstr(adicional.CodPdv)), 1, "", 0, "", Nothing, False, False)
                                                        End If
                                                        If Not ProdutoAdicional Is Nothing AndAlso ProdutoAdicional.CODIGO > 0 Then
                                                            Dim MNovo As New MovEntra

                                                            MNovo.idvinculo = IndiceItem
                                                            MNovo.NUMERO = Sequencia

                                                            MNovo.VALOR = mCdec(RetornaValorFormatado((adicional.ValorUnit), False))
                                                            MNovo.VALORREAL = mCdec(RetornaValorFormatado((adicional.ValorUnit), False))

                                                            MNovo.PRODUTO = ProdutoAdicional.CODIGO
                                                            ' The line's quantity is the extra's quantity times
                                                            ' the item's pass quantity. An extra of 2 on a
                                                            ' weight item of 1,5 gives 3, while on a unit pass
                                                            ' it stays 2.
                                                            MNovo.QUANT = CDbl(mCdec(RetornaValorFormatado((adicional.Quantidade), False))) * QuantidadeAuxItem

                                                            MNovo.Aplicacao = "I"
                                                            MNovo.CLIENTE = Ent.CLIENTE
                                                            MNovo.DATAC = Ent.DATAC

                                                            MNovo.EMPRESA = "1"
                                                            MNovo.FUNCIONAR = Operador
                                                            MNovo.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                            MNovo.NomeVended = NomeOperador
                                                            MNovo.OBS = ""
                                                            MNovo.PROCESSADO = "N"
                                                            MNovo.CANCELA = ""

                                                            MNovo.CODOBS = ""

                                                            MNovo.COMBO = ""
                                                            MNovo.COZA = mCstr(ProdutoAdicional.COZINHA)
                                                            MNovo.COZB = mCstr(ProdutoAdicional.COZINHE)
                                                            MNovo.COZC = mCstr(ProdutoAdicional.COZINHI)
                                                            MNovo.DEPART = mCstr(ProdutoAdicional.DEPART)

                                                            MNovo.FISCAL = mCstr(ProdutoAdicional.FISCAL)
                                                            MNovo.GRUPO = ""
                                                            MNovo.IMPRA = mCstr(ProdutoAdicional.IMPRESSO)
                                                            MNovo.IMPRB = mCstr(ProdutoAdicional.IMPRESSE)
                                                            MNovo.IMPRC = mCstr(ProdutoAdicional.IMPRESSI)
                                                            MNovo.IMPRESSE = "X"
                                                            MNovo.IMPRESSO = "X"
                                                            MNovo.IMPRESSI = "X"

                                                            MNovo.impresseWinVideo = "X"
                                                            MNovo.impressoWinVideo = "X"
                                                            MNovo.MAIOR = ProdutoAdicional.Maior
                                                            MNovo.MAQUINO = VMaquina
                                                            MNovo.NOMEPROD = mCstr(ProdutoAdicional.NOME)
                                                            MNovo.TIPO = "0"

                                                            MNovo.WINVIDEO = ""
                                                            MNovo.DESCRITIVO = adicional.Descricao

                                                            ' The line takes the letter that is current without
                                                            ' adding to QuantidadeAuxiliar, so it never moves
                                                            ' the grouping on. After a full-unit main line, that
                                                            ' letter has already moved to the next one.
                                                            MNovo.INDICEAGRU = Chr(IndiceAgrupado)

                                                            XMovEntra.Add(MNovo)
                                                        End If
                                                    End If
                                                Next
                                            End If

                                        End If
                                        ' IndiceItem goes up on every pass, whether or not lines
                                        ' were built, so idvinculo values can skip numbers.
                                        IndiceItem += 1
                                        Contador = Contador + 1
                                    Loop

                                Next
                            Else
                                ' This branch runs only when the order has no items list. Pizza
                                ' then stays True for the rest of the order.
                                Pizza = True
                            End If


                            ' A gift with a code made only of digits becomes a line priced at zero
                            ' with quantity 1. It uses the last IndiceItem and Sequencia values,
                            ' and it takes a group letter of its own because IndiceAgrupado
                            ' advances straight after it.
                            If Not item.brindes Is Nothing Then
                                For Each Brinde In item.brindes
                                    If TemNumeroESomenteNumero(Brinde.codPdvBrinde) And RetornaSomenteNumero(Brinde.codPdvBrinde).Length > 0 Then

                                        Dim ProdutoBrinde As New ProdutoTaltatix
                                        ProdutoBrinde = ProdutoBrinde.RetornaProduto(mCint(RetornaSomenteNumero(Brinde.codPdvBrinde), 0), 1, mCstr(Brinde.descricao), 0, "", Nothing, False, False)
                                        If ProdutoBrinde.CODIGO > 0 Then
                                            Dim MNovo As New MovEntra

                                            MNovo.idvinculo = IndiceItem
                                            MNovo.NUMERO = Sequencia

                                            MNovo.VALOR = 0
                                            MNovo.VALORREAL = 0
                                            MNovo.PRODUTO = RetornaSomenteNumero(Brinde.codPdvBrinde)
                                            MNovo.QUANT = 1

                                            MNovo.Aplicacao = "I"
                                            MNovo.CLIENTE = Ent.CLIENTE
                                            MNovo.DATAC = Ent.DATAC

                                            MNovo.EMPRESA = "1"
                                            MNovo.FUNCIONAR = Operador
                                            MNovo.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                            MNovo.NomeVended = NomeOperador
                                            MNovo.OBS = ""
                                            MNovo.PROCESSADO = "N"

                                            MNovo.CANCELA = ""

                                            MNovo.CODOBS = ""

                                            MNovo.COMBO = ""
                                            MNovo.COZA = mCstr(ProdutoBrinde.COZINHA)
                                            MNovo.COZB = mCstr(ProdutoBrinde.COZINHE)
                                            MNovo.COZC = mCstr(ProdutoBrinde.COZINHI)
                                            MNovo.DEPART = mCstr(ProdutoBrinde.DEPART)

                                            MNovo.FISCAL = mCstr(ProdutoBrinde.FISCAL)
                                            MNovo.GRUPO = ""
                                            MNovo.IMPRA = mCstr(ProdutoBrinde.IMPRESSO)
                                            MNovo.IMPRB = mCstr(ProdutoBrinde.IMPRESSE)
                                            MNovo.IMPRC = mCstr(ProdutoBrinde.IMPRESSI)
                                            MNovo.IMPRESSE = "X"
                                            MNovo.IMPRESSO = "X"
                                            MNovo.IMPRESSI = "X"

                                            MNovo.impresseWinVideo = "X"
                                            MNovo.impressoWinVideo = "X"
                                            MNovo.MAIOR = ProdutoBrinde.Maior
                                            MNovo.MAQUINO = VMaquina
                                            MNovo.NOMEPROD = mCstr(ProdutoBrinde.NOME)
                                            MNovo.TIPO = "0"

                                            MNovo.WINVIDEO = ""
                                            MNovo.DESCRITIVO = Brinde.descricao

                                            MNovo.INDICEAGRU = Chr(IndiceAgrupado)
                                            IndiceAgrupado += 1

                                            XMovEntra.Add(MNovo)
                                        End If
                                    End If
                                Next

                            End If

                            ' Order-level extras become text in the header note, as quantity,
                            ' description and value separated by spaces, with "\" between entries
                            ' when a note already exists.
                            If Not item.adicionais Is Nothing Then
                                For Each Adicional In item.adicionais

                                    If mCstr(Adicional.descricao).Trim.Length > 0 Then
                                        If Ent.OBS.Trim.Length > 0 Then
                                            Ent.OBS += "\" + mCstr(Adicional.quantidade) + " " + Adicional.descricao + " " + mCstr(Adicional.valor)
                                        Else
                                            Ent.OBS = mCstr(Adicional.quantidade) + " " + Adicional.descricao + " " + mCstr(Adicional.valor)
                                        End If
                                    End If

                                Next
                            End If

                            ' SUBTOTAL is compared with the sum of QUANT × VALOR over every line
                            ' built above, including zero-valued gift lines. A gap of up to 0,20
                            ' is tolerated and leaves DESCONTO at 0. A larger gap becomes
                            ' DESCONTO, and SUBTOTAL becomes TOTAL − TARIFA + DESCONTO. For
                            ' example, TOTAL 50 and TARIFA 5 give SUBTOTAL 45; with lines summing
                            ' to 48, DESCONTO is 3 and SUBTOTAL is 48. When the lines sum to less,
                            ' DESCONTO is negative: lines summing to 44 give DESCONTO -1 and
                            ' SUBTOTAL 44.
                            If Math.Abs(Ent.SUBTOTAL - XMovEntra.Sum(Function(e) e.QUANT * e.VALOR)) > 0.2 Then
                                Ent.DESCONTO = XMovEntra.Sum(Function(e) e.QUANT * e.VALOR) - (Ent.TOTAL - Ent.TARIFA)
                                Ent.SUBTOTAL = Ent.TOTAL - Ent.TARIFA + Ent.DESCONTO
                            End If

                            ' When sino.wav sits beside the executable, it plays in a background
                            ' loop until Audio.Stop runs after the decision, whether that decision
                            ' is automatic or the operator's.
                            If File.Exists(Application.StartupPath + "\sino.wav") Then
                                My.Computer.Audio.Play(Application.StartupPath + "\sino.wav", AudioPlayMode.BackgroundLoop)
                            End If

                            Dim Opcao As Integer = 0
                            ' Auto-approval counts as an OK result without showing anything.
                            ' Otherwise FrmExibePedido receives the header, the lines and the
                            ' customer, and its DialogResult decides between saving and rejecting.
                            If AprovacaoAutomaticaIntegracao Then
                                Opcao = DialogResult.OK
                            Else
                                Dim FrmExibe As New FrmExibePedido
                                FrmExibe.Text = "Pedido ZENVAFEN"
                                FrmExibe.XEntrega = Ent
                                FrmExibe.TMoventra = XMovEntra
                                FrmExibe.XCliente = PesquisaCliente
                                FrmExibe.NomePlataforma = "ZENVAFEN"
                                ' For store codes 2296 and 2367 the dialog opens minimized and
                                ' with no owner form. Every other store shows it owned by this
                                ' form.
                                If VCodLoja = 2296 Or VCodLoja = 2367 Then
                                    FrmExibe.WindowState = FormWindowState.Minimized
                                    Opcao = FrmExibe.ShowDialog()
                                Else
                                    Opcao = FrmExibe.ShowDialog(Me)
                                End If
                                FrmExibe.Dispose()
                            End If
                            My.Computer.Audio.Stop()

                            Dim razaoSocialRestaurante As String = ""
                            If Opcao = DialogResult.OK Then
                                ' ArqJson now holds this order serialized to JSON. It is stored in
                                ' the grid row and in the saved record, and the manual payload it
                                ' held on entry is no longer needed.
                                ArqJson = JsonConvert.SerializeObject(item)
                                Dim ValorRetornoGeraPedido As Long = 0
                                Dim NumeroEntrega As Long = 0
                                ' InsereEntrega runs only when Pizza is False, which means the
                                ' order had an items list. It returns the delivery number and
                                ' fills ValorRetornoGeraPedido, and a positive value there is the
                                ' only sign of success.
                                If Pizza = False Then
                                    NumeroEntrega = Ent.InsereEntrega(Ent, ValorRetornoGeraPedido, XMovEntra, IntegracaoManual, False, True, False, False, Nothing, False, False, False, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                End If

                                If ValorRetornoGeraPedido > 0 Then
                                    ' The success row stores the delivery number, the returned
                                    ' value, the order number, the pickup flag and the order JSON.
                                    ' ExibeEntrega then shows the row just selected.
                                    DataGridView1.Rows.Add(False, "ZENVAFEN", "Integrada", NumeroEntrega, "OK", " ", " ", "OK", ValorRetornoGeraPedido, Now.ToShortDateString + " " + Now.ToShortTimeString(), item.nroPedido, " ", IIf(IntegracaoManual, "Integracao Manual - ", " ") + item.nroPedido, IIf(Ent.RETIRARBALCAO = "S", True, False), "E", ArqJson)
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()
                                    ExibeEntrega(DataGridView1.CurrentRow.Index)

                                    ' The saved record uses Situacao "T" and AppDelivery "C", the
                                    ' same tag the duplicate check uses. It stores the delivery
                                    ' numbers, the order number and the order JSON.
                                    Dim PedidoZENVAFEN1 As New IFood
                                    PedidoZENVAFEN1.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString()
                                    PedidoZENVAFEN1.Motivo = ""
                                    PedidoZENVAFEN1.NumEntrega = ValorRetornoGeraPedido
                                    PedidoZENVAFEN1.PastaLeitura = item.cliente.codigo
                                    PedidoZENVAFEN1.Situacao = "T"
                                    PedidoZENVAFEN1.IdEntrega = mCint(NumeroEntrega, 0)
                                    PedidoZENVAFEN1.AppDelivery = "C"
                                    PedidoZENVAFEN1.IdDelivery = item.nroPedido
                                    PedidoZENVAFEN1.Code = item.nroPedido
                                    PedidoZENVAFEN1.TipoLcto = "E"
                                    PedidoZENVAFEN1.JSon = ArqJson
                                    PedidoZENVAFEN1.InsereIFood(PedidoZENVAFEN1)

                                    ' In automatic mode the service is told the order was
                                    ' imported. Only a 2xx status with a body of exactly "{OK}" or
                                    ' "OK" counts as confirmed. Only then is the import logged,
                                    ' with the token masked as ***, and the push notice sent to
                                    ' the customer.
                                    If IntegracaoManual = False Then
                                        Dim clientePedidoIntegrado As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&import=" + item.nroPedido)
                                        Dim requestPedidoIntegrado As New RestRequest(Method.GET)

                                        Dim responsePedidoIntegrado As IRestResponse = clientePedidoIntegrado.Execute(requestPedidoIntegrado)
                                        If responsePedidoIntegrado.StatusCode >= 200 And responsePedidoIntegrado.StatusCode <= 205 Then
                                            If responsePedidoIntegrado.Content = "{OK}" Or responsePedidoIntegrado.Content = "OK" Then
                                                Dim LogOperacional As String = ""

                                                LogOperacional = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial + " -  Importado"
                                                InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Integrado ->> ", "", (LogOperacional + " - https://api.ccmpedidoonline.com.br/wsccm.php?token=***&import=" + item.nroPedido), " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                                DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, LogOperacional)
                                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                Refresh()

                                                ' The push notice puts the order number and the
                                                ' customer name straight into the query string. Only
                                                ' its success is logged, and a failed push leaves no
                                                ' trace.
                                                Dim clientePushIntegracao As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&funcao=pushCliente&msgPush=Recebemos seu Pedido&titulo=Pedido Recebido - " + item.nroPedido + " - Cliente=" + item.cliente.nome)
                                                Dim requestPushIntegracao As New RestRequest(Method.GET)

                                                Dim responsePushIntegracao As IRestResponse = clientePushIntegracao.Execute(requestPushIntegracao)

                                                If responsePushIntegracao.StatusCode >= 200 And responsePushIntegracao.StatusCode <= 205 Then
                                                    LogOperacional = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial + " - Enviado Push Recebimento Pedido"
                                                    InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Enviado Push Recebimento Pedido ->> ", "", LogOperacional, " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                                    DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, LogOperacional)
                                                    DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                                    Refresh()
                                                End If
                                            End If
                                        End If

                                    End If

                                Else

                                    ' A failed save gets a red row with "Falha" and no pickup
                                    ' flag. No record is written and no confirmation is sent, so
                                    ' the order is not marked as processed.
                                    DataGridView1.Rows.Add(False, "ZENVAFEN", "Nao Integrada", NumeroEntrega, "Falha", " ", " ", "Falha", ValorRetornoGeraPedido, Now.ToShortDateString + " " + Now.ToShortTimeString(), item.nroPedido, CodigoPizza, item.nroPedido, False, " ")
                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()

                                End If
                            Else
                                ' A dialog closed with anything other than OK is handled only in
                                ' automatic mode. The rejection is logged, a pale red row is
                                ' added, a record with Situacao "R" is saved so later polls treat
                                ' the order as processed, and the delivery in the just-added row
                                ' is cancelled. In manual mode a rejection does nothing.
                                If IntegracaoManual = False Then
                                    Dim LogOperacional As String = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial
                                    InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Rejeitado ->> ", "", LogOperacional, " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                    DataGridView1.Rows.Add(False, "ZENVAFEN", "Rejeitada", "", "OK", " ", " ", "OK", "", Now.ToShortDateString + " " + Now.ToShortTimeString(), item.nroPedido, "Pedido Rejeitado Com Senha Pelo Operador", item.nroPedido, False, " ")
                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.PaleVioletRed
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Refresh()

                                    Dim PedidoZENVAFEN1 As New IFood
                                    PedidoZENVAFEN1.DataEfetivacao = Now.ToShortDateString + " " + Now.ToShortTimeString()
                                    PedidoZENVAFEN1.Motivo = "Pedido Rejeitado Com Senha Pelo Operador"
                                    PedidoZENVAFEN1.NumEntrega = 0
                                    PedidoZENVAFEN1.Situacao = "R"
                                    PedidoZENVAFEN1.IdEntrega = 0
                                    PedidoZENVAFEN1.AppDelivery = "C"
                                    PedidoZENVAFEN1.IdDelivery = item.nroPedido
                                    PedidoZENVAFEN1.Code = item.nroPedido
                                    PedidoZENVAFEN1.PastaLeitura = ""
                                    PedidoZENVAFEN1.InsereIFood(PedidoZENVAFEN1)

                                    ' CancelarEntrega receives the index of the row added just
                                    ' above, because setting CurrentCell made it the current row.
                                    CancelarEntrega(DataGridView1.CurrentRow.Index, "Cancelado Pelo Operador Com Senha", "ZENVAFEN", False, False, "")

                                End If
                            End If

                        Else

                            ' An order seen before is reported only in automatic mode, using the
                            ' earlier record's order number, customer name and read date. The
                            ' import confirmation is then sent again, and only a "{OK}" or "OK"
                            ' reply is logged as imported.
                            If IntegracaoManual = False And Not PedidoZENVAFEN Is Nothing Then

                                Dim LogOperacional As String = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Pedido Anterior: " + PedidoZENVAFEN.IdDelivery + " - Cliente" + PedidoZENVAFEN.NomeCliente + " - " + PedidoZENVAFEN.DataLeitura.ToShortDateString + " - Filial: " + item.CodigoFilial + " - Pedido Já Importado Anteriomente"
                                InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Já Importado Anteriomente ->> ", "", LogOperacional, " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, LogOperacional)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Refresh()

                                Dim client1 As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&import=" + item.nroPedido)
                                Dim request1 As New RestRequest(Method.GET)

                                Dim response1 As IRestResponse = client1.Execute(request1)
                                If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                                    If response1.Content = "{OK}" Or response1.Content = "OK" Then

                                        LogOperacional = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial + " -  Importado"
                                        InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Integrado ->> ", "", (LogOperacional + " - https://api.ccmpedidoonline.com.br/wsccm.php?token=***&import=" + item.nroPedido), " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                        DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, LogOperacional)
                                        DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                        Refresh()
                                    End If
                                End If


                            End If

                        End If
                    Else
                        ' A refused order for this branch is logged and shown, and the import
                        ' confirmation is requested once. The manual flag skips this.
                        If item.StatusPedido = "Pedido Recusado" And IntegracaoManual = False And item.CodigoFilial.Trim = VCodigoFilialZENVAFEN.Trim Then

                            Dim LogOperacional As String = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial + " - Pedido Recusado"
                            InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Recusado ->> ", "", LogOperacional, " ", "", "", "", "", "", "", "", "", "", "", "", "")

                            DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, "Pedido Recusado - " + LogOperacional)
                            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                            Refresh()

                            Dim response1 As IRestResponse
                            ' The confirmation is requested once per poll, whatever the reply.
                            Do
                                Dim client1 As New RestClient("https://api.ccmpedidoonline.com.br/wsccm.php?token=" + VCCMToken + "&import=" + item.nroPedido)

                                Dim request1 As New RestRequest(Method.GET)
                                response1 = client1.Execute(request1)
                                If response1.StatusCode >= 200 And response1.StatusCode <= 205 Then
                                    ' Reassigning ZenvafenPedidos here does not change the running For
                                    ' Each. That loop read ZenvafenPedidos.pedido once when it started
                                    ' and keeps walking that same collection.
                                    ZenvafenPedidos = DesserializarZENVAFEN(response1.Content)
                                    ' Only the exact body "{OK}" is checked here, and either way
                                    ' the loop ends after this single pass.
                                    If response1.Content = "{OK}" Then
                                        Exit Do
                                    End If
                                End If
                            Loop While False

                        Else
                            ' An order for another branch is only logged and shown, not imported
                            ' or confirmed. The manual flag skips it. Orders for this branch with
                            ' any other status fall through with no action.
                            If IntegracaoManual = False And item.CodigoFilial.Trim <> VCodigoFilialZENVAFEN.Trim Then

                                Dim LogOperacional As String = "Pedido: " + item.nroPedido + " - Cliente: " + mCstr(item.cliente.nome) + " - " + Mid(item.DataHoraPedido, 9, 2) + "/" + Mid(item.DataHoraPedido, 6, 2) + "/" + Mid(item.DataHoraPedido, 1, 4) + " - Filial: " + item.CodigoFilial + "  -  Pedido Não Importado -> Codigo da Filial Incorreto"
                                InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Pedido Não Importado -> Codigo da Filial Incorreto ->> ", "", LogOperacional, " ", "", "", "", "", "", "", "", "", "", "", "", "")

                                DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, "Pedido Recusado - " + LogOperacional)
                                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                                Refresh()
                            End If
                        End If
                    End If
                Next
            Else
                ' Reached when nothing was deserialized or the collection has no pedido list,
                ' which includes a failed ping or a failed list request.
                InsereLogOperacional(Operador, "Integração", "ZENVAFEN", "", 0, "Requisicao - Novos Pedidos ->> ", "", "Não Retornou Pedidos", "", "", "", "", "", "", "", "", "", "", "", "", "")

                DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToLongTimeString, "Não Retornou Pedidos")
                DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
                Refresh()
            End If
        Catch ex As Exception
            ' Any exception in the run lands here as a red "Falha" row with the message. Because
            ' the order loop is inside the Try, the remaining orders of that poll are not
            ' processed.
            DataGridRequisicao.Rows.Add("ZENVAFEN", Now.ToShortDateString + " " + Now.ToShortTimeString(), "Falha - " + ex.Message)
            DataGridRequisicao.Rows(DataGridRequisicao.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridRequisicao.CurrentCell = DataGridRequisicao.Rows(DataGridRequisicao.Rows.Count - 1).Cells(0)
            Refresh()

        End Try
    End Function
End Class
