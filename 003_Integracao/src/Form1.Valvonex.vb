' Polls a remote marketplace order API, imports each eligible order as a local delivery with its
' customer and item lines, and confirms it back to the API, or cancels orders that are not
' eligible. Control flows order by order: status filter, delivery header built from the order,
' customer lookup or creation, item lines built from product lookups, local insert, remote
' confirm, then a grid row and a tracking record. Orders that fail the filter go through a
' status-to-reason mapping, a remote cancel and a local cancel instead. Every step shares the
' Form's token, operator and machine fields and writes its outcome as a row in DataGridView1.
Imports Newtonsoft.Json

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Function ProcuraPedidosPendentesValvonex()
        ' Position counter for the current order's items, reset to 1 per order; it advances for
        ' every item, including skipped ones.
        Dim x As Integer
        Dim UltimoPedido As String = ""
        ' Declared once for the whole run, so it keeps whatever the previous cancellation left in
        ' it until CancelaEntrega sets it again.
        Dim NumeroEntregaCancelada As Long

        Try
            ' With an empty token the function makes no request and adds no grid row.
            If VTokenValvonex.Length > 0 Then
                Dim client1 As New RestSharp.RestClient("https://apimktprod.foodcrowd.com.br/fulfillment/order/list")
                Dim request1 As New RestSharp.RestRequest(RestSharp.Method.GET)
                request1.AddHeader("accept", "application/json")
                request1.AddHeader("Content-Type", "application/json")
                request1.AddHeader("api_key", VTokenValvonex)
                ' Only an OK or Created reply is parsed; any other status leaves the grid
                ' untouched for this poll.
                Dim response1 As RestSharp.IRestResponse = client1.Execute(request1)

                Dim listaPedidos As New List(Of Valvonex.Pedido)

                If response1.StatusCode = Net.HttpStatusCode.OK Or response1.StatusCode = Net.HttpStatusCode.Created Then
                    ' Keeps only the text before the "statusCode" marker so the rest can be read
                    ' as a bare order array. For example, if the marker starts at position 50, the
                    ' first 46 characters are kept and the three before the marker are dropped. If
                    ' the marker is absent, InStr gives 0, Mid receives a negative length and
                    ' throws, and the Catch block logs a single failure row.
                    Dim data As String = Mid(response1.Content, 1, InStr(response1.Content, "statusCode") - 3)
                    listaPedidos = JsonConvert.DeserializeObject(Of List(Of Valvonex.Pedido))(data)
                    If listaPedidos IsNot Nothing Then
                        For Each Pedido In listaPedidos
                            ' An order is imported when its status starts with "001" and its
                            ' payment type is "22", or when its status starts with "002", and only
                            ' if it is not already recorded under app code "O". Every other order
                            ' goes to the Else branch, including eligible orders that were already
                            ' processed. A status shorter than three characters makes Substring
                            ' throw, which ends the loop for all remaining orders.
                            If ((Pedido.status.Substring(0, 3) = "001" And Pedido.paymentTypeId.Trim = "22") Or Pedido.status.Substring(0, 3) = "002") And PedidoJaProcessado(Pedido.orderId, "O", "", Nothing) = False Then
                                UltimoPedido = Pedido.orderId
                                Dim novaEntrega As New Entrega
                                Dim MovEntrega As New List(Of MovEntra)
                                Dim pagoPix As Boolean = False
                                novaEntrega.Aplicacao = "I"
                                novaEntrega.Plataforma = "Foodcrowd"
                                novaEntrega.TipoDelivery = mCstr(Pedido.TipoEntregaDescricao)
                                novaEntrega.BAIRRO = mCstr(Pedido.deliveryAddressCounty)
                                novaEntrega.BAIXA = "N"
                                novaEntrega.CELULAR = mCstr(Pedido.deliveryPhoneDDD) & mCstr(Pedido.deliveryPhoneNumber)
                                novaEntrega.Cidade = mCstr(Pedido.deliveryAddressCity)
                                novaEntrega.cpf = mCstr(Pedido.deliveryLegalDocument1)
                                ' When the order date cannot be read as a date, both the creation
                                ' and delivery dates fall back to today.
                                If IsDate(Pedido.OrderDate) Then
                                    novaEntrega.DATAC = mCstr(Pedido.OrderDate)
                                    novaEntrega.DATAENTREGA = mCstr(Pedido.OrderDate)
                                Else
                                    novaEntrega.DATAC = Now.ToShortDateString
                                    novaEntrega.DATAENTREGA = Now.ToShortDateString
                                End If

                                novaEntrega.EMPRESA = "W"
                                novaEntrega.Endereco = mCstr(Pedido.deliveryAddressStreet) & " " & mCstr(Pedido.deliveryAddressNumber)
                                novaEntrega.Expedido = "N"
                                novaEntrega.FIADO = "N"
                                novaEntrega.FONE = mCstr(Pedido.deliveryPhoneDDD) & mCstr(Pedido.deliveryPhoneNumber)
                                novaEntrega.formacliente = ""
                                novaEntrega.FUNCIONAP = ""
                                novaEntrega.FUNCIONARI = Operador
                                ' Takes the first five characters of the time of day. For example,
                                ' 14:07:33.12 becomes "14:07".
                                novaEntrega.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                novaEntrega.IdCartaoTicket = ""
                                novaEntrega.IMPRESSO = "N"
                                novaEntrega.KM = 0
                                novaEntrega.NOMCLIENTE = mCstr(Pedido.deliveryName)
                                novaEntrega.Nome = mCstr(Pedido.deliveryName)
                                novaEntrega.OBS = ""
                                novaEntrega.PorcentTaxa = 0
                                ' An empty delivery street marks the order as a counter pickup
                                ' ("S"); any street text marks it as a delivery ("N").
                                novaEntrega.RETIRARBALCAO = IIf(Pedido.deliveryAddressStreet.Length > 0, "N", "S")
                                novaEntrega.SitCancela = ""
                                ' Amounts come with dots as decimals and commas as thousands
                                ' separators. Removing the commas and then turning the dots into
                                ' commas produces comma-decimal text. For example, "1,234.50"
                                ' becomes "1234.50" and then "1234,50" before mCdec converts it.
                                novaEntrega.SUBTOTAL = CDbl(mCdec(Pedido.OrderTotalItens.Replace(",", "").Replace(".", ",")))
                                novaEntrega.TARIFA = CDbl(mCdec(Pedido.OrderTotalFrete.Replace(",", "").Replace(".", ",")))
                                novaEntrega.TIPO = "0"
                                novaEntrega.DESCONTO = 0
                                novaEntrega.TOTAL = mCdec(Pedido.OrderTotal.Replace(",", "").Replace(".", ","))
                                novaEntrega.TROCO = 0
                                novaEntrega.NumeroPedidoDelivery = Pedido.orderId

                                Dim Forma As String = ""
                                Dim pagou = ""
                                ' A payment type is present, so it is mapped through
                                ' PegaCodigoFinalizadora. That call fills pagou and pagoPix and
                                ' returns the local payment code.
                                If Pedido.paymentTypeId.Length > 0 Then
                                    Forma = PegaCodigoFinalizadora(Pedido.paymentTypeId, pagou, "Valvonex", 0, 0, pagoPix, "", "", "", False)

                                    ' FORMA is the payment code followed by the total,
                                    ' right-aligned in 8 characters. For example, a total of 45.9
                                    ' formats as "45.90", six spaces are prefixed, and Right keeps
                                    ' "   45.90".
                                    novaEntrega.FORMA = Forma & Strings.Right(Space(6) & Trim(FormatNumber(mCdec(Pedido.OrderTotal.Replace(",", "").Replace(".", ",")), 2)), 8)
                                    novaEntrega.FORMACARTAO = pagou

                                End If
                                ' pagoPix is only set by PegaCodigoFinalizadora, so an order
                                ' without a payment type is always stored as unpaid ("N").
                                novaEntrega.SITUACAOPGTO = IIf(pagoPix = True, "S", "N")
                                Dim cliId As New Clientes
                                ' Looks up the local customer by the marketplace customer id. A
                                ' CODIGO of 0 means no match, and a new customer is built from the
                                ' order data.
                                cliId = cliId.RetornaCliente(0, 0, 0, 0, "", "", Pedido.Customer.id, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")
                                If mCint(cliId.CODIGO, 0) = 0 Then
                                    cliId.BAIRRO = mCstr(Pedido.Customer.addressCountry)
                                    cliId.CELULAR = mCstr(Pedido.Customer.phonesPhoneDDD) & " " & mCstr(Pedido.Customer.phonesPhoneNumber)
                                    cliId.CEP = mCstr(Pedido.Customer.addressZipCode)
                                    cliId.CIDADE = mCstr(Pedido.Customer.addressCity)
                                    cliId.CPF = mCstr(Pedido.Customer.legalDocument1)
                                    cliId.EMAIL = mCstr(Pedido.OrderEmail)
                                    cliId.ENDER = mCstr(Pedido.Customer.adressStreet & " " & Pedido.Customer.addressNumber)
                                    cliId.ENDERENT = novaEntrega.Endereco
                                    cliId.ESTADO = Pedido.Customer.addressState
                                    cliId.FIDELIZACAO = 0
                                    cliId.FIDELIZADO = "N"
                                    ' The new customer reuses the phone, name and delivery address
                                    ' already composed for the delivery, so both records stay
                                    ' consistent.
                                    cliId.FONE = novaEntrega.FONE
                                    cliId.NOME = novaEntrega.NOMCLIENTE
                                    cliId.OBSCLI = ""
                                    cliId.RG = ""
                                    cliId.SITUACAO = "A"
                                    cliId.IdClienteValvonex = Pedido.Customer.id
                                    Dim cliente As Long = cliId.InsereCliente(cliId, 0, 0, 0, 0, "", Pedido.Customer.id, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "")

                                    ' If the insert returns 0 or less, CLIENTE is never assigned,
                                    ' and the delivery and its item lines carry whatever default
                                    ' the Entrega type holds.
                                    If cliente > 0 Then
                                        novaEntrega.CLIENTE = cliente
                                    End If
                                Else
                                    novaEntrega.CLIENTE = cliId.CODIGO
                                    ' For a known customer the stored CPF replaces the one taken
                                    ' from the order.
                                    novaEntrega.cpf = cliId.CPF
                                End If

                                x = 1
                                ' vet holds the character code of the current grouping letter,
                                ' starting at 65 ("A"). qagru totals the quantities assigned to
                                ' that letter.
                                Dim vet As Integer = 65
                                Dim indagru As Integer = 0
                                Dim qagru As Double = 0
                                Dim ComboItem As New List(Of String)
                                If Pedido.ItensDoPedido IsNot Nothing Then
                                    For Each item In Pedido.ItensDoPedido
                                        Dim Codigo1 As String = ""
                                        ' The seller SKU is converted to an integer product code.
                                        ' An unparsable SKU becomes "0", and a product lookup that
                                        ' returns CODIGO 0 skips the item.
                                        Codigo1 = mCint(item.sellerSKU, 0)
                                        If Codigo1.Length > 0 Then
                                            Dim produtoIfood As New ProdutoTaltatix
                                            ' The lookup also receives the item's name and unit
                                            ' price, in the same comma-decimal form as the order
                                            ' amounts.
                                            produtoIfood = produtoIfood.RetornaProduto(Codigo1, 1, mCstr(item.NomeProduto), mCdec(item.Preco_Unitario.Replace(",", "").Replace(".", ",")), "", Nothing, False, False)
                                            If produtoIfood.CODIGO > 0 Then
                                                Dim MovEN As New MovEntra
                                                ' idvinculo takes the item's position in the order's
                                                ' item list, not a count of accepted lines, so
                                                ' positions of skipped items are left as gaps.
                                                MovEN.idvinculo = x
                                                MovEN.NUMERO = indagru
                                                MovEN.VALOR = FormatNumber(mCdec(item.Preco_Unitario.Replace(",", "").Replace(".", ",")).ToString.Replace(".", ","), 2)
                                                MovEN.VALORREAL = FormatNumber(mCdec(item.Preco_Unitario.Replace(",", "").Replace(".", ",")).ToString.Replace(".", ","), 2)
                                                MovEN.PRODUTO = produtoIfood.CODIGO
                                                MovEN.QUANT = FormatNumber(mCdec(item.Quantidade).ToString.Replace(".", ","), 2)
                                                MovEN.Aplicacao = "I"
                                                MovEN.CLIENTE = novaEntrega.CLIENTE
                                                ' Each line copies the customer and date from the
                                                ' delivery header, so the header must be complete
                                                ' before the item loop runs.
                                                MovEN.DATAC = novaEntrega.DATAC
                                                MovEN.EMPRESA = "1"
                                                MovEN.FUNCIONAR = Operador
                                                MovEN.HORA = Mid(Now.TimeOfDay.ToString, 1, 5)
                                                MovEN.NomeVended = NomeOperador
                                                MovEN.OBS = ""
                                                MovEN.PROCESSADO = "N"
                                                MovEN.CANCELA = ""
                                                MovEN.CODOBS = ""
                                                MovEN.COMBO = ""
                                                MovEN.COZA = mCstr(produtoIfood.COZINHA)
                                                MovEN.COZB = mCstr(produtoIfood.COZINHE)
                                                MovEN.COZC = mCstr(produtoIfood.COZINHI)
                                                MovEN.DEPART = mCstr(produtoIfood.DEPART)
                                                MovEN.FISCAL = mCstr(produtoIfood.FISCAL)
                                                MovEN.GRUPO = ""
                                                MovEN.IMPRA = mCstr(produtoIfood.IMPRESSO)
                                                MovEN.IMPRB = mCstr(produtoIfood.IMPRESSE)
                                                MovEN.IMPRC = mCstr(produtoIfood.IMPRESSI)
                                                ' All print flags start as "X", while IMPRA, IMPRB
                                                ' and IMPRC carry the product's own printer
                                                ' settings.
                                                MovEN.IMPRESSE = "X"
                                                MovEN.IMPRESSO = "X"
                                                MovEN.IMPRESSI = "X"
                                                MovEN.impresseWinVideo = "X"
                                                MovEN.impressoWinVideo = "X"
                                                MovEN.MAIOR = produtoIfood.Maior
                                                MovEN.MAQUINO = VMaquina
                                                MovEN.NOMEPROD = mCstr(produtoIfood.NOME)
                                                MovEN.TIPO = "0"
                                                MovEN.WINVIDEO = ""
                                                MovEN.DESCRITIVO = item.NomeProduto
                                                ' The grouping letter advances once the running
                                                ' quantity reaches 0.96. For example, quantities
                                                ' 0.5, 0.5 and 1 get "A", "A" and "B": the second
                                                ' item brings the total to 1.0 and moves the letter
                                                ' to "B" for the next item, and the third item
                                                ' brings it to 1 again, moving it to "C".
                                                qagru += MovEN.QUANT
                                                MovEN.INDICEAGRU = Chr(vet)
                                                If qagru >= 0.96 Then
                                                    vet += 1
                                                    qagru = 0
                                                End If

                                                MovEntrega.Add(MovEN)
                                            End If
                                        End If
                                        x += 1
                                    Next
                                End If

                                Dim NumEntrega As Long = 0
                                Dim num As Long = 0
                                ' The insert is treated as successful only when NumEntrega is
                                ' positive after the call. num holds the call's return value and
                                ' is only shown in the grid.
                                num = novaEntrega.InsereEntrega(novaEntrega, NumEntrega, MovEntrega, False, False, False, False, False, Nothing, False, False, True, False, False, False, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False)
                                If NumEntrega > 0 Then
                                    ' The order is confirmed remotely only after the local
                                    ' delivery exists. If the confirm request fails, the delivery
                                    ' stays saved, but no grid row or tracking record is added.
                                    Dim client2 As New RestSharp.RestClient("https://apimktprod.foodcrowd.com.br/fulfillment/order/confirm/" & Pedido.orderId.Trim)
                                    Dim request2 As New RestSharp.RestRequest(RestSharp.Method.PUT)
                                    request2.AddHeader("accept", "application/json")
                                    request2.AddHeader("Content-Type", "application/json")
                                    request2.AddHeader("api_key", VTokenValvonex)
                                    Dim response2 As RestSharp.IRestResponse = client2.Execute(request2)
                                    If response2.StatusCode = Net.HttpStatusCode.OK Or response2.StatusCode = Net.HttpStatusCode.Created Then
                                        DataGridView1.Rows.Add(False, "Foodcrowd", "Integrada", num, "OK", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.orderId, " ", Pedido.orderId, IIf(novaEntrega.RETIRARBALCAO = "S", True, False), "E")

                                        ' Selects the new last row so that ExibeEntrega shows the
                                        ' delivery just imported.
                                        DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                        Me.Refresh()

                                        ExibeEntrega(DataGridView1.CurrentRow.Index)

                                        ' The tracking record uses situation "T" and app code "O",
                                        ' the same app code that PedidoJaProcessado and
                                        ' PedidoJaCancelado are queried with.
                                        Dim registroIFood As New IFood
                                        registroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                        registroIFood.Motivo = ""
                                        registroIFood.NumEntrega = NumEntrega
                                        registroIFood.PastaLeitura = ""
                                        registroIFood.Situacao = "T"
                                        ' orderId is also converted to an integer id with mCint;
                                        ' an unparsable orderId gives 0 here, while Code and
                                        ' IdDelivery keep the original text.
                                        registroIFood.IdEntrega = mCint(Pedido.orderId, 0)
                                        registroIFood.AppDelivery = "O"
                                        registroIFood.Code = Pedido.orderId
                                        registroIFood.IdDelivery = Pedido.orderId
                                        registroIFood.TipoLcto = "E"

                                        registroIFood.InsereIFood(registroIFood)
                                    End If
                                Else
                                    ' A failed local insert shows a red "Não Integrada" row.
                                    ' Nothing is sent to the API, so the order is offered again on
                                    ' the next poll unless it was recorded elsewhere.
                                    DataGridView1.Rows.Add(False, "Foodcrowd", "Não Integrada", num, "Incorreto", " ", " ", "OK", NumEntrega, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.orderId, " ", Pedido.orderId, False, " ")
                                    DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                    DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                    Me.Refresh()
                                End If
                            Else
                                ' Orders already cancelled locally are skipped, so each rejected
                                ' order is cancelled only once.
                                If PedidoJaCancelado(Pedido.orderId, "O") = False Then
                                    Dim MotivoCancelamento As String = ""
                                    ' Matches the full status text, whereas the filter above only
                                    ' looked at the first three characters. A status with extra
                                    ' characters, such as "003 x", therefore gets the generic
                                    ' reason.
                                    Select Case Pedido.status
                                        Case "003"
                                            MotivoCancelamento = "Erro No Pagto"
                                        Case "004"
                                            MotivoCancelamento = "Entregue"
                                        Case "005"
                                            MotivoCancelamento = "Cancelado"
                                        Case "006"
                                            MotivoCancelamento = "Enviado"
                                        Case "100"
                                            MotivoCancelamento = "Aguardando Estoque"
                                        Case "148"
                                            MotivoCancelamento = "Endereço Incompleto"
                                        Case Else
                                            MotivoCancelamento = "Status Incorreto/Pedido Processado Anteriormente"
                                    End Select

                                    Dim client3 As New RestSharp.RestClient("https://apimktprod.foodcrowd.com.br/fulfillment/order/cancel/" & Pedido.orderId.Trim)
                                    Dim request3 As New RestSharp.RestRequest(RestSharp.Method.PUT)
                                    request3.AddHeader("accept", "application/json")
                                    request3.AddHeader("Content-Type", "application/json")
                                    request3.AddHeader("api_key", VTokenValvonex)
                                    request3.RequestFormat = RestSharp.DataFormat.Json
                                    ' The cancel body always sends the same cancellation code;
                                    ' only the reason text changes with the status.
                                    request3.AddBody(New With {
                                                                .cancellationCode = "12345",
                                                                .reasonDescriptor = MotivoCancelamento})
                                    Dim response3 As RestSharp.IRestResponse = client3.Execute(request3)
                                    ' The local cancellation runs only after the API accepts the
                                    ' remote cancel. CancelaEntrega finds the delivery by orderId
                                    ' and reports its number through NumeroEntregaCancelada.
                                    If response3.StatusCode = Net.HttpStatusCode.OK Or response3.StatusCode = Net.HttpStatusCode.Created Then
                                        If (New Entrega).CancelaEntrega("", Pedido.orderId, 0, NumeroEntregaCancelada, False, False, False, False, False, False, True, False, False, False, False, False, False, False, False, False, False, False, False, False, False, False) = True Then
                                            Dim registroIFood As New IFood
                                            registroIFood.DataEfetivacao = Now.ToShortDateString & " " & Now.ToShortTimeString
                                            registroIFood.Motivo = ""
                                            ' A cancellation record has no delivery number and
                                            ' situation "C", and it is saved with CancelarIFood
                                            ' instead of InsereIFood.
                                            registroIFood.NumEntrega = 0
                                            registroIFood.PastaLeitura = ""
                                            registroIFood.Situacao = "C"
                                            registroIFood.IdEntrega = mCint(Pedido.orderId, 0)
                                            registroIFood.AppDelivery = "O"
                                            registroIFood.Code = Pedido.orderId
                                            registroIFood.CancelarIFood(registroIFood)
                                            ' The grid shows NumeroEntregaCancelada in the
                                            ' delivery column, so the row shows whatever value the
                                            ' cancel call left in it.
                                            DataGridView1.Rows.Add(False, "FoodCrowd", "Cancelada", "0", "Cancelada Entrega", " ", " ", "OK", NumeroEntregaCancelada, Now.ToShortDateString & " " & Now.ToShortTimeString, Pedido.orderId, " ", Pedido.orderId, False, " ")
                                            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
                                            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
                                            Me.Refresh()
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any exception ends processing of the whole list and adds one red failure row with
            ' the exception message. Orders before the failure stay imported, and orders after it
            ' wait for the next poll.
            DataGridView1.Rows.Add(False, "FoodCrowd", "Nao Integrada", "", "Falha", " ", " ", "Falha", "", Now.ToShortDateString & " " & Now.ToShortTimeString, "", ex.Message, " ", False, " ")
            DataGridView1.Rows(DataGridView1.RowCount - 1).DefaultCellStyle.BackColor = Color.Red
            DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.Rows.Count - 1).Cells(0)
            Me.Refresh()
        End Try
    End Function

End Class
